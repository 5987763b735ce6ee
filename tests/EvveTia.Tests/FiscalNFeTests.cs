/*
 * Covers NF-e generation, XML signing with a self-signed A1 certificate, event batches, schema
 * validation and the numbering-withdrawal request. Calls that start by reading the time from SQL
 * Server are checked by finding, in their error, the message SqlClient gives for the closed port.
 * Signatures are verified with SignedXml. Event batches are validated against EsquemaLote, written
 * to a temporary file for each use. The tests share the Fiscal collection and run alone after
 * FiscalAmbiente.Iniciar sets the connection strings and culture.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Security.Cryptography.Xml;
using System.Xml;
using EvveTia.Classes.Geral;
using EvveTia.Classes.Notas;
using EvveTia.Classes.Notas.NFE;
using Xunit;

namespace EvveTia.Tests
{
    /// <summary>NF-e: building the invoice, signing with the A1 certificate, and the events.</summary>
    [Collection("Fiscal")]
    public class FiscalNFeTests
    {
        /// <summary>
        /// The NF-e namespace, used in the test documents and as the schema's target namespace.
        /// </summary>
        private const string Ns = "http://www.portalfiscal.inf.br/nfe";
        /// <summary>
        /// Used in infNFe Ids, event Ids and chNFe, where the schema requires exactly 44 digits.
        /// </summary>
        private const string Chave = "35240311222333000181550010000000011000000010";

        public FiscalNFeTests() => FiscalAmbiente.Iniciar();

        [Fact]
        public void GerarNFe_TakesTheEmissionTimeFromSqlServerFirst()
        {
            // Throws requires the exact type, so the database failure reaches the caller wrapped
            // in a plain Exception.
            var ex = Assert.Throws<Exception>(() => NFeXml.GerarNFe(new NFeConfig(), new EmpresaNf(), new Pessoa(), new NFSaidaCab(),
                new List<NFBaseItens>(), "1", null, null, null));
            // ErroConexao opens the same closed-port connection to get the first line of
            // SqlClient's message.
            Assert.Contains(FiscalAmbiente.ErroConexao(), ex.Message);
        }

        [Fact]
        public void Assinar_SignsInfNFeAndTheSignatureVerifiesWithTheCertificate()
        {
            var cert = FiscalAmbiente.Certificado();
            var doc = new XmlDocument();
            // The input carries an XML declaration, which is what the FirstChild check below looks
            // at.
            doc.LoadXml($"<?xml version=\"1.0\" encoding=\"UTF-8\"?><NFe xmlns=\"{Ns}\"><infNFe Id=\"NFe{Chave}\" versao=\"4.00\"><ide><nNF>1</nNF></ide>" +
                "<emit><CNPJ>11222333000181</CNPJ></emit></infNFe></NFe>");
            var assinador = new CertificadoDigital();

            // Returns the signed document and hands out the Signature element through the out
            // parameter.
            var assinado = assinador.Assinar(doc, "infNFe", cert, out var assinatura);

            Assert.True(assinador.ok, assinador.mensagem);
            // The first node of the result is an element, so the declaration is not its first
            // child.
            Assert.IsType<XmlElement>(assinado.FirstChild);
            var raiz = assinado.DocumentElement;
            // The signature is appended inside NFe, after infNFe.
            Assert.Equal("Signature", raiz.LastChild.LocalName);
            // The reference points at infNFe by its Id.
            Assert.Equal("#NFe" + Chave, raiz.GetElementsByTagName("Reference", SignedXml.XmlDsigNamespaceUrl)[0].Attributes["URI"].Value);
            var conferir = new SignedXml(assinado);
            conferir.LoadXml(assinatura);
            // Passing true checks only the signature value against the certificate's key, without
            // validating the certificate itself.
            Assert.True(conferir.CheckSignature(cert, true));
        }

        [Fact]
        public void Assinar_WithoutTheTag_ReportsTheFailureAndReturnsNoSignature()
        {
            var doc = new XmlDocument();
            doc.LoadXml($"<NFe xmlns=\"{Ns}\"><infNFe Id=\"NFe{Chave}\"/></NFe>");
            var assinador = new CertificadoDigital();

            // The document has no infEvento, so signing fails.
            assinador.Assinar(doc, "infEvento", FiscalAmbiente.Certificado(), out var assinatura);

            Assert.False(assinador.ok);
            // No signature element comes back when signing fails.
            Assert.Null(assinatura);
            Assert.StartsWith("Falha detectada ao efetuar assinatura digital", assinador.mensagem);
        }

        [Fact]
        public void Event_SignedAndBatched_ValidatesAgainstTheStructureTheCodeWrites()
        {
            // infEvento and soldarenEvento are reached through the evento and are not created
            // here.
            var evento = new evento { versao = "1.00" };
            var inf = evento.infEvento;
            // The Id repeats the event type and the key, followed by "01".
            inf.Id = "ID210210" + Chave + "01"; inf.cOrgao = "91"; inf.tpAmb = "2"; inf.CNPJ = "99888777000166"; inf.chNFe = Chave;
            inf.dhEvento = "2024-03-15T10:00:00-03:00"; inf.tpEvento = "210210"; inf.nSeqEvento = "1"; inf.verEvento = "1.00";
            inf.soldarenEvento.versao = "1.00"; inf.soldarenEvento.descEvento = "Ciencia da Operacao";

            var xmlEvento = FuncoesNFe.GeraXMLEventoNFe(evento);
            var assinador = new CertificadoDigital();
            // The returned document is not kept, and the batch below is built from xmlEvento.
            assinador.Assinar(xmlEvento, "infEvento", FiscalAmbiente.Certificado(), out _);
            // Lot number 42 is padded to 15 digits, the form the schema's idLote pattern asks for.
            var lote = FuncoesNFe.GeraLoteEnventoNFe(xmlEvento, 42);

            Assert.True(assinador.ok, assinador.mensagem);
            Assert.Equal("000000000000042", lote.DocumentElement["idLote"].InnerText);
            var xsd = Path.Combine(Path.GetTempPath(), "fiscal-envEvento-" + Guid.NewGuid().ToString("N") + ".xsd");
            File.WriteAllText(xsd, EsquemaLote);
            try
            {
                // The xs:any after infEvento has no minOccurs, so one xmldsig element is required:
                // the batch passes only if it carries the signature.
                Assert.True(ValidaXML.ValidarShema(lote, xsd, out var erros), erros);
                var chNFe = lote.GetElementsByTagName("chNFe")[0];
                // The schema requires chNFe, so removing it must make validation fail.
                chNFe.ParentNode.RemoveChild(chNFe);
                Assert.False(ValidaXML.ValidarShema(lote, xsd, out erros));
                Assert.Contains("Linha: 1", erros);
            }
            finally { File.Delete(xsd); }
        }

        [Fact]
        public void RegistrarManifDest_TakesTheEventTimeFromSqlServer_AndReturnsTheErrorText()
        {
            // The certificate is handed over as PFX bytes together with their password.
            var config = new NFeConfig { CertificadoDigital = FiscalAmbiente.Pfx(), SenhaCertificadoDigital = "123", TipoAmbiente = "2", NFeVersaoEvento = "1.00" };
            var empresa = new EmpresaNf { Cnpj = "99888777000166", UF = "SP", CodCidade = 3550308 };

            var sb = NFeEventos.RegistrarManifDest(config, new List<string> { Chave }, empresa, "Ciencia da Operacao", TipoEvento.CienciaOperacao, 1);

            // The error comes back as text in the returned StringBuilder instead of being thrown.
            Assert.Contains(FiscalAmbiente.ErroConexao(), sb.ToString());
        }

        [Fact]
        public void Validar_WithASchemaThatDoesNotLoad_ReportsItInsteadOfPassingTheDocument()
        {
            var xsd = Path.Combine(Path.GetTempPath(), "fiscal-cortado-" + Guid.NewGuid().ToString("N") + ".xsd");
            // Half of the schema is not well-formed XML, so it cannot load.
            File.WriteAllText(xsd, EsquemaLote.Substring(0, EsquemaLote.Length / 2));
            var doc = new XmlDocument();
            doc.LoadXml($"<NFe xmlns=\"{Ns}\"><infNFe Id=\"NFe{Chave}\"/></NFe>");
            try
            {
                // An empty string would mean the document passed.
                Assert.NotEqual("", ValidaXML.Validar(doc, xsd));
            }
            finally { File.Delete(xsd); }
        }

        [Fact]
        public void Inutilizacao_OfLastYearsNumbers_SendsTheYearOfTheRange()
        {
            // Last year's two-digit year.
            var ano = DateTime.Now.AddYears(-1).ToString("yy");
            var inut = new NFeInutilizadas { Ano = ano, ModeloNf = "55", Serie = 1, NumInicial = 10, NumFinal = 12, Motivo = "Numeracao pulada na emissao" };

            var pedido = EvveTia.Classes.Notas.NFE.FuncoesDiversas.FuncoesNFe.NFeEventoInutilizacao(
                new NFeConfig { NFeVersao = "4.00", TipoAmbiente = "2" }, inut, "35", "11222333000181");

            // After "ID" come the cUF 35, the year, the CNPJ, the model 55, series 1 written as
            // 001, and the first and last numbers 10 and 12 as nine digits each.
            Assert.Equal("ID35" + ano + "11222333000181" + "55001000000010000000012", pedido.infInut.Id);
            Assert.Equal(ano, pedido.infInut.ano);
        }

        /// <summary>envEvento as GeraLoteEventoNFe and GeraXMLEventoNFe write it, the signature after infEvento.</summary>
        private const string EsquemaLote =
            "<xs:schema xmlns:xs=\"http://www.w3.org/2001/XMLSchema\" xmlns=\"" + Ns + "\" targetNamespace=\"" + Ns + "\" elementFormDefault=\"qualified\">" +
            "<xs:element name=\"envEvento\"><xs:complexType><xs:sequence><xs:element name=\"idLote\"><xs:simpleType><xs:restriction base=\"xs:string\"><xs:pattern value=\"[0-9]{15}\"/></xs:restriction></xs:simpleType></xs:element>" +
            "<xs:element name=\"evento\" maxOccurs=\"20\"><xs:complexType><xs:sequence>" +
            "<xs:element name=\"infEvento\"><xs:complexType><xs:sequence>" +
            "<xs:element name=\"cOrgao\" type=\"xs:string\"/><xs:element name=\"tpAmb\" type=\"xs:string\"/>" +
            "<xs:choice><xs:element name=\"CNPJ\" type=\"xs:string\"/><xs:element name=\"CPF\" type=\"xs:string\"/></xs:choice>" +
            "<xs:element name=\"chNFe\"><xs:simpleType><xs:restriction base=\"xs:string\"><xs:pattern value=\"[0-9]{44}\"/></xs:restriction></xs:simpleType></xs:element>" +
            "<xs:element name=\"dhEvento\" type=\"xs:string\"/><xs:element name=\"tpEvento\" type=\"xs:string\"/><xs:element name=\"nSeqEvento\" type=\"xs:string\"/><xs:element name=\"verEvento\" type=\"xs:string\"/>" +
            "<xs:element name=\"soldarenEvento\"><xs:complexType><xs:sequence><xs:element name=\"descEvento\" type=\"xs:string\"/>" +
            "<xs:element name=\"xCorrecao\" type=\"xs:string\" minOccurs=\"0\"/><xs:element name=\"xCondUso\" type=\"xs:string\" minOccurs=\"0\"/>" +
            "<xs:element name=\"nProt\" type=\"xs:string\" minOccurs=\"0\"/><xs:element name=\"xJust\" type=\"xs:string\" minOccurs=\"0\"/>" +
            "</xs:sequence><xs:attribute name=\"versao\" use=\"required\"/></xs:complexType></xs:element>" +
            "</xs:sequence><xs:attribute name=\"Id\" use=\"required\"/></xs:complexType></xs:element>" +
            "<xs:any namespace=\"http://www.w3.org/2000/09/xmldsig#\" processContents=\"skip\"/>" +
            "</xs:sequence><xs:attribute name=\"versao\" use=\"required\"/></xs:complexType></xs:element>" +
            "</xs:sequence><xs:attribute name=\"versao\" use=\"required\"/></xs:complexType></xs:element></xs:schema>";
    }
}
