/*
 * Gathers the ICMS figures for the assessment part of block E, using the C490, C190 and purchase
 * lists from BlocoCDadosBd and one direct SQL query. The results are returned as formatted strings
 * or records for BlocoEGerarTxt. SpedRegE110eE116ApuracaoIcms fills a dictionary keyed by register
 * and field number, which GerarRegE110 and GerarRegE116 read by those exact keys.
 * SpedRegE200eE210IcmsSubstTributaria totals substitution tax per state for GerarRegE210.
 * SpedRegResumoApuracaoIcms builds a labelled summary of debits and credits. Each method creates
 * and disposes its own command object, and none keeps state between calls.
 */
using System.Linq;
using System.Collections.Generic;
using EvveTia.Classes.Cat52;
using EvveTia.Classes.Notas;
using System;
using System.Text;
using EvveTia.Classes.AcessoDados;

namespace EvveTia.Classes.SpedFiscal.Blocos
{
    public class BlocoEDadosBd
    {
        /// <summary>
        /// Computed amounts use ToString("0.00"), which takes the current culture's decimal
        /// separator, while fixed fields are the literal "0,00", so both forms agree only under a
        /// culture whose separator is a comma. Every key that GerarRegE110 and GerarRegE116 read
        /// must be added here, or their indexer throws.
        /// </summary>
        public static Dictionary<string, string> SpedRegE110eE116ApuracaoIcms(int codEmpresa, DateTime dataInicial, DateTime dataFinal,TipoTributacaoEmpresa tipoTributacaoEmpresa)
        {
            Dictionary<string, string> dicRegistros = new Dictionary<string, string>();

            var conexao = DAL.ObjectCommand();

            decimal valorTotalDebitos = 0;
            decimal valorTotalCreditos = 0;
            decimal icmsComprasSimples = 0;
            decimal valorIcmsApuradoSicontbil = 0;
            decimal valorEstorno = 0;
            decimal icmsCompras = 0;
            decimal icmsNfeDevCompraSaida = 0;
            decimal icmsNfeDevVendaEntrada = 0;

            List<Cat52RegE15> listaNfsCons2116 = BlocoCDadosBd.SpedRegC490(codEmpresa, dataInicial, dataFinal);

            // The C490 ICMS total becomes one of the three debit parts summed into
            // valorIcmsApuradoSicontbil below.
            valorEstorno = listaNfsCons2116.Sum(l => l.ValorIcms);

            List<NFBaseItens> listaNfceCF = BlocoCDadosBd.SpedRegC190NFCe(codEmpresa, dataInicial, dataFinal,tipoTributacaoEmpresa);

            // NFC-e ICMS from the C190 list is the second debit part.
            valorTotalDebitos = (decimal)listaNfceCF.Sum(l => l.ValorIcms);

            List<NFBaseItens> listaNfe = BlocoCDadosBd.SpedRegC190NFe(codEmpresa, dataInicial, dataFinal, tipoTributacaoEmpresa);
            List<NFBaseItens> listaCompraResuItens = BlocoCDadosBd.SpedRegC190NFEntradaCompraResumoItens(codEmpresa, dataInicial, dataFinal,tipoTributacaoEmpresa);

            // Purchase items are split by RegimeTrib: 3 feeds the ordinary credit and 1 is kept
            // apart as icmsComprasSimples. Items with any other RegimeTrib are left out of both
            // sums.
            icmsCompras =(decimal) listaCompraResuItens.Where(l => l.RegimeTrib == 3).Sum(l => l.ValorIcms);

            icmsComprasSimples = (decimal)listaCompraResuItens.Where(l => l.RegimeTrib == 1).Sum(l => l.ValorIcms);

            // Only NF-e with Status "F" count. TipoOperacao "0" goes to credit and "1" to debit,
            // and any other value is ignored.
            icmsNfeDevVendaEntrada = (decimal)listaNfe.Where(l => l.TipoOperacao == "0" && l.Status == "F").Sum(l => l.ValorIcms); //DevVenda       => Cred Icms

            icmsNfeDevCompraSaida = (decimal)listaNfe.Where(l => l.TipoOperacao == "1" && l.Status == "F").Sum(l => l.ValorIcms);  //DevCompra      => Deb Icms

            // This first credit total leaves out Simples purchases, and it is the value reported
            // in E110-06.
            valorTotalCreditos = icmsCompras + icmsNfeDevVendaEntrada;

            // Total debits are the C490 ICMS plus purchase returns plus NFC-e ICMS. For example,
            // 200 + 50 + 750 gives 1000.00 in E110-02.
            valorIcmsApuradoSicontbil = valorEstorno + icmsNfeDevCompraSaida + valorTotalDebitos;

            dicRegistros.Add("E110-02",valorIcmsApuradoSicontbil.ToString("0.00"));
            dicRegistros.Add("E110-03","0,00");
            dicRegistros.Add("E110-04", "0,00");
            dicRegistros.Add("E110-05","0,00");

            dicRegistros.Add("E110-06",  valorTotalCreditos.ToString("0.00"));
            // Simples purchase ICMS is reported on its own in E110-07.
            dicRegistros.Add("E110-07", icmsComprasSimples.ToString("0.00"));

            // Recomputed only after E110-06 and E110-07 are added, so the balance fields below
            // subtract all three credit sources. Moving this line above them would change E110-06.
            valorTotalCreditos = icmsCompras + icmsComprasSimples + icmsNfeDevVendaEntrada;

            dicRegistros.Add("E110-08","0,00");
            dicRegistros.Add("E110-09", "0,00");
            dicRegistros.Add("E110-10", "0,00");
            // E110-11 and E110-13 hold debits minus credits when positive, else "0,00", and
            // E110-14 holds any excess credit, so at most one side is non-zero. With debits of
            // 1000: credits of 300 give 700.00 and 0,00, credits of 1200 give 0,00 and 200.00, and
            // equal amounts give 0,00 on both.
            dicRegistros.Add("E110-11", (valorIcmsApuradoSicontbil - valorTotalCreditos) > 0 ? (valorIcmsApuradoSicontbil - valorTotalCreditos).ToString("0.00") : "0,00");
            dicRegistros.Add("E110-12", "0,00");
            dicRegistros.Add("E110-13", (valorIcmsApuradoSicontbil - valorTotalCreditos) > 0 ? (valorIcmsApuradoSicontbil - valorTotalCreditos).ToString("0.00") : "0,00");
            dicRegistros.Add("E110-14", (valorTotalCreditos > valorIcmsApuradoSicontbil ? (valorTotalCreditos - valorIcmsApuradoSicontbil).ToString("0.00") : "0,00"));
            dicRegistros.Add("E110-15", "0,00");

            // Same amount as E110-13, so the payment record carries the ICMS owed by the
            // assessment.
            dicRegistros.Add("E116-03", (valorIcmsApuradoSicontbil - valorTotalCreditos) > 0 ? (valorIcmsApuradoSicontbil - valorTotalCreditos).ToString("0.00") : "0,00");

            // The due date is the period's final date itself, written as ddMMyyyy.
            dicRegistros.Add("E116-04", dataFinal.ToString("ddMMyyyy"));
            // The reference month is a two-digit month followed by a four-digit year; month 3
            // gives "03" and then the year.
            dicRegistros.Add("E116-10", dataFinal.Month.ToString("00") + dataFinal.Year.ToString("0000"));

            conexao.Dispose();

            return dicRegistros;
        }

        /// <summary>
        /// Returns one record per state that pairs substitution tax on entries with substitution
        /// tax on exits. GerarRegE210 turns each record into one E210 line.
        /// </summary>
        public static List<SpedRegE200eE210> SpedRegE200eE210IcmsSubstTributaria(
            int codigoEmpresa, DateTime dataInicial, DateTime dataFinal)
        {
            var stbSql = new StringBuilder();

            // The entry half sums ValorIcmsSubstTrib of finalized items with CFOP 1403 or 2403,
            // grouped by the state of the counterpart's city and filtered by posting date. The
            // exit half sums finalized items whose CFOP starts with 5 or 6, filtered by issue
            // date. Each half puts 0.00 in the other's column, and the outer grouping merges them
            // so each state appears once with both totals. Only rows with a positive amount count.
            stbSql.Append("Select Tmp.UF, ")
                .Append("SUM(Tmp.ValorSubstTrib)ValorSubstTrib, ")
                .Append("SUM(ValorRetSubstTrib)ValorRetSubstTrib ")
                .Append("From  ")
                .Append("(  ")
                .Append("    Select CI.UF,  ")
                .Append("    Sum(NI.ValorIcmsSubstTrib) ValorSubstTrib, ")
                .Append("    0.00 ValorRetSubstTrib ")
                .Append("    From NFEntradaItens NI  ")
                .Append("    Inner Join NFEntradaCab NC  ")
                .Append("    On NI.CodEmpresa = NC.CodEmpresa  ")
                .Append("    And NI.NumLanc = NC.NumLanc  ")
                .Append("    And NI.NumNF = NC.NumNF  ")
                .Append("    Inner Join Pessoa CF  ")
                .Append("    On NC.CodPessoa = CF.CodPessoa  ")
                .Append("    Inner Join Cidades CI ")
                .Append("    On CF.CodCidade = CI.CodMunicipio ")
                .Append("    Where NC.Status = 'F'  ")
                .Append("    And NC.CodEmpresa = @codigoEmpresa ")
                .Append("    And NI.CFOP IN('1403','2403') ")
                .Append("    And NC.DataLanc Between @dataInicial And @dataFinal ")
                .Append("    And NI.ValorIcmsSubstTrib > 0  ")
                .Append("    Group By CI.UF ")
                .Append("   Union All  ")
                .Append("    Select CI.UF,  ")
                .Append("    0.00 ValorSubstTrib,  ")
                .Append("   Sum(NI.ValorIcmsSubstTrib) ValorRetSubstTrib ")
                .Append("    From NfSaidaItens NI  ")
                .Append("    Inner Join NfSaidaCab NC  ")
                .Append("    On NI.CodEmpresa = NC.CodEmpresa  ")
                .Append("    And NI.NumLanc = NC.NumLanc  ")
                .Append("    And NI.NumNF = NC.NumNF  ")
                .Append("    Inner Join Pessoa CF  ")
                .Append("    On NC.CodPessoa = CF.CodPessoa  ")
                .Append("    Inner Join Cidades CI ")
                .Append("   On CF.CodCidade = CI.CodMunicipio ")
                .Append("    Where NC.Status = 'F' ")
                .Append("    And NC.CodEmpresa = @codigoEmpresa  ")
                .Append("    And Left(NI.CFOP,1) IN(5,6)   ")
                .Append("    And NC.DataEmissao Between @dataInicial And @dataFinal ")
                .Append("    And NI.ValorIcmsSubstTrib > 0  ")
                .Append("    Group By CI.UF   ")
                .Append(")Tmp  ")
                .Append("Group By Tmp.UF ");

            var conexao = DAL.ObjectCommand();

            conexao.CommandText = stbSql.ToString();
            conexao.Parameters.Add(DAL.ObjectParameter("@codigoEmpresa", codigoEmpresa));
            conexao.Parameters.Add(DAL.ObjectParameter("@dataInicial", dataInicial));
            // BETWEEN includes both the initial and the final bound.
            conexao.Parameters.Add(DAL.ObjectParameter("@dataFinal", dataFinal));

            var listaRegistros = new List<SpedRegE200eE210>();

            using (var reader = DAL.GetDataReader(conexao))
            {
                while (reader.Read())
                {
                    // Column positions follow the outer SELECT order: state, entry total, exit
                    // total. An empty period returns an empty list.
                    listaRegistros.Add(new SpedRegE200eE210
                    {
                        UF = reader.GetString(0),
                        ValorSubstTrib = reader.GetDecimal(1),
                        ValorRetSubstTrib = reader.GetDecimal(2),
                    });
                }
            }

            conexao.Dispose();

            return listaRegistros;
        }

        /// <summary>
        /// Keys are captions rather than field codes. The two blank-looking separator keys differ
        /// in length because Dictionary.Add throws on a duplicate key.
        /// </summary>
        public static Dictionary<string,string> SpedRegResumoApuracaoIcms(int codEmpresa, DateTime dataInicial, DateTime dataFinal,TipoTributacaoEmpresa tipoTributacaoEmpresa)
        {
            var conexao = DAL.ObjectCommand();
            Dictionary<string, string> dicRegistros = new Dictionary<string, string>();

            decimal icmsCompras = 0;
            decimal icmsNfeDevCompraSaida = 0;
            decimal icmsNfeDevVendaEntrada = 0;
            decimal icmsDevVendas = 0;
            decimal valorTotalDebitos = 0;
            decimal valorTotalCreditos = 0;

            var listaNfsCons2116 = new List<Cat52RegE15>();
                listaNfsCons2116 = BlocoCDadosBd.SpedRegC490(codEmpresa, dataInicial, dataFinal);

            // The C490 ICMS total is the starting figure for the sum listed as total debit.
            valorTotalDebitos = listaNfsCons2116.Sum(l =>l.ValorIcms);

            List<NFBaseItens> listaCompraResuItens = BlocoCDadosBd.SpedRegC190NFEntradaCompraResumoItens(codEmpresa, dataInicial, dataFinal,tipoTributacaoEmpresa);

            icmsCompras = (decimal)listaCompraResuItens.Where(l => l.TipoNF == 1 ).Sum(l => l.ValorIcms);

            // TipoNF 1 purchase ICMS is added to the C490 total, and this sum is what the "Total
            // Débito)" entry shows.
            valorTotalCreditos = valorTotalDebitos + icmsCompras;

            // The chained assignment overwrites icmsCompras with the TipoNF 0 sum. From here on,
            // "Valor Crédito(Compras)" shows that sum, while valorTotalCreditos still holds the
            // TipoNF 1 sum added above.
            icmsNfeDevVendaEntrada = icmsCompras = (decimal)listaCompraResuItens.Where(l => l.TipoNF == 0).Sum(l => l.ValorIcms);

            var valorTotalDebitosIcms = icmsNfeDevVendaEntrada + icmsDevVendas;

            dicRegistros.Add("Valor Débito(Vendas)", valorTotalDebitos.ToString("0.00"));
            dicRegistros.Add("Valor Débito(Dev Compras)", icmsNfeDevCompraSaida.ToString("0.00"));
            dicRegistros.Add("Total Débito)", valorTotalCreditos.ToString("0.00"));
            dicRegistros.Add(" ", " ");
            dicRegistros.Add("Valor Crédito(Compras)", icmsCompras.ToString("0.00"));
            dicRegistros.Add("Valor Crédito(Dev Vendas)", icmsDevVendas.ToString("0.00"));
            dicRegistros.Add("Total Crédito", (icmsNfeDevVendaEntrada + icmsDevVendas).ToString("0.00"));
            dicRegistros.Add("  ", "  ");
            // The payable amount is valorTotalCreditos minus valorTotalDebitosIcms. For example,
            // C490 400, TipoNF 1 purchases 100 and TipoNF 0 purchases 150 give 500 - 150 = 350.00.
            // A negative result is written with its minus sign.
            dicRegistros.Add("Valor á Pagar Icms", (valorTotalCreditos - valorTotalDebitosIcms).ToString("0.00"));

            conexao.Dispose();

            return dicRegistros;
        }
    }
}
