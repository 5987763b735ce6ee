/*
 * Builds one small processed NF-e in memory, runs it through NfeImportXml and checks the header,
 * item, lot, bill, supplier and carrier entities it yields. The same document with issuer regime 1
 * and a missing GTIN covers the other tax and barcode branch. Without its protNFe the document
 * must fail validation, and saving it reaches SQL Server first. The tests share the Fiscal
 * collection, so they run alone against the closed-port connection that FiscalAmbiente sets.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using System.Xml;
using EvveTia.Classes.Geral;
using EvveTia.Classes.Notas;
using EvveTia.Classes.Produtos;
using EvveTia.Classes.XmlNFe;
using Xunit;

namespace EvveTia.Tests
{
    /// <summary>Import of a supplier's processed NF-e (nfeProc) into the purchase-entry entities.</summary>
    [Collection("Fiscal")]
    public class FiscalImportacaoTests
    {
        /// <summary>
        /// Used both in infNFe's Id, after "NFe", and in the protocol's chNFe.
        /// </summary>
        private const string Chave = "35240311222333000181550010000000011000000010";

        /// <summary>
        /// Repoints the static connection strings and sets the thread culture before each test.
        /// </summary>
        public FiscalImportacaoTests() => FiscalAmbiente.Iniciar();

        /// <summary>A small nfeProc in the layout the importer reads (items under soldaren).</summary>
        private static string ProcNFe(string crt, string cEAN, string protocolo = "<protNFe versao=\"4.00\"><infProt><chNFe>" + Chave + "</chNFe></infProt></protNFe>") =>
            "<nfeProc versao=\"4.00\" xmlns=\"http://www.portalfiscal.inf.br/nfe\"><NFe><infNFe Id=\"NFe" + Chave + "\" versao=\"4.00\">" +
            "<ide><natOp>VENDA</natOp><serie>2</serie><nNF>1234</nNF><dhEmi>2024-03-15T10:00:00-03:00</dhEmi></ide>" +
            "<emit><CNPJ>11222333000181</CNPJ><xNome>DISTRIBUIDORA TESTE</xNome><IE>123456</IE><enderEmit><xLgr>RUA A</xLgr><nro>10</nro>" +
            "<xBairro>CENTRO</xBairro><cMun>3550308</cMun><UF>SP</UF><CEP>01001000</CEP></enderEmit><CRT>" + crt + "</CRT></emit>" +
            "<dest><CNPJ>99888777000166</CNPJ></dest>" +
            "<soldaren nItem=\"1\"><prod><cProd>A1</cProd><cEAN>" + cEAN + "</cEAN><xProd>DIPIRONA 500MG</xProd><NCM>30049099</NCM><CFOP>5405</CFOP>" +
            "<uCom>CX</uCom><qCom>2.0000</qCom><vUnCom>10.50</vUnCom><vProd>21.00</vProd><cEANTrib>" + cEAN + "</cEANTrib>" +
            "<rastro><nLote>L01</nLote><qLote>2.000</qLote><dFab>2024-01-01</dFab><dVal>2026-01-31</dVal></rastro>" +
            "<med><cProdANVISA>1234567890123</cProdANVISA><vPMC>30.50</vPMC></med></prod>" +
            "<imposto><ICMS><ICMS00><orig>0</orig><CST>00</CST><modBC>3</modBC><vBC>21.00</vBC><pICMS>18.00</pICMS><vICMS>3.78</vICMS></ICMS00></ICMS>" +
            "<IPI><cEnq>999</cEnq><IPITrib><CST>50</CST><vBC>21.00</vBC><pIPI>5.00</pIPI><vIPI>1.05</vIPI></IPITrib></IPI>" +
            "<PIS><PISAliq><CST>01</CST><vBC>21.00</vBC><pPIS>1.65</pPIS><vPIS>0.35</vPIS></PISAliq></PIS></imposto></soldaren>" +
            "<total><ICMSTot><vBC>21.00</vBC><vICMS>3.78</vICMS><vProd>21.00</vProd><vIPI>1.05</vIPI><vNF>22.05</vNF></ICMSTot></total>" +
            "<transp><modFrete>1</modFrete><transporta><CNPJ>55444333000122</CNPJ><xNome>TRANSPORTES</xNome><UF>SP</UF></transporta></transp>" +
            "<cobr><dup><nDup>001</nDup><dVenc>2024-04-15</dVenc><vDup>11.00</vDup></dup><dup><nDup>002</nDup><dVenc>2024-05-15</dVenc><vDup>11.05</vDup></dup></cobr>" +
            "<infAdic><infCpl>PEDIDO 77</infCpl></infAdic></infNFe></NFe>" + protocolo + "</nfeProc>";

        private static NfeBaseXml Ler(string xml)
        {
            var doc = new XmlDocument();
            doc.LoadXml(xml);
            // NFBaseXml reads the loaded document into the entity graph that the tests inspect.
            return new NfeImportXml(doc).NFBaseXml();
        }

        [Fact]
        public void NfeImportXml_ReadsHeaderItemsLotsBillsSupplierAndCarrier()
        {
            var nota = Ler(ProcNFe("3", "7891234567895"));

            var cab = nota.NfeCab;
            // The emission time and its -03:00 offset are dropped, which leaves the date
            // 2024-03-15.
            Assert.Equal((Chave, "1234", "2", new DateTime(2024, 3, 15), "PEDIDO 77"), (cab.ChaveNFE, cab.NumNF, cab.SerieNF, cab.DataEmissao, cab.InfAdicionais));
            Assert.Equal((22.05f, 21f, 3.78f, 1.05f), (cab.TotalNF, cab.ValorBCIcms, cab.ValorIcms, cab.ValorIpi));
            // CRT 3 gives regime 3 and situation "00"; compare regime 1 and "08" in the Simples
            // Nacional test.
            Assert.Equal((true, 3, "00"), (cab.BoletoNF, cab.RegimeTrib, cab.CodSituacaoNF));
            Assert.Equal(("99888777000166", "VENDA", "3"), (nota.DestCnpj, nota.NatOperacao, nota.EmitenteCrt));

            // One soldaren element gives one item.
            var item = Assert.Single(nota.NfeItens);
            Assert.Equal((1, "A1", "7891234567895", "DIPIRONA 500MG", "5405", 2f, 21f), (item.SeqItem, item.CodProdFornec, item.CodBarra, item.DescrProdFornec, item.CFOP, item.QtdComer, item.ValorProd));
            // PisCofins is "S" for this item, whose PIS group has CST 01.
            Assert.Equal(("00", 18f, 3.78f, 1.05f, "S"), (item.CST, item.AliquotaIcms, item.ValorIcms, item.IpiValor, item.PisCofins));

            var lote = Assert.Single(nota.LotesProduto);
            // The lot joins rastro (number, quantity, expiry) with med (ANVISA code, maximum
            // price) and points back to the item by sequence and barcode; dFab is not checked.
            Assert.Equal(("L01", 2f, new DateTime(2026, 1, 31), "1234567890123", 30.5f, 1, "7891234567895"),
                (lote.NumLote, lote.QuantLote, lote.DataValidade, lote.CodProdAnvisa, lote.PrecoMaximo, lote.SeqItem, lote.CodBarra));

            // nDup values "001" and "002" become parcel numbers 1 and 2.
            Assert.Equal(new[] { (1, new DateTime(2024, 4, 15), 11f), (2, new DateTime(2024, 5, 15), 11.05f) },
                nota.Boletos.Select(b => (b.NumParcela, b.Vencimento, b.Valor)));
            // The issuer's CNPJ lands in the Cpf field, and cMun becomes an integer.
            Assert.Equal(("DISTRIBUIDORA TESTE", "11222333000181", "RUA A", 3550308, "SP"),
                (nota.PessoaFornecedor.Nome, nota.PessoaFornecedor.Cpf, nota.PessoaFornecedor.Endereco, nota.PessoaFornecedor.CodCidade, nota.PessoaFornecedor.UF));
            Assert.Equal(("55444333000122", "TRANSPORTES", "1"), (nota.Transporte.CNPJ, nota.Transporte.NomeTransportadora, nota.Transporte.ModFrete));
        }

        [Fact]
        public void NfeImportXml_SimplesNacionalIssuer_TaxesTheWholeProductValue_AndCodesAMissingGtin()
        {
            var nota = Ler(ProcNFe("1", "SEM GTIN"));

            var item = Assert.Single(nota.NfeItens);
            Assert.Equal((21f, "3"), (item.ValorBCIcms, item.ModBCIcms));
            Assert.Equal((21f, 1, "08"), (nota.NfeCab.ValorBCIcms, nota.NfeCab.RegimeTrib, nota.NfeCab.CodSituacaoNF));
            // Without a GTIN the importer fills in a 15-digit code, and the same code goes into
            // the lot so that item and lot still match.
            Assert.Matches("^[0-9]{15}$", item.CodBarra);
            Assert.Equal(item.CodBarra, nota.LotesProduto[0].CodBarra);
        }

        [Fact]
        public void ValidarXmlNfe_RefusesAFileWithoutTheAuthorisationProtocol()
        {
            // A unique name keeps runs apart, and the file is deleted in finally.
            var arquivo = Path.Combine(Path.GetTempPath(), "fiscal-nfe-" + Guid.NewGuid().ToString("N") + ".xml");
            // An empty protocol leaves protNFe out entirely.
            File.WriteAllText(arquivo, ProcNFe("3", "7891234567895", protocolo: ""));
            try
            {
                // Validation answers false instead of throwing.
                Assert.False(NfeImportXml.ValidarXmlNfe(arquivo));
            }
            finally { File.Delete(arquivo); }
        }

        [Fact]
        public void SetGravarNF_LooksUpTheRecipientStoreOnSqlServerFirst()
        {
            var nota = Ler(ProcNFe("3", "7891234567895"));

            // The expected failure is a SqlException from the closed port, not an error over the
            // empty product and CFOP lists.
            Assert.Throws<SqlException>(() => new NfeGravarDb().SetGravarNF(nota, new List<Produto>(), new List<CfopVinculoNF>(), false));
        }
    }
}
