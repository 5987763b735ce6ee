/*
 * Each test builds a SPED Fiscal or SPED Contribuições record generator, asks it for single
 * records and compares their text with the expected pipe-delimited line. Amounts are written with
 * a comma and two decimals, dates as ddMMyyyy, and some codes are padded to fixed widths. The
 * generators count the records they have written, so each closing record (C990, E990, H990, 9990,
 * 9999) depends on the calls made before it in the same test.
 */
using System;
using System.Data.SqlClient;
using System.Linq;
using EvveTia.Classes.Cat52;
using EvveTia.Classes.Geral;
using EvveTia.Classes.Historico;
using EvveTia.Classes.Notas;
using EvveTia.Classes.SpedFiscal;
using EvveTia.Classes.Sngpc;
using Xunit;
using Contrib = EvveTia.Classes.SpedContrib.Blocos;
using Fiscal = EvveTia.Classes.SpedFiscal.Blocos;

namespace EvveTia.Tests
{
    /// <summary>The pipe-delimited records of SPED Fiscal (with the CAT-52 coupon records) and SPED Contribuições; SNGPC.</summary>
    [Collection("Fiscal")]
    public class FiscalSpedTests
    {
        /// <summary>
        /// Written verbatim into every C100 record, fiscal and contributions alike, right after the
        /// zero-padded invoice number.
        /// </summary>
        private const string Chave = "35240311222333000181550010000000011000000010";

        public FiscalSpedTests() => FiscalAmbiente.Iniciar();

        /// <summary>
        /// Company data for both 0000 records; in the fiscal one the slot between the CNPJ and the
        /// UF stays empty, and CodCidade and InscMun follow the state registration.
        /// </summary>
        private static EmpresaNf Empresa() => new EmpresaNf
        {
            RazaoSocial = "FARMACIA TESTE LTDA", Cnpj = "99888777000166", UF = "SP", InscEst = "123456789", InscMun = "987", CodCidade = 3550308
        };

        /// <summary>
        /// Invoice header shared by the C100 tests. The situacao argument becomes the situation
        /// code: "00" gives a full record and "02" one with only the identifying fields. Float
        /// amounts print with two decimals, so 150.5f is 150,50 and 1.65f is 1,65.
        /// </summary>
        private static NfEntradaCab Nota(string situacao) => new NfEntradaCab
        {
            TipoOperacao = "0", IndicadorEmitenteNF = "1", CNPJCPF = "11222333000181", ModeloNF = "55", CodSituacaoNF = situacao,
            SerieNF = "1", NumNF = "1234", ChaveNFE = Chave, DataEmissao = new DateTime(2024, 3, 15), DataLanc = new DateTime(2024, 3, 18),
            TotalNF = 150.5f, ValorBCIcms = 100f, ValorIcms = 18f, ValorIpi = 5f, RegimeTrib = 3, ValorPis = 1.65f, ValorCofins = 7.6f
        };

        [Fact]
        public void SpedFiscal_WritesOpeningInvoiceAndClosingRecordsWithTheirCounts()
        {
            var b0 = new Fiscal.Bloco0GerarTxt();
            var bc = new Fiscal.BlocoCGerarTxt();
            var b9 = new Fiscal.Bloco9GerarTxt();

            Assert.Equal("|0000|017|0|01032024|31032024|FARMACIA TESTE LTDA|99888777000166||SP|123456789|3550308|987||A|1|",
                b0.GerarReg0000(Empresa(), "01032024", "31032024", "9", "017", TipoTributacaoEmpresa.Normal).ToString());
            Assert.Equal("|C001|0|", bc.GerarRegC001().ToString());
            // NumNF 1234 is padded to nine digits as 000001234. The fiscal version writes 0,00 in
            // the two fields after the IPI, where the contributions version writes PIS and COFINS.
            Assert.Equal("|C100|0|1|11222333000181|55|00|1|000001234|" + Chave + "|15032024|18032024|150,50|1|0,00|0,00|150,50|1|0,00|0,00|0,00|100,00|18,00|0,00|0,00|5,00|0,00|0,00|0,00|0,00|",
                bc.GerarRegC100(Nota("00"), false).ToString());
            // Three, because C001, C100 and the C990 record itself are all counted.
            Assert.Equal("|C990|3|", bc.GerarRegC990().ToString());
            b9.GerarReg9001();
            Assert.Equal("|9900|C100|1|", b9.GerarReg9900("C100", bc.ContadorRegistroC100).ToString());
            // Four while only 9001, 9900 and 9990 have been written, so the count already includes
            // the 9999 record still to come.
            Assert.Equal("|9990|4|", b9.GerarReg9990().ToString());
            // The total is the sum of the three block counters: one 0000 record, three in block C
            // and four in block 9, giving 8.
            Assert.Equal("|9999|8|", Fiscal.Bloco9999GerarTxt.GerarReg(b0.ContadorBloco0 + bc.ContadorBlocoC + b9.ContadorBloco9).ToString());
        }

        [Fact]
        public void SpedFiscal_CancelledInvoice_LeavesParticipantDatesAndValuesEmpty()
        {
            // A cancelled invoice keeps its operation, issuer, model, situation, series, number
            // and key, but writes the participant and every later field empty.
            Assert.Equal("|C100|0|1||55|02|1|000001234|" + Chave + "|||||||||||||||||||||",
                new Fiscal.BlocoCGerarTxt().GerarRegC100(Nota("02"), false).ToString());
        }

        [Fact]
        public void SpedFiscal_WritesTheIcmsAssessmentAndTheInventoryBlocks()
        {
            var be = new Fiscal.BlocoEGerarTxt();
            var bh = new Fiscal.BlocoHGerarTxt();
            // Range(2, 14) yields 2..15, so the keys run from E110-02 to E110-15 and each maps to
            // its own number (E110-02 to "2,00"). The expected line shows the fields in key order.
            var apuracao = Enumerable.Range(2, 14).ToDictionary(i => $"E110-{i:00}", i => i + ",00");
            var produto = new ProdEstoqueMes { CodProduto = 789, UniComer = "CX", Quantidade = 3, Valor = 12.5m, Total = 37.5m, ValorIcms = 6.75m, CstIcms = "60" };

            // Records are appended without a separator, so each record's text ends at its closing
            // pipe.
            Assert.Equal("|E001|0||E100|01032024|31032024|", be.GerarRegE001().Append(be.GerarRegE100("01032024", "31032024")).ToString());
            Assert.Equal("|E110|2,00|3,00|4,00|5,00|6,00|7,00|8,00|9,00|10,00|11,00|12,00|13,00|14,00|15,00|", be.GerarRegE110(apuracao).ToString());
            Assert.Equal("|E990|4|", be.GerarRegE990().ToString());
            Assert.Equal("|H001|0||H005|31122023|37,50|01|", bh.GerarRegH001().Append(bh.GerarRegH005("31122023", 37.5m)).ToString());
            Assert.Equal("|H010|789|CX|3|12,50|37,50|0|||1.1.3|37,50|", bh.GerarRegH010(produto, "1.1.3").ToString());
            Assert.Equal("|H020|060|37,50|6,75|", bh.GerarRegH020(produto).ToString());
            Assert.Equal("|H990|5|", bh.GerarRegH990().ToString());
        }

        [Fact]
        public void SpedFiscal_E210_SalesRetentionAboveThePurchaseCredit_IsOwedAndNoCreditIsCarried()
        {
            // Worked case: retention on sales of 25 less purchase ST of 10 leaves 15,00 owed, and
            // the credit fields stay 0,00.
            var registro = new Fiscal.SpedRegE200eE210 { UF = "SP", ValorSubstTrib = 10m, ValorRetSubstTrib = 25m };

            Assert.Equal("|E210|0|0,00|0,00|0,00|10,00|0,00|25,00|0,00|0,00|0,00|0,00|15,00|0,00|0,00|",
                new Fiscal.BlocoEGerarTxt().GerarRegE210(registro).ToString());
        }

        [Fact]
        public void SpedFiscal_C190_ReportsABaseReductionOnlyForTheReducedBaseCsts()
        {
            var bc = new Fiscal.BlocoCGerarTxt();

            // CST 40 is padded to 040 and its reduction field is 0,00, although total 100 less
            // base 0 would give 100.
            Assert.Equal("|C190|040|5102|0,00|100,00|0,00|0,00|0,00|0,00|0,00|0,00||",
                bc.GerarRegC190(new NFSaidaItens { CST = "40", CFOP = "5102", TotalItem = 100f }, 3, "1").ToString());
            // Worked case: CST 20 with total 100 and base 60 reports a reduction of 100 − 60 =
            // 40,00, next to rate 18,00 and ICMS 10,80.
            Assert.Equal("|C190|020|5102|18,00|100,00|60,00|10,80|0,00|0,00|40,00|0,00||",
                bc.GerarRegC190(new NFSaidaItens { CST = "20", CFOP = "5102", TotalItem = 100f, ValorBCIcms = 60f, AliquotaIcms = 18f, ValorIcms = 10.8f }, 3, "1").ToString());
        }

        [Fact]
        public void SpedContribuicoes_WritesOpeningEstablishmentInvoiceClosingAndOtherOperationRecords()
        {
            var b0 = new Contrib.Bloco0GerarTxt();
            var bc = new Contrib.BlocoCGerarTxt();

            Assert.Equal("|0000|006|0|||01032024|31032024|FARMACIA TESTE LTDA|99888777000166|SP|3550308||00|2|",
                b0.GerarReg0000(Empresa(), "01032024", "31032024", "006", "0", "").ToString());
            Assert.Equal("|C010|99888777000166||", bc.GerarRegC010("99888777000166").ToString());
            // Same invoice as the fiscal C100, but PIS 1,65 and COFINS 7,60 are filled in, and the
            // field after the second 150,50 is 9 instead of 1.
            Assert.Equal("|C100|0|1|11222333000181|55|00|1|000001234|" + Chave + "|15032024|18032024|150,50|1|0,00|0,00|150,50|9|0,00|0,00|0,00|100,00|18,00|0,00|0,00|5,00|1,65|7,60|0,00|0,00|",
                bc.GerarRegC100(Nota("00")).ToString());
            Assert.Equal("|C990|3|", bc.GerarRegC990().ToString());
            var bf = new Contrib.BlocoFGerarTxt();
            // Worked case: base 1000 at 1,65 gives 16,50 and at 7,60 gives 76,00. The first
            // argument, 7, is written in the third field.
            Assert.Equal("|F010|99888777000166||F100|0|7|1AL|15032024|1000,00|50|1000,00|1,65|16,50|50|1000,00|7,60|76,00|05|0||||",
                bf.GerarRegF010("99888777000166").Append(bf.GerarRegF100(7, new DateTime(2024, 3, 15), 1000m, 1.65m, 7.6m)).ToString());
        }

        [Fact]
        public void SpedContribuicoes_M210_WritesTheBaseAsTheAdjustedBase()
        {
            // The base fills both the base and the adjusted-base fields, the rate gets four
            // decimals (1,6500), and the contribution 16,50 appears at both ends of the value
            // fields.
            Assert.Equal("|M210|01|1000,00|1000,00|0,00|0,00|1000,00|1,6500|||16,50|0,00|0,00|0,00|0,00|16,50|",
                new Contrib.BlocoMGerarTxt().GerarRegM210(1000m, 1.65m, 16.50m).ToString());
        }

        [Fact]
        public void Cat52_CouponRecordsBecomeTheBlockCLinesOfTheFiscalPrinter()
        {
            var bc = new Fiscal.BlocoCGerarTxt();
            var dia = new DateTime(2024, 3, 15);
            var item = new Cat52RegE15 { CodProduto = 789, Quantidade = 2, EmbVendaTipo = "UN", ValorLiquido = 19.9m, CstIcms = "000", CFOP = "5102", AliquotaIcms = 18, ValorIcms = 3.58m };

            Assert.Equal("|C400|2D|MP-4200|BE0123456789|001|", bc.GerarRegC400(new Cat52RegE01 { Modelo = "MP-4200", NumFabricante = "BE0123456789", NumECF = "001" }).ToString());
            Assert.Equal("|C405|15032024|007|120|4567|10500,00|350,75|",
                bc.GerarRegC405(new Cat52RegE12 { DataEmissao = dia, CRO = "7", CRZ = "120", COO = "4567", GTFinal = 10500m, ValorVendaBruta = 350.75m }).ToString());
            Assert.Equal("|C420|01T1800|300,00|01||", bc.GerarRegC420(new Cat52RegE13 { CodTotalizador = "01T1800", ValorTotalizador = 300m }).ToString());
            Assert.Equal("|C460|2D|00|4567|15032024|19,90|0,00|0,00|11144477735||",
                bc.GerarRegC460(new Cat52RegE14 { COO = "4567", Cancelado = "N", DataEmissao = dia, ValorLiquido = 19.9m, CpfCnpj = "11144477735" }).ToString());
            Assert.Equal("|C470|789|2,00|0|UN|19,90|000|5102|18,00|0,00|0,00|", bc.GerarRegC470(item).ToString());
            Assert.Equal("|C490|000|5102|18,00|19,90|19,90|3,58||", bc.GerarRegC490(item).ToString());
            Assert.Equal("|C990|7|", bc.GerarRegC990().ToString());
        }

        [Fact]
        public void Cat52_CancelledCouponOrInvalidBuyerDocument_IsWrittenEmpty()
        {
            var bc = new Fiscal.BlocoCGerarTxt();
            var cupom = new Cat52RegE14 { COO = "4567", Cancelado = "S", DataEmissao = new DateTime(2024, 3, 15), ValorLiquido = 19.9m, CpfCnpj = "11144477735" };

            // Cancelado "S" gives situation 02 and empties every field after the COO.
            Assert.Equal("|C460|2D|02|4567|||||||", bc.GerarRegC460(cupom).ToString());
            // The same instance is reused with only the buyer document changed. The expected line
            // drops the document but keeps the date and the value.
            cupom.Cancelado = "N"; cupom.CpfCnpj = "11144477700";
            Assert.Equal("|C460|2D|00|4567|15032024|19,90|0,00|0,00|||", bc.GerarRegC460(cupom).ToString());
        }

        [Fact]
        public void Sngpc_PeriodErrors_AreQueriedOnSqlServer()
        {
            // Passes only if the call gets as far as a SQL Server connection and fails there with
            // SqlException.
            Assert.Throws<SqlException>(() => ArquivoSngpc.ErrosPeriodo(1, new DateTime(2024, 3, 1), new DateTime(2024, 3, 31)));
        }
    }
}
