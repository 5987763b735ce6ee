/*
 * Queries the database for the data behind the SPED Fiscal C-block registers: headers, items and
 * per-CFOP/CST summaries of entry notes, outgoing NF-e and NFC-e, plus ECF reductions, coupons and
 * coupon items. Each list method builds a SQL string, binds the company code and an inclusive date
 * range through DAL, reads rows by column ordinal into the note or Cat52 model objects and returns
 * a new list. ValidarTotaisVendaBruta instead loads two tables and returns the first coupon group
 * whose daily total disagrees with its reduction Z. The static flags _zeraBaseSt and _trocarCst
 * are shared by all callers and change what the entry-note methods return, so they must be set
 * before those calls. The coupon queries drop serials starting with 'NFCE', and most ECF queries
 * drop serials whose first seven characters equal the company code padded right with zeros.
 */
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Cat52;
using EvveTia.Classes.Config;
using EvveTia.Classes.Notas;
using EvveTia.Classes.SpedContrib.Blocos;
using DalviZa.Util;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;

namespace EvveTia.Classes.SpedFiscal.Blocos
{
    /// <summary>
    /// Holds no instance state; every method is static, opens its own command and returns freshly
    /// built objects, so the only state shared between calls is the public static flags below.
    /// </summary>
    public class BlocoCDadosBd
    {
        /// <summary>
        /// When true, SpedRegC100NFEntradaCompraCab reports zero ICMS base, ICMS value, ST base, ST
        /// value and IPI on every entry header, whatever the database holds; no other method here
        /// reads it.
        /// </summary>
        public static bool _zeraBaseSt = false;
        /// <summary>
        /// When true, SpedRegC170NFEntradaCompraItens and SpedRegC190NFEntradaCompraResumoItens
        /// rewrite CST, CFOP and tax amounts of entry items after reading them, and the C190 entry
        /// method also merges groups that end up with the same key; when false both return the
        /// query rows untouched.
        /// </summary>
        public static bool _trocarCst = false;
        public static bool _LayAntigo = false;



        /// <summary>
        /// Returns one header per finalized entry note of the company whose launch date falls in
        /// the range, joined to Pessoa for the CNPJ/CPF. The length of ChaveNFE decides the model:
        /// 44 characters gives model "55" with the series cut from the key, any other length gives
        /// model "01", an empty key and the stored SerieNF. Every header gets IndicadorEmitenteNF
        /// "1", TipoOperacao "0" and TipoNF 0.
        /// </summary>
        public static List<NFBaseCab> SpedRegC100NFEntradaCompraCab(int codEmpresa, DateTime dataInicial, DateTime dataFinal, TipoTributacaoEmpresa tipoTributacaoEmpresa)
        {
            var Sql = new System.Text.StringBuilder();
            Sql.Append("Select  ");
            Sql.Append("NC.NumLanc, ");
            Sql.Append("NC.CodPessoa, ");
            Sql.Append("NC.ChaveNFE, ");
            Sql.Append("NC.NumNF,  ");
            Sql.Append("NC.SerieNF, ");
            Sql.Append("NC.DataEmissao, ");
            Sql.Append("NC.DataLanc,");
            Sql.Append("NC.ValorProd, ");
            Sql.Append("NC.TotalNF,  ");
            // For a company not under the Normal regime the ICMS base and value are replaced by
            // literal zeros rather than dropped, so they keep ordinals 9 and 10; the reader below
            // takes every column by position and would read shifted columns otherwise.
            Sql.Append(tipoTributacaoEmpresa == TipoTributacaoEmpresa.Normal ? "NC.ValorBCIcms, " : "0.00 ValorBCIcms, ");
            Sql.Append(tipoTributacaoEmpresa == TipoTributacaoEmpresa.Normal ? "NC.ValorIcms, " : "0.00 ValorIcms, ");
            Sql.Append("NC.ValorBCSubstTrib,  ");
            Sql.Append("NC.ValorIcmsSubstTrib, ");
            Sql.Append("NC.ValorIpi,  ");
            Sql.Append("CF.Cpf CNPJCPF, ");
            Sql.Append("NC.CodSituacaoNF, ");
            Sql.Append("NC.RegimeTrib, ");
            Sql.Append("NC.InfAdicionais ");
            // Inner join: an entry note whose CodPessoa has no Pessoa row is not returned.
            Sql.Append("From NFEntradaCab NC  ");
            Sql.Append("Inner Join Pessoa CF  ");
            Sql.Append("On NC.CodPessoa = CF.CodPessoa  ");
            Sql.Append("Where NC.CodEmpresa = @codEmpresa  ");
            Sql.Append("And NC.DataLanc between @dataInicial And @dataFinal ");
            // Only notes with status 'F' are read; notes in any other status are left out of the
            // register.
            Sql.Append("And NC.Status = 'F'  ");

            // The dates are bound as parameters and compared with BETWEEN, so both ends are
            // inclusive; when dataFinal is a midnight value and DataLanc carries a time, launches
            // later that day fall outside the range.
            var dbCommand = DAL.ObjectCommand();
            dbCommand.CommandText = Sql.ToString();
            dbCommand.Parameters.Add(DAL.ObjectParameter("@codEmpresa", codEmpresa));
            dbCommand.Parameters.Add(DAL.ObjectParameter("@dataInicial", dataInicial));
            dbCommand.Parameters.Add(DAL.ObjectParameter("@dataFinal", dataFinal));

            var nfBaseCabs = new List<NFBaseCab>();
            using (var dr = DAL.GetDataReader(dbCommand))
            {
                while (dr.Read())
                {
                    // A 44-character ChaveNFE is taken as an electronic key and the three
                    // characters at offset 22 become the series, so a key with "001" at positions
                    // 23 to 25 yields SerieNF "001"; any other length uses the stored SerieNF
                    // column.
                    var serieNf = (dr.GetString(2).Length == 44) ? dr.GetString(2).Substring(22, 3) : dr.GetString(4);
                    // GetString here and in the other ordinal reads requires a non-NULL column; an
                    // empty CodSituacaoNF is reported as "00" in the initializer below.
                    var situacaoNf = dr.GetString(15);
                    // _zeraBaseSt zeroes the five tax amounts while the product and note totals
                    // are kept as read. Decimal columns are cast to float to fit the model's
                    // properties.
                    var nf = new NfEntradaCab
                    {
                        NumLanc = dr.GetInt64 (0),
                        CodPessoa = dr.GetInt32(1),
                        ChaveNFE = (dr.GetString(2).Length == 44) ? dr.GetString(2) : "",
                        NumNF = dr.GetString(3),
                        SerieNF = serieNf,
                        DataEmissao = dr.GetDateTime(5),
                        DataLanc = dr.GetDateTime(6),
                        ValorProd = (float)dr.GetDecimal(7),
                        TotalNF = (float)dr.GetDecimal(8),
                        ValorBCIcms = _zeraBaseSt ? 0 : (float)dr.GetDecimal(9),
                        ValorIcms = _zeraBaseSt ? 0 : (float)dr.GetDecimal(10),
                        ValorBCSubstTrib = _zeraBaseSt ? 0 : (float)dr.GetDecimal(11),
                        ValorIcmsSubstTrib = _zeraBaseSt ? 0 : (float)dr.GetDecimal(12),
                        ValorIpi = _zeraBaseSt ? 0 : (float)dr.GetDecimal(13),
                        CNPJCPF = dr.GetString(14),
                        CodSituacaoNF = situacaoNf.Length == 0 ? "00" : situacaoNf,
                        RegimeTrib = dr.GetInt32(16),
                        InfAdicionais = dr.GetString(17),
                        ModeloNF = (dr.GetString(2).Length == 44) ? "55" : "01",
                        IndicadorEmitenteNF = "1",
                        TipoOperacao = "0",
                        TipoNF = 0,
                    };
                    nfBaseCabs.Add(nf);
                }
            }
            // The command is disposed only after the using block has closed the reader built on
            // it.
            dbCommand.Dispose();
            return nfBaseCabs;
        }

        /// <summary>
        /// Returns one header per outgoing NF-e of the company with launch date in the range and
        /// status F, C or D, ordered by NumLanc. The header is joined to its items by ChaveNFE only
        /// to total the items' ValorFCP, so the query groups by every other selected header column
        /// to keep one row per note; a note with no item sharing its key is not returned.
        /// </summary>
        public static List<NFBaseCab> SpedRegC100NFe(int codEmpresa, DateTime dataInicial, DateTime dataFinal, TipoTributacaoEmpresa tipoTributacaoEmpresa)
        {
            var Sql = new System.Text.StringBuilder();
            var filtro = new System.Text.StringBuilder();

            Sql.Append("Select  ");
            Sql.Append("NC.NumLanc, ");
            Sql.Append("NC.CodPessoa, ");
            Sql.Append("NC.ChaveNFE, ");
            Sql.Append("NC.NumNF,  ");
            Sql.Append("NC.SerieNF,");
            Sql.Append("NC.DataEmissao, ");
            Sql.Append("NC.DataLanc,");
            Sql.Append("NC.ValorProd, ");
            Sql.Append("NC.TotalNF,  ");
            Sql.Append(tipoTributacaoEmpresa == TipoTributacaoEmpresa.Normal ? "NC.ValorBCIcms, " : "0.00 ValorBCIcms, ");
            Sql.Append(tipoTributacaoEmpresa == TipoTributacaoEmpresa.Normal ? "NC.ValorIcms, " : "0.00 ValorIcms, ");
            Sql.Append("NC.ValorBCSubstTrib,  ");
            Sql.Append("NC.ValorIcmsSubstTrib, ");
            Sql.Append("NC.ValorIpi,  ");
            // IndicadorEmitenteNF is the literal '0' and TipoOperacao is TipoNF cast to text, so
            // the reader can take both with GetString.
            Sql.Append("NC.TipoNF,'0' IndicadorEmitenteNF, ");
            Sql.Append("NC.CodSituacaoNF,  ");
            // SUM over the joined item rows yields the note's total FCP; this aggregate is why the
            // GROUP BY below lists every plain header column.
            Sql.Append("CF.Cpf CNPJCPF,cast(NC.TipoNF as varchar(5))TipoOperacao, (SUM(NI.ValorFCP)) as ValorFCP ");
            Sql.Append("From NFSaidaCab NC  ");
            // Pessoa and NfSaidaItens are read from other databases through database-qualified
            // names, while NFSaidaCab comes from the connection's current database.
            Sql.Append("Inner Join SoldarenNew..Pessoa CF  ");
            Sql.Append("On NC.CodPessoa = CF.CodPessoa  Inner join DETNEW..NfSaidaItens NI on Nc.ChaveNFE = Ni.ChaveNFE ");
            Sql.Append("Where NC.CodEmpresa = @codEmpresa ");
            Sql.Append("And NC.DataLanc between @dataInicial And @dataFinal ");
            // Statuses F, C and D are all reported here, whereas the entry-note query takes only
            // F; CodSituacaoNF is passed on as stored.
            Sql.Append("And NC.Status in('F','C','D') group by NC.NumLanc, NC.CodPessoa, NC.ChaveNFE, NC.NumNF,  NC.SerieNF,NC.DataEmissao, NC.DataLanc,NC.ValorProd, NC.TotalNF,  NC.ValorBCIcms, NC.ValorIcms, NC.ValorBCSubstTrib,  NC.ValorIcmsSubstTrib, NC.ValorIpi,  NC.TipoNF, NC.CodSituacaoNF,CF.Cpf ");
            Sql.Append("Order by NC.NumLanc  ");

            var dbCommand = DAL.ObjectCommand();
            dbCommand.CommandText = Sql.ToString();
            dbCommand.Parameters.Add(DAL.ObjectParameter("@codEmpresa", codEmpresa));
            dbCommand.Parameters.Add(DAL.ObjectParameter("@dataInicial", dataInicial));
            dbCommand.Parameters.Add(DAL.ObjectParameter("@dataFinal", dataFinal));

            var nfBaseCabs = new List<NFBaseCab>();
            using (var dr = DAL.GetDataReader(dbCommand))
            {
                while (dr.Read())
                {
                    // The ST base, ST value and IPI selected at ordinals 11 to 13 are not used:
                    // the header reports them as zero. ModeloNF is fixed at "55" and ValorFCP is
                    // converted with the ToFloat extension.
                    var nf = new NFSaidaCab
                    {
                        NumLanc = dr.GetInt64 (0),
                        CodPessoa = dr.GetInt32(1),
                        ChaveNFE = dr.GetString(2),
                        NumNF = dr.GetString(3),
                        SerieNF = dr.GetString(4),
                        DataEmissao = dr.GetDateTime(5),
                        DataLanc = dr.GetDateTime(6),
                        ValorProd = (float)dr.GetDecimal(7),
                        TotalNF = (float)dr.GetDecimal(8),
                        ValorBCIcms = (float)dr.GetDecimal(9),
                        ValorIcms = (float)dr.GetDecimal(10),
                        ValorBCSubstTrib = 0,
                        ValorIcmsSubstTrib = 0,
                        ValorIpi = 0,  
                        TipoNF = dr.GetInt32(14),
                        IndicadorEmitenteNF = dr.GetString(15),
                        ModeloNF = "55",
                        CodSituacaoNF = dr.GetString(16),
                        CNPJCPF = dr.GetString(17),
                        TipoOperacao = dr.GetString(18),
                        ValorFCP = dr.GetDecimal(19).ToFloat(),
                    };
                    nfBaseCabs.Add(nf);
                }
            }
            dbCommand.Dispose();
            return nfBaseCabs;
        }

        /// <summary>
        /// Returns the NFC-e headers of the company from the Caixa database for the emission range,
        /// ordered by NumLanc, with ModeloNF "65". The column layout matches SpedRegC100NFe up to
        /// ordinal 18; ordinal 19 here is Status instead of FCP, and the result uses the same
        /// NFSaidaCab type.
        /// </summary>
        public static List<NFBaseCab> SpedRegC100NFCe(int codEmpresa, DateTime dataInicial, DateTime dataFinal, TipoTributacaoEmpresa tipoTributacaoEmpresa)

        {
            var Sql = new System.Text.StringBuilder();
            Sql.Append("Select  ");
            Sql.Append("NC.NumLanc, ");
            Sql.Append("NC.CodPessoa, ");
            Sql.Append("NC.ChaveNFE, ");
            Sql.Append("NC.NumNF, ");
            Sql.Append("NC.SerieNF, ");
            Sql.Append("NC.DataEmissao, ");
            // DataEmissao is selected a second time under the alias DataLanc, so both properties
            // get the emission date.
            Sql.Append("NC.DataEmissao DataLanc, ");
            Sql.Append("NC.ValorProd, ");
            Sql.Append("NC.TotalNF, ");
            Sql.Append(tipoTributacaoEmpresa == TipoTributacaoEmpresa.Normal ? "NC.ValorBCIcms, " : "0.00 ValorBCIcms, ");
            Sql.Append(tipoTributacaoEmpresa == TipoTributacaoEmpresa.Normal ? "NC.ValorIcms, " : "0.00 ValorIcms, ");
            Sql.Append("NC.ValorBCSubstTrib, ");
            Sql.Append("NC.ValorIcmsSubstTrib, ");
            Sql.Append("NC.ValorIpi, ");
            Sql.Append("NC.TipoNF, ");
            Sql.Append("'0' IndicadorEmitenteNF, ");
            Sql.Append("NC.CodSituacaoNF, ");
            // No person is joined; every NFC-e header gets an empty CNPJCPF.
            Sql.Append("'' CNPJCPF, ");
            Sql.Append("cast(NC.TipoNF as varchar(5))TipoOperacao,NC.Status ");
            Sql.Append("From Caixa..NFCeCab NC ");
            Sql.Append("Where NC.CodEmpresa = @codEmpresa ");
            // The range is applied to DataEmissao, not DataLanc as in the NF-e header query.
            Sql.Append("And NC.DataEmissao between @dataInicial And @dataFinal ");
            // Status 'I' is accepted here in addition to F, C and D.
            Sql.Append("And NC.Status in('F','C','D','I')  " );
            // Rows with StatusNFCe 'A' or with ChaveNFE equal to '0' are left out.
            Sql.Append("And StatusNFCe <> 'A' AND NC.CHAVENFE <> '0' " );
            Sql.Append("Order by NC.NumLanc  ");

            var dbCommand = DAL.ObjectCommand();
            dbCommand.CommandText = Sql.ToString();
            dbCommand.Parameters.Add(DAL.ObjectParameter("@codEmpresa", codEmpresa));
            dbCommand.Parameters.Add(DAL.ObjectParameter("@dataInicial", dataInicial));
            dbCommand.Parameters.Add(DAL.ObjectParameter("@dataFinal", dataFinal));

            var nfBaseCabs = new List<NFBaseCab>();
            using (var dr = DAL.GetDataReader(dbCommand))
            {
                while (dr.Read())
                {
                    // Status keeps the header status, which the filter limits to F, C, D or I; ST
                    // and IPI are zero as in the NF-e header.
                    var nf = new NFSaidaCab
                    {
                        NumLanc = dr.GetInt64 (0),
                        CodPessoa = dr.GetInt32(1),
                        ChaveNFE = dr.GetString(2),
                        NumNF = dr.GetString(3),
                        SerieNF = dr.GetString(4),
                        DataEmissao = dr.GetDateTime(5),
                        DataLanc = dr.GetDateTime(6),
                        ValorProd = (float)dr.GetDecimal(7),
                        TotalNF = (float)dr.GetDecimal(8),
                        ValorBCIcms = (float)dr.GetDecimal(9),
                        ValorIcms = (float)dr.GetDecimal(10),
                        ValorBCSubstTrib = 0,
                        ValorIcmsSubstTrib = 0,
                        ValorIpi = 0,
                        TipoNF = dr.GetInt32(14),
                        IndicadorEmitenteNF = dr.GetString(15),
                        ModeloNF = "65",
                        CodSituacaoNF = dr.GetString(16),
                        CNPJCPF = dr.GetString(17),
                        TipoOperacao = dr.GetString(18),
                        Status =dr.GetString(19)
                    };
                    nfBaseCabs.Add(nf);
                }
            }
            dbCommand.Dispose();
            return nfBaseCabs;
        }

        /// <summary>
        /// Returns one row per item of finalized entry notes in the range, ordered by NumLanc, with
        /// PIS/COFINS data derived in SQL and, when _trocarCst is set, ICMS and PIS/COFINS values
        /// rewritten in C#. lucroReal is read only by that rewrite, to choose the PIS and COFINS
        /// rates.
        /// </summary>
        public static List<NFBaseItens> SpedRegC170NFEntradaCompraItens(int codEmpresa, DateTime dataInicial, DateTime dataFinal, TipoTributacaoEmpresa tipoTributacaoEmpresa, bool lucroReal = false)
        {
            var Sql = new System.Text.StringBuilder();
            // Rates come from BlocoParametrizacao as percentages; they are read once per call and
            // used both as SQL parameters divided by 100 and as the PisAliquota and CofinsAliquota
            // of the returned items.
            decimal aliquotaPis = BlocoParametrizacao.AliquotaPis;
            decimal aliquotaCofins = BlocoParametrizacao.AliquotaCofins;
            Sql.Append("Select NI.NumLanc, ");
            Sql.Append("NC.NumNF,NI.SeqItem, ");
            Sql.Append("NI.CodProduto, ");
            Sql.Append("NI.CFOP,NI.Quantidade,");
            Sql.Append("CP.EmbVendaTipo UnidadeVenda, ");
            Sql.Append("NI.TotalItem,  ");
            // As in the header query, a literal 0.00 replaces the ICMS base and value for
            // companies not under the Normal regime so that ordinals 8 and 10 keep their places.
            Sql.Append(tipoTributacaoEmpresa == TipoTributacaoEmpresa.Normal ? " NI.ValorBCIcms " : "0.00 ");
            Sql.Append(",NI.AliquotaIcms, ");
            Sql.Append(tipoTributacaoEmpresa == TipoTributacaoEmpresa.Normal ? "NI.ValorIcms " : "0.00 ");
            Sql.Append(",NI.ValorBCSubstTrib, ");
            Sql.Append("NI.AliquotaIcmsSubstTrib, ");
            Sql.Append("NI.ValorIcmsSubstTrib,NI.IpiBaseCalculo, ");
            Sql.Append("NI.IPIAliquota,NI.IpiValor, ");
            Sql.Append("NI.CST, ");
            Sql.Append("0 TipoNF, ");
            // An item counts as PIS/COFINS-taxed when its product has PisCofins 'S' and the
            // company's ProdTributacao row has CstPis '01'; it then gets CST '50' and the item
            // total as base, otherwise CST '70' with zero base and value. The same test is
            // repeated in every derived column.
            Sql.Append("Case When CP.PisCofins = 'S' And PT.CstPis = '01' Then '50' Else '70' End PisCST,");
            Sql.Append("Case When CP.PisCofins = 'S' And PT.CstPis = '01' Then NI.TotalItem Else 0 End PisBaseCalculo,");
            // Example: @aliquotaPis 0.0165 (a configured 1.65) and TotalItem 200.00 give 3.30
            // after the cast to Numeric(18,2).
            Sql.Append("Case When CP.PisCofins = 'S' And PT.CstPis = '01' Then Cast((@aliquotaPis * NI.TotalItem)as Numeric(18,2)) Else 0 End PisValor, ");
            Sql.Append("Case When CP.PisCofins = 'S' And PT.CstPis = '01' Then '50' Else '70' End CofinsCST,");
            Sql.Append("Case When CP.PisCofins = 'S' And PT.CstPis = '01' Then NI.TotalItem Else 0 End CofinsBaseCalculo, ");
            Sql.Append("Case When CP.PisCofins = 'S' And PT.CstPis = '01' Then Cast((@aliquotaCofins * NI.TotalItem)as Numeric(18,2)) Else 0 End CofinsValor, ");
            Sql.Append("NC.ChaveNFe, ");
            Sql.Append("NC.CodSituacaoNF, ");
            Sql.Append("NC.RegimeTrib, ");
            // CstIPI, CstPis and PisCofins are also selected as raw columns so the C# rewrite can
            // test them; NULLs get defaults in the initializer.
            Sql.Append("NI.ValorProd, PT.CstIPI,pt.CstPis,CP.PisCofins ");
            Sql.Append("From NFEntradaItens NI  ");
            Sql.Append("Inner Join NFEntradaCab NC  ");
            Sql.Append("On NI.NumLanc = NC.NumLanc ");
            Sql.Append("And NI.NumNF = NC.NumNF ");
            Sql.Append("And NI.CodEmpresa = NC.CodEmpresa ");
            Sql.Append("Inner Join Produto CP  ");
            Sql.Append("ON NI.CodProduto = CP.CodProduto ");
            // CfopCad is only joined, never selected: an item whose CFOP has no CfopCad row is
            // dropped, as is one whose product has no ProdTributacao row for the company.
            Sql.Append("Inner Join CfopCad CC ");
            Sql.Append("On CC.Cfop = NI.Cfop ");
            Sql.Append("Inner join ProdTributacao PT ");
            Sql.Append("On PT.CodEmpresa = nc.CodEmpresa ");
            Sql.Append("and PT.CodProduto = cp.CodProduto ");
            Sql.Append("Where NC.CodEmpresa = @codEmpresa ");
            Sql.Append("And NC.DataLanc between @dataInicial And @dataFinal ");
            Sql.Append("And NC.Status = 'F'  ");
            Sql.Append("Order By NI.NumLanc  ");

            var dbCommand = DAL.ObjectCommand();
            dbCommand.CommandText = Sql.ToString();
            dbCommand.Parameters.Add(DAL.ObjectParameter("@codEmpresa", codEmpresa));
            dbCommand.Parameters.Add(DAL.ObjectParameter("@dataInicial", dataInicial));
            dbCommand.Parameters.Add(DAL.ObjectParameter("@dataFinal", dataFinal));
            // The parameters are fractions, so a 7.6 COFINS rate becomes 0.076.
            dbCommand.Parameters.Add(DAL.ObjectParameter("@aliquotaPis", aliquotaPis / 100));
            dbCommand.Parameters.Add(DAL.ObjectParameter("@aliquotaCofins", aliquotaCofins / 100));

            var nfBaseItens = new List<NFBaseItens>();
            using (var dr = DAL.GetDataReader(dbCommand))
            {
                while (dr.Read())
                {
                    // PisAliquota and CofinsAliquota take the configured rate only when the SQL
                    // chose CST "50", otherwise 0. NULL CstIPI, CstPis and PisCofins fall back to
                    // "52", "04" and "N"; with CstPis "04" the rewrite below ends in CST "70".
                    var nfItem = new NfEntradaItens
                    {
                        NumLanc = dr.GetInt64(0),
                        NumNF = dr.GetString(1),
                        SeqItem = dr.GetInt32(2),
                        CodProduto = dr.GetInt32(3),
                        CFOP = dr.GetString(4),
                        Quantidade = (float)dr.GetDecimal(5),
                        UniComer = dr.GetString(6),
                        TotalItem = (float)dr.GetDecimal(7),
                        ValorBCIcms = (float)dr.GetDecimal(8),
                        AliquotaIcms = (float)dr.GetDecimal(9),
                        ValorIcms = (float)dr.GetDecimal(10),
                        ValorBCSubstTrib = (float)dr.GetDecimal(11),
                        AliquotaIcmsSubstTrib = (float)dr.GetDecimal(12),
                        ValorIcmsSubstTrib = (float)dr.GetDecimal(13),
                        IpiBaseCalculo = (float)dr.GetDecimal(14),
                        IpiAliquota = (float)dr.GetDecimal(15),
                        IpiValor = (float)dr.GetDecimal(16),
                        CST = dr.GetString(17),
                        TipoNF = dr.GetInt32(18),
                        PisCST = dr.GetString(19),
                        PisBaseCalculo = (float)dr.GetDecimal(20),
                        PisValor = (float)dr.GetDecimal(21),
                        CofinsCST = dr.GetString(22),
                        CofinsBaseCalculo = (float)dr.GetDecimal(23),
                        CofinsValor = (float)dr.GetDecimal(24),
                        ChaveNFE = dr.GetString(25),
                        PisAliquota = dr.GetString(19) == "50" ? (float)aliquotaPis : 0,
                        CofinsAliquota = dr.GetString(22) == "50" ? (float)aliquotaCofins : 0,
                        CodSituacaoNF = dr.GetString(26),
                        RegimeTrib = dr.GetInt32(27),
                        ValorProd = (float)dr.GetDecimal(28),
                        CstIPI = (!dr.IsDBNull(29)) ? dr.GetString(29) : "52",
                        CstPis = (!dr.IsDBNull(30)) ? dr.GetString(30) : "04",
                        PisCofins = (!dr.IsDBNull(31)) ? dr.GetString(31) : "N"
                    };
                    nfBaseItens.Add(nfItem);
                }
            }

            // Filled only in the _trocarCst branch, with the same objects as nfBaseItens after
            // they have been changed in place.
            var lstNfEntradaItem = new List<NFBaseItens>();

            // The rules run in order on each item and each sees the changes made by the ones
            // before it, so reordering them changes the result; an item moved to CST "90" by an
            // earlier rule no longer matches the CST lists of the later ICMS rules.
            if (_trocarCst)
            {

                foreach (var nfEntradaItem in nfBaseItens)
                {
                    // Every item loses its ST rate, ST base, ST value and IPI value before any
                    // rule is tested, whatever its CST.
                    nfEntradaItem.AliquotaIcmsSubstTrib = 0;
                    nfEntradaItem.IpiValor = 0;
                    nfEntradaItem.ValorIcmsSubstTrib = 0;
                    nfEntradaItem.ValorBCSubstTrib = 0;

                    // CST "00" on CFOP 1910 or 2910 becomes CST "90" with ICMS rate, base and
                    // value zeroed.
                    if (nfEntradaItem.CST.IN("00") && nfEntradaItem.CFOP.IN("1910", "2910"))
                    {
                        nfEntradaItem.CST = "90";
                        nfEntradaItem.AliquotaIcms = 0;
                        nfEntradaItem.AliquotaIcmsSubstTrib = 0;
                        nfEntradaItem.ValorIcms = 0;
                        nfEntradaItem.IpiValor = 0;
                        nfEntradaItem.ValorIcmsSubstTrib = 0;
                        nfEntradaItem.ValorBCSubstTrib = 0;
                        nfEntradaItem.ValorBCIcms = 0;
                    }

                    // An item with zero or negative ICMS rate on CFOP 1102 or 2102 becomes CST
                    // "90" unless its CST is "40"; the summary method applies the same rule but
                    // also requires ValorIcms <= 0.
                    if (nfEntradaItem.AliquotaIcms <= 0 && nfEntradaItem.CFOP.IN("1102", "2102") && !nfEntradaItem.CST.IN("40"))
                    {
                        nfEntradaItem.CST = "90";
                        nfEntradaItem.AliquotaIcms = 0;
                        nfEntradaItem.AliquotaIcmsSubstTrib = 0;
                        nfEntradaItem.ValorIcms = 0;
                        nfEntradaItem.IpiValor = 0;
                        nfEntradaItem.ValorIcmsSubstTrib = 0;
                        nfEntradaItem.ValorBCSubstTrib = 0;
                        nfEntradaItem.ValorBCIcms = 0;
                    }

                    // CST "101" or "102" becomes "90" with ICMS zeroed, whatever the CFOP.
                    if (nfEntradaItem.CST.IN("101", "102"))
                    {
                        nfEntradaItem.CST = "90";
                        nfEntradaItem.AliquotaIcms = 0;
                        nfEntradaItem.AliquotaIcmsSubstTrib = 0;
                        nfEntradaItem.ValorIcms = 0;
                        nfEntradaItem.IpiValor = 0;
                        nfEntradaItem.ValorIcmsSubstTrib = 0;
                        nfEntradaItem.ValorBCSubstTrib = 0;
                        nfEntradaItem.ValorBCIcms = 0;
                    }

                    // CST "00", "10", "60", "70" or "510" on CFOP 1403, 2403, 5403 or 6403 becomes
                    // CST "60" and the CFOP is folded by its first digit: 1 or 5 gives "1403", 2
                    // or 6 gives "2403". Example: CST "10" on "6403" ends as CST "60" on "2403"
                    // with every ICMS amount zero.
                    if (nfEntradaItem.CST.IN("00", "10", "60", "70", "510") && nfEntradaItem.CFOP.IN("1403", "2403", "5403", "6403"))
                    {
                        nfEntradaItem.CST = "60";
                        // Substring(0, 1) needs a non-empty CFOP; the two tests cannot both match,
                        // because "1403" starts with 1.
                        if (nfEntradaItem.CFOP.Substring(0, 1).IN("1", "5")) nfEntradaItem.CFOP = "1403";
                        if (nfEntradaItem.CFOP.Substring(0, 1).IN("2", "6")) nfEntradaItem.CFOP = "2403";
                        nfEntradaItem.AliquotaIcms = 0;
                        nfEntradaItem.AliquotaIcmsSubstTrib = 0;
                        nfEntradaItem.ValorIcms = 0;
                        nfEntradaItem.IpiValor = 0;
                        nfEntradaItem.ValorIcmsSubstTrib = 0;
                        nfEntradaItem.ValorBCSubstTrib = 0;
                        nfEntradaItem.ValorBCIcms = 0;
                    }

                    // CST "10", "70" or "510" on CFOP 1102, 2102, 5102 or 6102 gets the same
                    // treatment: CST "60" and CFOP "1403" or "2403" by first digit. An item
                    // already set to "60" by the previous rule is not in this CST list, so it is
                    // not processed twice.
                    if (nfEntradaItem.CST.IN("10", "70", "510") && nfEntradaItem.CFOP.IN("1102", "2102", "5102", "6102"))
                    {
                        nfEntradaItem.CST = "60";
                        if (nfEntradaItem.CFOP.Substring(0, 1).IN("1", "5")) nfEntradaItem.CFOP = "1403";
                        if (nfEntradaItem.CFOP.Substring(0, 1).IN("2", "6")) nfEntradaItem.CFOP = "2403";
                        nfEntradaItem.AliquotaIcms = 0;
                        nfEntradaItem.AliquotaIcmsSubstTrib = 0;
                        nfEntradaItem.ValorIcms = 0;
                        nfEntradaItem.IpiValor = 0;
                        nfEntradaItem.ValorIcmsSubstTrib = 0;
                        nfEntradaItem.ValorBCSubstTrib = 0;
                        nfEntradaItem.ValorBCIcms = 0;
                    }

                    // PIS/COFINS 
                    if (nfEntradaItem.PisCofins == "S" && nfEntradaItem.CstPis == "01")
                    {
                        // Taxed PIS/COFINS items (product flag 'S' and CstPis "01") get CST "50",
                        // the item total as base and fixed rates that depend on lucroReal instead
                        // of BlocoParametrizacao.
                        nfEntradaItem.PisCST = "50";
                        nfEntradaItem.CofinsCST = "50";
                        // lucroReal true gives 1.65 and 7.6, false gives 0.65 and 3, all
                        // percentages.
                        nfEntradaItem.PisAliquota = lucroReal ? 1.65f : 0.65f;
                        nfEntradaItem.CofinsAliquota = lucroReal ? 7.6f : 3f;

                        nfEntradaItem.CofinsBaseCalculo = nfEntradaItem.TotalItem;
                        nfEntradaItem.PisBaseCalculo = nfEntradaItem.TotalItem;

                        // Values are rate times total over 100 in float, without the Numeric(18,2)
                        // rounding the SQL applied: TotalItem 100 with lucroReal false gives
                        // PisValor 0.65 and CofinsValor 3.
                        nfEntradaItem.CofinsValor = (nfEntradaItem.CofinsAliquota * nfEntradaItem.TotalItem) / 100;
                        nfEntradaItem.PisValor = (nfEntradaItem.PisAliquota * nfEntradaItem.TotalItem) / 100;
                    }

                    // Any CstPis other than "01" forces CST "70" with zero rates and values,
                    // leaving the bases as read. An item with CstPis "01" but PisCofins other than
                    // "S" matches neither block and keeps the SQL values, which already hold CST
                    // "70" and zeros.
                    if (nfEntradaItem.CstPis != "01")
                    {
                        nfEntradaItem.PisCST = "70";
                        nfEntradaItem.CofinsCST = "70";
                        nfEntradaItem.PisAliquota = 0;
                        nfEntradaItem.CofinsAliquota = 0;
                        nfEntradaItem.CofinsValor = 0;
                        nfEntradaItem.PisValor = 0;
                    }

                    // Every item is added, changed or not, so the returned list has the same count
                    // and order as the query result.
                    lstNfEntradaItem.Add(nfEntradaItem);
                }

            }

            else
                return nfBaseItens;

            return lstNfEntradaItem;
        }

        /// <summary>
        /// Returns entry-item totals of finalized notes in the range grouped per note (NumLanc,
        /// NumNF), CFOP, ICMS rate, CST, situation and regime. With _trocarCst set, the groups go
        /// through the same ICMS rules as SpedRegC170NFEntradaCompraItens and groups that end up
        /// with equal keys are merged; PIS and COFINS are not touched here.
        /// </summary>
        public static List<NFBaseItens> SpedRegC190NFEntradaCompraResumoItens(int codigoEmpresa, DateTime dataInicial, DateTime dataFinal, TipoTributacaoEmpresa tipoTributacaoEmpresa)
        {
            var Sql = new System.Text.StringBuilder();
            Sql.Append("Select  ");
            Sql.Append("NI.NumLanc, ");
            Sql.Append("NC.NumNF, ");
            Sql.Append("NI.CFOP, ");
            Sql.Append("NI.AliquotaIcms, ");
            Sql.Append("Sum(NI.TotalItem)TotalItem, ");
            Sql.Append(tipoTributacaoEmpresa == TipoTributacaoEmpresa.Normal ? " Sum(NI.ValorBCIcms)  " : "0.00 ");
            Sql.Append(tipoTributacaoEmpresa == TipoTributacaoEmpresa.Normal ? " ,Sum(NI.ValorIcms) " : ",0.00 ");
            Sql.Append(",Sum(NI.ValorBCSubstTrib)ValorBCSubstTrib,  ");
            Sql.Append("Sum(NI.ValorIcmsSubstTrib)ValorIcmsSubstTrib,  ");
            Sql.Append("Sum(NI.IpiValor)IpiValor, ");
            // A CST "20" item whose total equals its ICMS base is reported as CST "00"; the test
            // is per item row, before summing, so an item with TotalItem 50 and ValorBCIcms 50
            // under CST "20" is added into the "00" group.
            Sql.Append("case  ");
            Sql.Append("    When NI.CST = '20' And NI.TotalItem = NI.ValorBCIcms then   ");
            Sql.Append("        '00'  ");
            Sql.Append("    else  ");
            Sql.Append("        NI.CST  ");
            Sql.Append("End CST,  ");
            Sql.Append("0 TipoNF, ");
            Sql.Append("NC.CodSituacaoNF, ");
            Sql.Append("NC.RegimeTrib, ");
            Sql.Append("Sum(NI.ValorProd)ValorProd ");
            Sql.Append("From NFEntradaItens NI  ");
            Sql.Append("Inner Join NFEntradaCab NC  ");
            Sql.Append("On NI.NumLanc = NC.NumLanc  ");
            Sql.Append("And NI.NumNF = NC.NumNF  ");
            Sql.Append("And NI.CodEmpresa = NC.CodEmpresa  ");
            Sql.Append("Where NC.Status = 'F'  ");
            Sql.Append("And NC.CodEmpresa = @codigoEmpresa ");
            Sql.Append("And NC.DataLanc Between @dataInicial And @dataFinal ");
            // The GROUP BY repeats the same CASE so that items turned into "00" are summed
            // together with items already under "00" for the same note, CFOP and rate.
            Sql.Append("Group by  ");
            Sql.Append("case ");
            Sql.Append("    When NI.CST = '20' And NI.TotalItem  = NI.ValorBCIcms then  ");
            Sql.Append("        '00' ");
            Sql.Append("    else ");
            Sql.Append("        NI.CST ");
            Sql.Append("End,");
            Sql.Append("NI.NumLanc,NC.NumNF,  ");
            Sql.Append("NI.CFOP,NI.AliquotaIcms, ");
            Sql.Append("NC.CodSituacaoNF, ");
            Sql.Append("NC.RegimeTrib ");
            // This query has no ORDER BY, so the groups come in whatever order the database
            // returns them.
            var dbCommand = DAL.ObjectCommand();
            dbCommand.CommandText = Sql.ToString();
            dbCommand.Parameters.Add(DAL.ObjectParameter("@codigoEmpresa", codigoEmpresa));
            dbCommand.Parameters.Add(DAL.ObjectParameter("@dataInicial", dataInicial));
            dbCommand.Parameters.Add(DAL.ObjectParameter("@dataFinal", dataFinal));

            var nfBaseCabs = new List<NFBaseItens>();
            using (var dr = DAL.GetDataReader(dbCommand))
            {
                while (dr.Read())
                {
                    // Each group is loaded as an NfEntradaItens carrying summed amounts; TipoNF
                    // comes from the literal 0 in the query.
                    var nf = new NfEntradaItens
                    {
                        NumLanc = dr.GetInt64(0),
                        NumNF = dr.GetString(1),
                        CFOP = dr.GetString(2),
                        AliquotaIcms = (float)dr.GetDecimal(3),
                        TotalItem = (float)dr.GetDecimal(4),
                        ValorBCIcms = (float)dr.GetDecimal(5),
                        ValorIcms = (float)dr.GetDecimal(6),
                        ValorBCSubstTrib = (float)dr.GetDecimal(7),
                        ValorIcmsSubstTrib = (float)dr.GetDecimal(8),
                        IpiValor = (float)dr.GetDecimal(9),
                        CST = dr.GetString(10),
                        TipoNF = dr.GetInt32(11),
                        CodSituacaoNF = dr.GetString(12),
                        RegimeTrib = dr.GetInt32(13),
                        ValorProd = (float)dr.GetDecimal(14)
                    };
                    nfBaseCabs.Add(nf);
                }
            }

            // Receives the merged groups; used only in the _trocarCst branch.
            var lstNfEntradaItem = new List<NFBaseItens>();

            if (_trocarCst)
            {

                foreach (var item in nfBaseCabs)
                {
                    // ST and IPI are zeroed for every group first, as in the item method.
                    item.AliquotaIcmsSubstTrib = 0;
                    item.IpiValor = 0;
                    item.ValorIcmsSubstTrib = 0;
                    item.ValorBCSubstTrib = 0;

                    if (item.CST.IN("00") && item.CFOP.IN("1910", "2910"))
                    {
                        item.CST = "90";
                        item.AliquotaIcms = 0;
                        item.AliquotaIcmsSubstTrib = 0;
                        item.ValorIcms = 0;
                        item.IpiValor = 0;
                        item.ValorIcmsSubstTrib = 0;
                        item.ValorBCSubstTrib = 0;
                        item.ValorBCIcms = 0;
                    }

                    // Unlike the item method this also requires ValorIcms <= 0, so a group with
                    // zero rate but a positive ICMS value keeps its CST.
                    if (item.AliquotaIcms <= 0 && item.ValorIcms <= 0 && item.CFOP.IN("1102", "2102") && !item.CST.IN("40"))
                    {
                        item.CST = "90";
                        item.AliquotaIcms = 0;
                        item.AliquotaIcmsSubstTrib = 0;
                        item.ValorIcms = 0;
                        item.IpiValor = 0;
                        item.ValorIcmsSubstTrib = 0;
                        item.ValorBCSubstTrib = 0;
                        item.ValorBCIcms = 0;
                    }

                    // Example: a note with groups for CST "101" and "102" on the same CFOP sees
                    // both become "90" at rate 0, and the merge below joins them into one group.
                    if (item.CST.IN("101", "102"))
                    {
                        item.CST = "90";
                        item.AliquotaIcms = 0;
                        item.AliquotaIcmsSubstTrib = 0;
                        item.ValorIcms = 0;
                        item.IpiValor = 0;
                        item.ValorIcmsSubstTrib = 0;
                        item.ValorBCSubstTrib = 0;
                        item.ValorBCIcms = 0;
                    }

                    // Same CFOP folding as the item method; a "5403" group and a "1403" group of
                    // the same note both end on "1403" at rate 0 and so share a merge key.
                    if (item.CST.IN("00", "10", "60", "70", "510") && item.CFOP.IN("1403", "2403", "5403", "6403"))
                    {
                        item.CST = "60";
                        if (item.CFOP.Substring(0, 1).IN("1", "5")) item.CFOP = "1403";
                        if (item.CFOP.Substring(0, 1).IN("2", "6")) item.CFOP = "2403";
                        item.AliquotaIcms = 0;
                        item.AliquotaIcmsSubstTrib = 0;
                        item.ValorIcms = 0;
                        item.IpiValor = 0;
                        item.ValorIcmsSubstTrib = 0;
                        item.ValorBCSubstTrib = 0;
                        item.ValorBCIcms = 0;
                    }

                    if (item.CST.IN("10", "70", "510") && item.CFOP.IN("1102", "2102", "5102", "6102"))
                    {
                        item.CST = "60";
                        if (item.CFOP.Substring(0, 1).IN("1", "5")) item.CFOP = "1403";
                        if (item.CFOP.Substring(0, 1).IN("2", "6")) item.CFOP = "2403";
                        item.AliquotaIcms = 0;
                        item.AliquotaIcmsSubstTrib = 0;
                        item.ValorIcms = 0;
                        item.IpiValor = 0;
                        item.ValorIcmsSubstTrib = 0;
                        item.ValorBCSubstTrib = 0;
                        item.ValorBCIcms = 0;
                    }

                    // The merge key is NumNF, CFOP, CST, NumLanc and AliquotaIcms after the
                    // rewrite; the first group with a key becomes the result object and later ones
                    // are added into it. Example: groups with TotalItem 30 and 20 that both end as
                    // CST "90" on CFOP 1102 yield one group of 50.
                    var qtd = lstNfEntradaItem.Count(o => o.NumNF == item.NumNF && o.CFOP == item.CFOP && o.CST == item.CST && o.NumLanc == item.NumLanc && o.AliquotaIcms == item.AliquotaIcms);
                    if (qtd == 0)
                        lstNfEntradaItem.Add(item);
                    else
                    {
                        // Only one stored group can match, since a key is added only when no match
                        // exists, so each amount is added once. TotalItem, ValorIcms, IpiValor,
                        // ValorIcmsSubstTrib, ValorBCSubstTrib and ValorBCIcms are accumulated;
                        // other fields, such as ValorProd, keep the first group's value.
                        foreach (var item1 in lstNfEntradaItem)
                        {
                            if (item1.NumNF == item.NumNF && item1.CFOP == item.CFOP && item1.CST == item.CST &&
                                item1.NumLanc == item.NumLanc && item1.AliquotaIcms == item.AliquotaIcms)
                            {
                                item1.TotalItem += item.TotalItem;

                                item1.ValorIcms += item.ValorIcms;
                                item1.IpiValor += item.IpiValor;
                                item1.ValorIcmsSubstTrib += item.ValorIcmsSubstTrib;
                                item1.ValorBCSubstTrib += item.ValorBCSubstTrib;
                                // A negative ICMS base from a later group is ignored rather than
                                // subtracted from the merged base.
                                item1.ValorBCIcms += (item.ValorBCIcms < 0) ? 0 : item.ValorBCIcms;
                            }
                        }
                    }
                }
            }

            else
                return nfBaseCabs;

            dbCommand.Dispose();
            return lstNfEntradaItem;
        }

        /// <summary>
        /// Returns outgoing NF-e item totals grouped per note, CFOP, ICMS rate, CST, operation
        /// type, status and key, ordered by NumLanc, for statuses F, C and D in the launch range.
        /// ST and IPI are zero in the result, FCP is summed per group, and no CST rewriting is
        /// applied.
        /// </summary>
        public static List<NFBaseItens> SpedRegC190NFe(int codigoEmpresa, DateTime dataInicial, DateTime dataFinal, TipoTributacaoEmpresa tipoTributacaoEmpresa)
        {
            var Sql = new System.Text.StringBuilder();
            Sql.Append("Select  ");
            Sql.Append("NI.NumLanc, ");
            Sql.Append("NC.NumNF, ");
            Sql.Append("NI.CFOP, ");
            Sql.Append("NI.AliquotaIcms, ");
            Sql.Append("Sum(NI.TotalItem) as TotalItem, ");
            Sql.Append(tipoTributacaoEmpresa == TipoTributacaoEmpresa.Normal ? " Sum(NI.ValorBCIcms)  " : "0.00 ");
            Sql.Append(tipoTributacaoEmpresa == TipoTributacaoEmpresa.Normal ? " ,Sum(NI.ValorIcms) " : ",0.00 ");
            Sql.Append(",Sum(NI.ValorBCSubstTrib)ValorBCSubstTrib,  ");
            Sql.Append("Sum(NI.ValorIcmsSubstTrib)ValorIcmsSubstTrib,  ");
            Sql.Append("Sum(NI.IpiValor)IpiValor, ");
            Sql.Append("NI.CST,  ");
            // TipoNF is the literal 1 for every group, while TipoOperacao carries the header's own
            // TipoNF as text.
            Sql.Append("1 TipoNF, ");
            Sql.Append("cast(NC.TipoNF as varchar(5))TipoOperacao, ");
            Sql.Append("NC.Status,NI.ChaveNFe,sum( NI.VALORFCP) as valorFCP ");
            Sql.Append("From NFSaidaItens NI  ");
            Sql.Append("Inner Join NFSaidaCab NC  ");
            Sql.Append("On NI.NumLanc = NC.NumLanc  ");
            Sql.Append("And NI.CodEmpresa = NC.CodEmpresa  ");
            Sql.Append("And NI.ChaveNFe = NC.ChaveNFe  ");//apenas para NF-e
            Sql.Append("Where NC.Status In('F','C','D')  ");
            Sql.Append("And NC.CodEmpresa = @codigoEmpresa ");
            Sql.Append("And NC.DataLanc Between @dataInicial And @dataFinal ");
            Sql.Append("Group by NI.NumLanc,NC.NumNF,");
            Sql.Append("NI.CFOP,NI.AliquotaIcms,NI.CST,  ");
            Sql.Append("cast(NC.TipoNF as varchar(5)),NC.Status,NI.ChaveNFe  ");
            Sql.Append("Order by NI.NumLanc ");


            var dbCommand = DAL.ObjectCommand();
            dbCommand.CommandText = Sql.ToString();
            dbCommand.Parameters.Add(DAL.ObjectParameter("@codigoEmpresa", codigoEmpresa));
            dbCommand.Parameters.Add(DAL.ObjectParameter("@dataInicial", dataInicial));
            dbCommand.Parameters.Add(DAL.ObjectParameter("@dataFinal", dataFinal));

            var nfBaseCabs = new List<NFBaseItens>();
            using (var dr = DAL.GetDataReader(dbCommand))
            {
                while (dr.Read())
                {
                    // Ordinals 7 to 9 (ST base, ST value, IPI) are selected but the objects get
                    // zeros.
                    var nf = new NFSaidaItens
                    {
                        NumLanc = dr.GetInt64(0),
                        NumNF = dr.GetString(1),
                        CFOP = dr.GetString(2),
                        AliquotaIcms = (float)dr.GetDecimal(3),
                        TotalItem = (float)dr.GetDecimal(4),
                        ValorBCIcms = (float)dr.GetDecimal(5),
                        ValorIcms = (float)dr.GetDecimal(6),
                        ValorBCSubstTrib = 0 ,
                        ValorIcmsSubstTrib = 0,
                        IpiValor = 0,
                        CST = dr.GetString(10),
                        TipoNF = dr.GetInt32(11),
                        TipoOperacao = dr.GetString(12),
                        Status = dr.GetString(13),
                        ChaveNFE = dr.GetString(14),
                        ValorFCP = (float)dr.GetDecimal(15)
                    };


                    nfBaseCabs.Add(nf);
                }
            }
            dbCommand.Dispose();
            return nfBaseCabs;
        }

        /// <summary>
        /// Returns NFC-e item totals from the Caixa database per note, CFOP, rate and CST, for
        /// headers with status 'F', StatusNFCe 'F' or 'I', a key other than '0' and an emission
        /// date in the range. Groups on CFOP 1403 or 2403 get zero ICMS base and value, and ST and
        /// IPI are set to zero in the objects.
        /// </summary>
        public static List<NFBaseItens> SpedRegC190NFCe(int codigoEmpresa, DateTime dataInicial, DateTime dataFinal, TipoTributacaoEmpresa tipoTributacaoEmpresa)
        {
            var Sql = new System.Text.StringBuilder();
            Sql.Append("Select  ");
            Sql.Append("NI.NumLanc, ");
            Sql.Append("NC.NumNF, ");
            Sql.Append("NI.CFOP, ");
            Sql.Append("NI.AliquotaIcms, ");
            Sql.Append("Sum(NI.TotalItem)TotalItem, ");
            // The CASE sits outside the SUM, which SQL allows because NI.CFOP is a grouping
            // column; a 1403 or 2403 group gets base 0, any other the summed base, or 0.00 for
            // companies not under the Normal regime.
            Sql.Append("Case  ");
            Sql.Append("  when NI.CFOP IN(1403,2403) Then  ");
            Sql.Append("      0  ");
            Sql.Append("  Else  ");
            Sql.Append(tipoTributacaoEmpresa == TipoTributacaoEmpresa.Normal ? "Sum(NI.ValorBCIcms)  " : "0.00 ");
            Sql.Append("End ValorBCIcms,  ");
            Sql.Append("Case  ");
            Sql.Append("  when NI.CFOP IN(1403,2403) Then  ");
            Sql.Append("      0  ");
            Sql.Append("  Else ");
            Sql.Append(tipoTributacaoEmpresa == TipoTributacaoEmpresa.Normal ? "Sum(NI.ValorIcms) " : "0.00 ");
            Sql.Append("End ValorIcms,  ");
            Sql.Append("Sum(NI.ValorBCSubstTrib)ValorBCSubstTrib,  ");
            Sql.Append("Sum(NI.ValorIcmsSubstTrib)ValorIcmsSubstTrib,  ");
            Sql.Append("Sum(NI.IpiValor)IpiValor, ");
            Sql.Append("NI.CST,  ");
            Sql.Append("1 TipoNF, ");
            Sql.Append("cast(NC.TipoNF as varchar(5))TipoOperacao, ");
            Sql.Append("NC.Status,NC.ChaveNFe ");
            Sql.Append("From Caixa..NFCeItens NI  ");
            Sql.Append("Inner Join Caixa..NFCeCab NC  ");
            Sql.Append("On NI.NumLanc = NC.NumLanc  ");
            Sql.Append("And NI.CodEmpresa = NC.CodEmpresa  ");
            // Items are matched to headers by NumLanc, company and NumNF, not by key; the key
            // selected is the header's.
            Sql.Append("And NI.NumNF = NC.NumNF  ");
            Sql.Append("Where NC.Status = 'F' ");
            // Only finalized headers are summed here, whereas SpedRegC100NFCe also lists headers
            // with status C, D or I.
            Sql.Append("And NC.StatusNFCe in('F','I') ");
            Sql.Append("And NC.CodEmpresa = @codigoEmpresa ");
            Sql.Append("And NC.DataEmissao Between @dataInicial And @dataFinal and NC.CHAVENFE <> '0' ");
            Sql.Append("Group by NI.NumLanc,NC.NumNF,  ");
            Sql.Append("NI.CFOP,NI.AliquotaIcms,NI.CST,  ");
            Sql.Append("cast(NC.TipoNF as varchar(5)),NC.Status,NC.ChaveNFe ");
            Sql.Append("Order by NI.NumLanc ");

            var dbCommand = DAL.ObjectCommand();
            dbCommand.CommandText = Sql.ToString();
            dbCommand.Parameters.Add(DAL.ObjectParameter("@codigoEmpresa", codigoEmpresa));
            dbCommand.Parameters.Add(DAL.ObjectParameter("@dataInicial", dataInicial));
            dbCommand.Parameters.Add(DAL.ObjectParameter("@dataFinal", dataFinal));

            var nfBaseCabs = new List<NFBaseItens>();
            using (var dr = DAL.GetDataReader(dbCommand))
            {
                while (dr.Read())
                {
                    // ChaveNFE comes from ordinal 14, the header key.
                    var nf = new NFSaidaItens
                    {
                        NumLanc = dr.GetInt64(0),
                        NumNF = dr.GetString(1),
                        CFOP = dr.GetString(2),
                        AliquotaIcms = (float)dr.GetDecimal(3),
                        TotalItem = (float)dr.GetDecimal(4),
                        ValorBCIcms = (float)dr.GetDecimal(5),
                        ValorIcms = (float)dr.GetDecimal(6),
                        ValorBCSubstTrib = 0,
                        ValorIcmsSubstTrib = 0,
                        IpiValor = 0,
                        CST = dr.GetString(10),
                        TipoNF = dr.GetInt32(11),
                        TipoOperacao = dr.GetString(12),
                        Status = dr.GetString(13),
                        ChaveNFE = dr.GetString(14)
                    };
                    nfBaseCabs.Add(nf);
                }
            }
            dbCommand.Dispose();
            return nfBaseCabs;
        }

        /// <summary>
        /// Lists each ECF serial with reductions in the range once, together with its terminal
        /// number, ordered by serial. Modelo is the first two characters of the serial.
        /// </summary>
        public static List<Cat52RegE01> SpedRegC400(int codEmpresa, DateTime dataInicial, DateTime dataFinal)
        {
            var Sql = new System.Text.StringBuilder();
            Sql.Append("Select Distinct  ");
            Sql.Append("RZ.NroECF_red NumFabricante,  ");
            // The left join keeps a serial with no Config_Terminal row; its NumECF is then
            // '999999'.
            Sql.Append("coalesce(CT.NroTerminal_cft,'999999') NumCaixa  ");
            Sql.Append("From Caixa..Reducoes RZ  ");
            Sql.Append("Left Join Caixa..Config_Terminal CT ");
            Sql.Append("On RZ.CodEmpresa_red = CT.CodEmpresa_cft ");
            Sql.Append("And RZ.NroECF_red = CT.NroEcf_cft ");
            Sql.Append("Where RZ.CodEmpresa_red = @codEmpresa ");
            // The company code is written into the SQL text: codEmpresa 12 becomes '1200000', so a
            // serial starting with 1200000 is left out.
            Sql.Append("And Left(RZ.NroECF_red,7) <> '" + codEmpresa.ToString().PadRight(7, '0') + "' ");
            Sql.Append("And RZ.Data_red Between @dataInicial And @dataFinal ");
            Sql.Append("Order By RZ.NroECF_red  ");

            var dbCommand = DAL.ObjectCommand();
            dbCommand.CommandText = Sql.ToString();
            dbCommand.Parameters.Add(DAL.ObjectParameter("@codEmpresa", codEmpresa));
            dbCommand.Parameters.Add(DAL.ObjectParameter("@dataInicial", dataInicial));
            dbCommand.Parameters.Add(DAL.ObjectParameter("@dataFinal", dataFinal));

            var cat52Reg01 = new List<Cat52RegE01>();
            using (var dr = DAL.GetDataReader(dbCommand))
            {
                while (dr.Read())
                {
                    // Modelo takes the first two characters through the Left extension; ordinal 0
                    // is read twice.
                    cat52Reg01.Add(new Cat52RegE01
                    {
                        NumFabricante = dr.GetString(0),
                        NumECF = dr.GetString(1),
                        Modelo = dr.GetString(0).Left(2)
                    });
                }
            }
            dbCommand.Dispose();
            return cat52Reg01;
        }
        
        /// <summary>
        /// Checks each day's coupon sales per ECF against that day's reduction Z record and returns
        /// the first coupon group that fails, or null when all match. TipoErro in the returned row
        /// is 1 when no reduction exists for that serial and date and 2 when the gross sale
        /// differs; totalReducaoZ then carries the reduction's value, and is 0 in every other case.
        /// </summary>
        public static DataRow ValidarTotaisVendaBruta(int codigoEmpresa, DateTime dataInicial, DateTime dataFinal, out decimal totalReducaoZ)
        {
            var Sql = new System.Text.StringBuilder();
            Sql = new System.Text.StringBuilder();
            Sql.Append("Select  ");
            // Coupons are cast to Date so they are summed per calendar day, one group per ECF and
            // day; the serial is trimmed on both sides so padded values still compare equal.
            Sql.Append("cast(CP.DataHora_Cf as Date) DataEmissao, ");
            Sql.Append("ltrim(rtrim(CP.NroECF_cf)) NumFabricante, ");
            Sql.Append("Isnull(Sum(CP.PrecoTotal_Cf),0) ValorVendaBruta ");
            Sql.Append("From Caixa..CupomFiscal CP  ");
            Sql.Append("Where NroECF_cf NOT LIKE 'NFCE%' ");
            Sql.Append("And Left(NroECF_cf,7) <> '" + codigoEmpresa.ToString().PadRight(7, '0') + "' ");
            Sql.Append("And CP.CodEmpresa_cf = @codigoEmpresa ");
            Sql.Append("And CP.DataHora_Cf Between  @dataInicial And @dataFinal  ");
            // Cancelled ('C') coupon lines are included in the sum along with finalized ones.
            Sql.Append("And CP.Status_Cf in('F','C')  ");
            Sql.Append("Group By CP.NroECF_cf,cast(CP.DataHora_Cf as Date) ");
            Sql.Append("Order By cast(CP.DataHora_Cf as Date),CP.NroECF_cf;  ");
            // The second statement reads the reduction Z records; it applies no serial filter, so
            // every coupon group can be looked up.
            Sql.Append("Select  ");
            Sql.Append("RZ.DtaMovimento DataEmissao, ");
            Sql.Append("rtrim(ltrim(RZ.Serie)) NumFabricante,  ");
            Sql.Append("RZ.VlrVendaBruta ValorVendaBruta  ");
            Sql.Append("From Caixa..ReducoesPaf RZ ");
            Sql.Append("Where RZ.CodEmpresa = @codigoEmpresa ");
            Sql.Append("And RZ.DtaMovimento Between @dataInicial And @dataFinal ");
            Sql.Append("Order By RZ.DtaMovimento,RZ.Serie ");

            // The text is split on ';' into the two statements, each run as its own command with
            // the same three parameters; the split relies on ';' appearing only between them.
            var cmdText = Sql.ToString().Split(';').ToList();

            var cupons = new DataTable();
            var dbCommand = DAL.ObjectCommand(cmdText[0]);
            dbCommand.Parameters.Add(DAL.ObjectParameter("@codigoEmpresa", codigoEmpresa));
            dbCommand.Parameters.Add(DAL.ObjectParameter("@dataInicial", dataInicial));
            dbCommand.Parameters.Add(DAL.ObjectParameter("@dataFinal", dataFinal));
            using (var dr = DAL.GetDataReader(dbCommand))
            {
                // DataTable.Load consumes the whole reader; a null reader leaves the table empty,
                // which for coupons means no check is made.
                if (dr != null) cupons.Load(dr);
            }

            var reducoezZ = new DataTable();
            dbCommand = DAL.ObjectCommand(cmdText[1]);
            dbCommand.Parameters.Add(DAL.ObjectParameter("@codigoEmpresa", codigoEmpresa));
            dbCommand.Parameters.Add(DAL.ObjectParameter("@dataInicial", dataInicial));
            dbCommand.Parameters.Add(DAL.ObjectParameter("@dataFinal", dataFinal));
            using (var dr = DAL.GetDataReader(dbCommand))
            {
                if (dr != null) reducoezZ.Load(dr);
            }


            DataRow dtrErro = null;
            decimal valorVendaBrutaSistema = 0;

            // With no coupon groups the method returns null with totalReducaoZ 0.
            if (cupons.Rows.Count > 0)
            {
                // TipoErro is added to the coupon table so the returned row carries the error
                // code; rows checked before the failing one keep DBNull.
                cupons.Columns.Add("TipoErro", typeof(int));
                //Valida se os cupons que existem dentro da Reducao Z são os mesmos que estão no banco de dados
                //1 - Nao encontrou 
                //2 - Valor divergente

                foreach (DataRow dtrCupom in cupons.Rows)
                {
                    // Each coupon group is searched linearly among the reduction rows by trimmed
                    // serial and exact DateTime, so a reduction whose DtaMovimento carries a time
                    // part does not match the date-only coupon key.
                    var dtr = reducoezZ.Rows.OfType<DataRow>().ToList().Find(
                        l => l["NumFabricante"].ToString() == dtrCupom["NumFabricante"].ToString()
                        && Convert.ToDateTime(l["DataEmissao"]) == Convert.ToDateTime(dtrCupom["DataEmissao"]));

                    // A missing reduction gives code 1 and ends the scan at that group.
                    if (dtr == null)
                    {
                        dtrCupom["TipoErro"] = 1;
                        dtrErro = dtrCupom;
                        break;
                    }

                    // Values are compared exactly as decimals: coupons of 1500.00 against a
                    // reduction of 1499.90 give code 2 and totalReducaoZ 1499.90.
                    if (Convert.ToDecimal(dtrCupom["ValorVendaBruta"]) != Convert.ToDecimal(dtr["ValorVendaBruta"]))
                    {
                        dtrCupom["TipoErro"] = 2;
                        dtrErro = dtrCupom;
                        valorVendaBrutaSistema = Convert.ToDecimal(dtr["ValorVendaBruta"]);
                        break;
                    }
                }
            }

            totalReducaoZ = valorVendaBrutaSistema;

            return dtrErro;
        }

        /// <summary>
        /// Returns each (movement date, serial) pair that has more than one reduction record in the
        /// range; unlike SpedRegC405, no serial filter is applied.
        /// </summary>
        public static List<Cat52RegE12> ValidarDuplSpedRegC405(int codigoEmpresa, DateTime dataInicial, DateTime dataFinal)
        {
            var Sql = new System.Text.StringBuilder();
            Sql.Append("Select ")
                .Append("DtaMovimento DataEmissao,")
                .Append("Serie NumFabricante ")
                .Append("From Caixa..ReducoesPaf ")
                .Append("Where CodEmpresa = @codigoEmpresa ")
                .Append("And DtaMovimento Between @dataInicial And @dataFinal ")
                .Append("Group By ")
                .Append("DtaMovimento,Serie ")
                .Append("having Count(Serie) > 1  ");

            var dbCommand = DAL.ObjectCommand(Sql.ToString());
            dbCommand.Parameters.Add(DAL.ObjectParameter("@codigoEmpresa", codigoEmpresa));
            dbCommand.Parameters.Add(DAL.ObjectParameter("@dataInicial", dataInicial));
            dbCommand.Parameters.Add(DAL.ObjectParameter("@dataFinal", dataFinal));

            var cat52 = new List<Cat52RegE12>();
            using (var dr = DAL.GetDataReader(dbCommand))
            {
                while (dr.Read())
                {
                    cat52.Add(new Cat52RegE12
                    {
                        DataEmissao = dr.GetDateTime(0),
                        NumFabricante = dr.GetString(1)
                    });
                }
            }
            dbCommand.Dispose();
            return cat52;
        }

        /// <summary>
        /// Returns one C405 record per reduction of an ECF with a Config_Terminal row, ordered by
        /// date and terminal. Rows sharing date, serial, terminal, CRO, CRZ, COO and grand totals
        /// are collapsed and their gross sales summed; serials prefixed with the zero-padded
        /// company code are excluded.
        /// </summary>
        public static List<Cat52RegE12> SpedRegC405(int codigoEmpresa, DateTime dataInicial, DateTime dataFinal)
        {
            var Sql = new System.Text.StringBuilder();

            Sql.Append("Select  ");
            Sql.Append("RZ.DtaMovimento DataEmissao, ");
            Sql.Append("RZ.Serie NumFabricante,  ");
            Sql.Append("CT.NroTerminal_cft NumECF, ");
            // CRO, CRZ and COO are cast to varchar(20) so the reader can take them with GetString.
            Sql.Append("cast(RZ.Cro as varchar(20)) CRO, ");
            Sql.Append("cast(RZ.Crz as varchar(20)) CRZ, ");
            Sql.Append("cast(RZ.coo as varchar(20)) COO,  ");
            Sql.Append("RZ.GtInicial GTInicial, ");
            Sql.Append("RZ.GtFinal GTFinal, ");
            Sql.Append("Sum(RZ.VlrVendaBruta) ValorVendaBruta   ");
            Sql.Append("From Caixa..ReducoesPaf RZ ");
            // Inner join: a reduction whose serial has no terminal configuration is not reported.
            Sql.Append("Inner Join Caixa..Config_Terminal CT ");
            Sql.Append("On RZ.CodEmpresa = CT.CodEmpresa_cft ");
            Sql.Append("And RZ.Serie = CT.NroEcf_cft ");
            Sql.Append("Where RZ.CodEmpresa = @codigoEmpresa ");
            Sql.Append("And Left(RZ.serie,7) <> '" + codigoEmpresa.ToString().PadRight(7, '0') + "' ");
            Sql.Append("And RZ.DtaMovimento Between @dataInicial And @dataFinal ");
            Sql.Append("Group By ");
            Sql.Append("RZ.DtaMovimento, ");
            Sql.Append("RZ.Serie,  ");
            Sql.Append("CT.NroTerminal_cft, ");
            Sql.Append("cast(RZ.Cro as varchar(20)), ");
            Sql.Append("cast(RZ.Crz as varchar(20)), ");
            Sql.Append("cast(RZ.coo as varchar(20)),  ");
            Sql.Append("RZ.GtInicial, ");
            Sql.Append("RZ.GtFinal ");
            Sql.Append("Order By RZ.DtaMovimento, ");
            Sql.Append("CT.NroTerminal_cft ");

            var dbCommand = DAL.ObjectCommand();
            dbCommand.CommandText = Sql.ToString();
            dbCommand.Parameters.Add(DAL.ObjectParameter("@codigoEmpresa", codigoEmpresa));
            dbCommand.Parameters.Add(DAL.ObjectParameter("@dataInicial", dataInicial));
            dbCommand.Parameters.Add(DAL.ObjectParameter("@dataFinal", dataFinal));

            var cat52 = new List<Cat52RegE12>();
            using (var dr = DAL.GetDataReader(dbCommand))
            {
                while (dr.Read())
                {
                    cat52.Add(new Cat52RegE12
                    {
                        DataEmissao = dr.GetDateTime(0),
                        NumFabricante = dr.GetString(1),
                        NumECF = dr.GetString(2),
                        CRO = dr.GetString(3),
                        CRZ = dr.GetString(4),
                        COO = dr.GetString(5),
                        GTInicial = dr.GetDecimal(6),
                        GTFinal = dr.GetDecimal(7),
                        ValorVendaBruta = dr.GetDecimal(8)
                    });
                }
            }
            dbCommand.Dispose();
            return cat52;
        }

        /// <summary>
        /// Returns C420 totalizer amounts per ECF, terminal, coupon timestamp and totalizer code,
        /// built from finalized and cancelled coupon lines in the range. Payments with
        /// CodFPagto_Cfp -2 are prorated over the coupon's lines and subtracted from the line
        /// totalizers, then reported as positive amounts under a separate 'DT' totalizer; CRZ is
        /// fixed at "000".
        /// </summary>
        public static List<Cat52RegE13> SpedRegC420(int codigoEmpresa, DateTime dataInicial, DateTime dataFinal)
        {
            var Sql = new System.Text.StringBuilder();
            Sql.Append("Select ");
            Sql.Append("CP.DataHora_Cf DataEmissao,  ");
            Sql.Append("CP.NroECF_cf NumFabricante,  ");
            Sql.Append("CT.NroTerminal_cft NumECF,  ");
            // The totalizer code comes from status, tributação flag and rate: a cancelled line
            // goes to 'Can-T', a finalized 'F' or 'I' line to 'F1' or 'I1', and a finalized 'T'
            // line to one of five codes for rates 17, 19, 7, 9 and 12.
            Sql.Append("Case   ");
            Sql.Append("  when CP.Status_Cf = 'F' And CP.Tributacao_Cf = 'T' And CP.Aliquota_Cf = 17 then '01T1700'  ");
            Sql.Append("  when CP.Status_Cf = 'F' And CP.Tributacao_Cf = 'T' And CP.Aliquota_Cf = 19 then '02T1900'  ");
            Sql.Append("  when CP.Status_Cf = 'F' And CP.Tributacao_Cf = 'T' And CP.Aliquota_Cf = 7  then '03T0700'   ");
            Sql.Append("  when CP.Status_Cf = 'F' And CP.Tributacao_Cf = 'T' And CP.Aliquota_Cf = 9  then '04T0900'  ");
            Sql.Append("  when CP.Status_Cf = 'F' And CP.Tributacao_Cf = 'T' And CP.Aliquota_Cf = 12 then '05T1200'  ");
            Sql.Append("  when CP.Status_Cf = 'F' And CP.Tributacao_Cf = 'F' then 'F1'  ");
            Sql.Append("  when CP.Status_Cf = 'F' And CP.Tributacao_Cf = 'I' then 'I1'   ");
            Sql.Append("  when CP.Status_Cf = 'C' then 'Can-T'  ");
            // Anything else, including a finalized 'T' line at a rate not listed such as 18, falls
            // into 'F1'.
            Sql.Append("  else 'F1'   ");
            Sql.Append("End CodTotalizador,   ");
            Sql.Append("Sum(CP.PrecoTotal_Cf)ValorTotalizador   ");
            Sql.Append("From ");
            Sql.Append("( ");
            Sql.Append("  SELECT ");
            Sql.Append("  CodEmpresa_cf,NroECF_cf,NroCupom_cf,Tributacao_Cf, ");
            Sql.Append("  Aliquota_Cf,Status_Cf,DataHora_Cf,PrecoTotal_Cf,1 as Tp ");
            Sql.Append("  FROM Caixa..CupomFiscal ");
            Sql.Append("  Where CodEmpresa_cf = @codigoEmpresa ");
            Sql.Append("  And NroECF_cf NOT LIKE 'NFCE%' ");
            Sql.Append("  And Left(NroECF_cf,7) <> '" + codigoEmpresa.ToString().PadRight(7, '0') + "' ");
            Sql.Append("  And DataHora_Cf Between @dataInicial And @dataFinal  ");
            Sql.Append("  And  Status_Cf in('F','C')   ");
            // The second branch adds, for each line of a coupon paid with form -2, a negative
            // share of that payment, so that summed with the first branch the line's net amount
            // remains.
            Sql.Append("  UNION ALL ");
            Sql.Append("  select CodEmpresa_cf,NroECF_cf,NroCupom_cf,Tributacao_Cf, ");
            Sql.Append("  Aliquota_Cf,Status_Cf,DataHora_Cf,CAST((precototal_cf * CAST((valor_cfp / ");
            // The share is the payment over the coupon total, rounded to two decimals before use:
            // lines of 60 and 40 with a payment of 10 give ratio 0.10 and add -6.00 and -4.00.
            Sql.Append("  (select SUM(PrecoTotal_Cf) from Caixa..cupomfiscal as cf1 where cfg.NroECF_cf = cf1.NroECF_cf and cfg.NroCupom_cf = cf1.NroCupom_cf)) as numeric(18,2))*-1) as numeric(18,2)) as PrecoTotal_cf, ");
            Sql.Append("  2 as Tp  ");
            Sql.Append("  FROM Caixa..cupomfiscal as cfg ");
            Sql.Append("  inner join Caixa..cupomformapagto ");
            Sql.Append("  on NroECF_cf = NroEcf_cfp ");
            Sql.Append("  and NroCupom_cf = NroCupom_Cfp ");
            Sql.Append("  And CodEmpresa_Cf = CodEmpresa_Cfp ");
            Sql.Append("  where CodFPagto_Cfp = -2 ");
            Sql.Append("  And NroECF_cf NOT LIKE 'NFCE%' ");
            Sql.Append("  And Left(NroECF_cf,7) <> '" + codigoEmpresa.ToString().PadRight(7, '0') + "' ");
            Sql.Append("  and CodEmpresa_cf = @codigoEmpresa ");
            Sql.Append("  And DataHora_Cf Between @dataInicial And @dataFinal  ");
            Sql.Append("  And  Status_Cf in('F','C')   ");
            Sql.Append(") as CP ");
            Sql.Append("Inner Join Caixa..Config_Terminal CT  ");
            Sql.Append("On CP.CodEmpresa_cf = CT.CodEmpresa_cft  ");
            Sql.Append("And CP.NroECF_cf = CT.NroEcf_cft  ");
            Sql.Append("Where CP.CodEmpresa_cf = @codigoEmpresa ");
            Sql.Append("And CP.DataHora_Cf Between @dataInicial And @dataFinal   ");
            Sql.Append("And  CP.Status_Cf in('F','C')   ");
            // Grouping on the full DataHora_Cf gives one row per coupon timestamp rather than per
            // day.
            Sql.Append("Group By   ");
            Sql.Append("CP.DataHora_Cf,  ");
            Sql.Append("CP.NroECF_cf,  ");
            Sql.Append("CT.NroTerminal_cft,   ");
            Sql.Append("Case   ");
            Sql.Append("  when CP.Status_Cf = 'F' And CP.Tributacao_Cf = 'T' And CP.Aliquota_Cf = 17 then '01T1700'  ");
            Sql.Append("  when CP.Status_Cf = 'F' And CP.Tributacao_Cf = 'T' And CP.Aliquota_Cf = 19 then '02T1900'  ");
            Sql.Append("  when CP.Status_Cf = 'F' And CP.Tributacao_Cf = 'T' And CP.Aliquota_Cf = 7  then '03T0700'   ");
            Sql.Append("  when CP.Status_Cf = 'F' And CP.Tributacao_Cf = 'T' And CP.Aliquota_Cf = 9  then '04T0900'   ");
            Sql.Append("  when CP.Status_Cf = 'F' And CP.Tributacao_Cf = 'T' And CP.Aliquota_Cf = 12 then '05T1200'   ");
            Sql.Append("  when CP.Status_Cf = 'F' And CP.Tributacao_Cf = 'F' then 'F1'  ");
            Sql.Append("  when CP.Status_Cf = 'F' And CP.Tributacao_Cf = 'I' then 'I1' ");
            Sql.Append("  when CP.Status_Cf = 'C' then 'Can-T'  ");
            Sql.Append("  else 'F1'   ");
            Sql.Append("End ");
            // The last branch sums the same prorated shares as positive amounts under the name
            // 'DT' per timestamp, ECF and terminal, lining up with the first select by position;
            // in the example above, the 10 removed from the lines appears here as a 'DT' amount of
            // 10.00.
            Sql.Append("UNION ALL ");
            Sql.Append("SELECT DataHora_Cf,NroECF_cf,NroTerminal,Nome,SUM(PrecoTotal_cf) as PrecoTotal ");
            Sql.Append("FROM ");
            Sql.Append("  ( ");
            Sql.Append("  select DataHora_Cf,NroECF_cf,NroTerminal_cft as NroTerminal,'DT' as Nome, ");
            Sql.Append("  CAST(precototal_cf * CAST((valor_cfp /  ");
            Sql.Append("  (SELECT SUM(PrecoTotal_Cf) from Caixa..cupomfiscal as cf1 where cfg.NroECF_cf = cf1.NroECF_cf and cfg.NroCupom_cf = cf1.NroCupom_cf)) as numeric(18,2)) as numeric(18,2)) as PrecoTotal_cf ");
            Sql.Append("  FROM Caixa..cupomfiscal as cfg ");
            Sql.Append("  inner join Caixa..cupomformapagto ");
            Sql.Append("  on NroECF_cf = NroEcf_cfp ");
            Sql.Append("  and NroCupom_cf = NroCupom_Cfp ");
            Sql.Append("  And CodEmpresa_Cf = CodEmpresa_Cfp ");
            Sql.Append("  Inner Join Caixa..Config_Terminal CT  ");
            Sql.Append("  On CodEmpresa_cf = CT.CodEmpresa_cft  ");
            Sql.Append("  And NroECF_cf = CT.NroEcf_cft  ");
            Sql.Append("  where CodFPagto_Cfp = -2 ");
            Sql.Append("  And NroECF_cf not LIKE 'NFCE%' ");
            Sql.Append("  And Left(NroECF_cf,7) <> '" + codigoEmpresa.ToString().PadRight(7, '0') + "' ");
            Sql.Append("  and CodEmpresa_cf = @codigoEmpresa ");
            Sql.Append("  And DataHora_Cf Between @dataInicial And @dataFinal   ");
            Sql.Append("  And  Status_Cf in('F','C')  ");
            Sql.Append(") as ResDT ");
            Sql.Append("group by DataHora_Cf,NroECF_cf,NroTerminal,Nome ");
            var dbCommand = DAL.ObjectCommand();
            dbCommand.CommandText = Sql.ToString();
            dbCommand.Parameters.Add(DAL.ObjectParameter("@codigoEmpresa", codigoEmpresa));
            dbCommand.Parameters.Add(DAL.ObjectParameter("@dataInicial", dataInicial));
            dbCommand.Parameters.Add(DAL.ObjectParameter("@dataFinal", dataFinal));

            var cat52 = new List<Cat52RegE13>();
            using (var dr = DAL.GetDataReader(dbCommand))
            {
                while (dr.Read())
                {
                    // CRZ is not read from the query; every record gets "000".
                    var regC420 = new Cat52RegE13
                    {
                        DataEmissao = dr.GetDateTime(0),
                        NumFabricante = dr.GetString(1),
                        NumECF = dr.GetString(2),
                        CodTotalizador = dr.GetString(3),
                        ValorTotalizador = dr.GetDecimal(4),
                        CRZ = "000"
                    };
                    cat52.Add(regC420);
                }
            }
            dbCommand.Dispose();
            return cat52;
        }

        /// <summary>
        /// Returns one C460 record per coupon (ECF, terminal, coupon number, timestamp) with
        /// finalized or cancelled lines in the range, ordered by ECF and timestamp. ValorLiquido
        /// and Cancelado come from correlated subqueries on the same coupon key.
        /// </summary>
        public static List<Cat52RegE14> SpedRegC460(int codigoEmpresa, DateTime dataInicial, DateTime dataFinal)
        {
            var Sql = new System.Text.StringBuilder();
            Sql.Append("Select  ");
            Sql.Append("CP.NroECF_cf NumFabricante, ");
            Sql.Append("CT.NroTerminal_cft NumECF, ");
            Sql.Append("cast(CP.NroCupom_cf as varchar(20)) COO, ");
            Sql.Append("CP.DataHora_Cf DataEmissao, ");
            // ValorLiquido sums only the coupon's 'F' lines, or 0 when there are none.
            Sql.Append("( ");
            Sql.Append("  Select Isnull(Sum(Tmp.PrecoTotal_Cf),0) ");
            Sql.Append("  From Caixa..CupomFiscal Tmp ");
            Sql.Append("  where Tmp.CodEmpresa_cf = @codigoEmpresa ");
            Sql.Append("  And Tmp.NroECF_cf NOT LIKE 'NFCE%' ");
            Sql.Append("  And Left(Tmp.NroECF_cf,7) <> '" + codigoEmpresa.ToString().PadRight(7, '0') + "' ");
            Sql.Append("  And Tmp.NroECF_cf = CP.NroECF_cf ");
            Sql.Append("  And Tmp.NroCupom_cf = CP.NroCupom_cf ");
            Sql.Append("  And Tmp.DataHora_Cf = CP.DataHora_Cf ");
            Sql.Append("  And Tmp.Status_Cf = 'F' ");
            Sql.Append(")ValorLiquido, ");
            // Cancelado is 'S' when the number of 'C' lines equals the number of lines in the
            // group: three cancelled lines give 'S' and ValorLiquido 0, while two 'F' lines and
            // one 'C' line give 'N'.
            Sql.Append("case ");
            Sql.Append("    when  ");
            Sql.Append("    ( ");
            Sql.Append("    Select count(*)  ");
            Sql.Append("    From Caixa..CupomFiscal Tmp ");
            Sql.Append("    where Tmp.CodEmpresa_cf = @codigoEmpresa ");
            Sql.Append("    And Tmp.NroECF_cf NOT LIKE 'NFCE%' ");
            Sql.Append("    And Left(Tmp.NroECF_cf,7) <> '" + codigoEmpresa.ToString().PadRight(7, '0') + "' ");
            Sql.Append("    And Tmp.NroECF_cf = CP.NroECF_cf ");
            Sql.Append("    And Tmp.NroCupom_cf = CP.NroCupom_cf ");
            Sql.Append("    And Tmp.DataHora_Cf = CP.DataHora_Cf ");
            Sql.Append("    And Tmp.Status_Cf = 'C' ");
            Sql.Append("    ) = count(CP.PrecoTotal_Cf) then ");
            Sql.Append("    'S' ");
            Sql.Append("    else ");
            Sql.Append("    'N' ");
            Sql.Append("End Cancelado ");
            Sql.Append("From Caixa..CupomFiscal CP ");
            Sql.Append("Inner Join Caixa..Config_Terminal CT ");
            Sql.Append("On CP.CodEmpresa_cf = CT.CodEmpresa_cft ");
            Sql.Append("And CP.NroECF_cf = CT.NroEcf_cft ");
            Sql.Append("Where CP.CodEmpresa_cf = @codigoEmpresa ");
            Sql.Append("And CP.NroECF_cf NOT LIKE 'NFCE%' ");
            Sql.Append("And Left(CP.NroECF_cf,7) <> '" + codigoEmpresa.ToString().PadRight(7, '0') + "' ");
            Sql.Append("And CP.DataHora_Cf Between  @dataInicial And @dataFinal ");
            Sql.Append("And CP.Status_Cf in('F','C') ");
            Sql.Append("Group By ");
            Sql.Append("CP.NroECF_cf, ");
            Sql.Append("CT.NroTerminal_cft, ");
            Sql.Append("CP.NroCupom_cf, ");
            Sql.Append("CP.DataHora_Cf ");
            Sql.Append("Order By CP.NroECF_cf,CP.DataHora_Cf   ");

            var dbCommand = DAL.ObjectCommand();
            dbCommand.CommandText = Sql.ToString();
            dbCommand.Parameters.Add(DAL.ObjectParameter("@codigoEmpresa", codigoEmpresa));
            dbCommand.Parameters.Add(DAL.ObjectParameter("@dataInicial", dataInicial));
            dbCommand.Parameters.Add(DAL.ObjectParameter("@dataFinal", dataFinal));

            var cat52 = new List<Cat52RegE14>();
            using (var dr = DAL.GetDataReader(dbCommand))
            {
                while (dr.Read())
                {
                    cat52.Add(new Cat52RegE14
                    {
                        NumFabricante = dr.GetString(0),
                        NumECF = dr.GetString(1),
                        COO = dr.GetString(2),
                        DataEmissao = dr.GetDateTime(3),
                        ValorLiquido = dr.GetDecimal(4),
                        Cancelado = dr.GetString(5)
                    });
                }
            }
            dbCommand.Dispose();
            return cat52;

        }

        /// <summary>
        /// Returns C470 item records for finalized coupon lines of ECFs with a terminal
        /// configuration, ordered by ECF and timestamp, with CST, CFOP and ICMS rate derived from
        /// the tributação flag. Line amounts are net of the prorated share of any form -2 payment.
        /// </summary>
        public static List<Cat52RegE15> SpedRegC470(int codigoEmpresa, DateTime dataInicial, DateTime dataFinal)
        {
            var Sql = new System.Text.StringBuilder();
            Sql.Append("Select  ");
            Sql.Append("CP.NroECF_cf NumFabricante, ");
            Sql.Append("CT.NroTerminal_cft NumECF, ");
            Sql.Append("cast(CP.NroCupom_cf as varchar(20)) COO,  ");
            Sql.Append("CP.DataHora_Cf DataEmissao, ");
            // CodProduto -1 passes through as -1 and other codes are cast to bigint, so the reader
            // can use GetInt64.
            Sql.Append("Case ");
            Sql.Append("  when CP.CodProduto_Cf <> -1 then ");
            Sql.Append("      cast(CP.CodProduto_Cf as bigint) ");
            Sql.Append("  else ");
            Sql.Append("       -1 ");
            Sql.Append("End CodProduto, ");
            Sql.Append("CP.Quantidade_Cf Quantidade, ");
            // Left join on Produto from another database: a line whose product is missing still
            // appears, with unit 'UNI'.
            Sql.Append("coalesce(PR.EmbVendaTipo,'UNI')EmbVendaTipo, ");
            Sql.Append("CP.PrecoTotal_Cf ValorLiquido, ");
            // Flag 'T' gives CST '000', CFOP '5102' and the line's rate; 'I' gives '040', '5102'
            // and rate 0; any other flag gives '060', '5405' and rate 0.
            Sql.Append("Case ");
            Sql.Append("    When CP.Tributacao_Cf = 'T' then '000' ");
            Sql.Append("    When CP.Tributacao_Cf = 'I' then '040' ");
            Sql.Append("    else '060' ");
            Sql.Append("End CstIcms, ");
            Sql.Append("Case ");
            Sql.Append("    When CP.Tributacao_Cf IN('T','I') then '5102' ");
            Sql.Append("    else '5405' ");
            Sql.Append("End CFOP, ");
            Sql.Append("Case ");
            Sql.Append("   When CP.Tributacao_Cf = 'T' then cast(CP.Aliquota_Cf as decimal) ");
            Sql.Append("   else 0 ");
            Sql.Append("End AliquotaIcms ");
            Sql.Append("From ");
            Sql.Append("( ");
            Sql.Append("  SELECT CodEmpresa_cf,NroECF_cf,NroCupom_cf,CodProduto_cf,Quantidade_cf, ");
            // The inner UNION ALL yields each line plus a negative share per form -2 payment, and
            // grouping by every line column except the price sums them into one net amount: a
            // 60.00 line on a 100.00 coupon with a 10.00 payment ends as 54.00. Identical lines of
            // the same coupon are merged by this grouping as well.
            Sql.Append("  Tributacao_Cf,Aliquota_Cf,Status_Cf,DataHora_Cf, Sum(PrecoTotal_Cf) PrecoTotal_Cf ");
            Sql.Append("  From ");
            Sql.Append("  ( ");
            Sql.Append("      SELECT CodEmpresa_cf,NroECF_cf,NroCupom_cf,CodProduto_cf,Quantidade_cf, ");
            Sql.Append("      Tributacao_Cf,Aliquota_Cf,Status_Cf,DataHora_Cf,PrecoTotal_Cf,1 as Tp ");
            Sql.Append("      FROM Caixa..CupomFiscal ");
            Sql.Append("      Where CodEmpresa_cf = @codigoEmpresa ");
            Sql.Append("      And NroECF_cf NOT LIKE 'NFCE%' ");
            Sql.Append("      And Left(NroECF_cf,7) <> '" + codigoEmpresa.ToString().PadRight(7, '0') + "' ");
            Sql.Append("      And DataHora_Cf Between @dataInicial And @dataFinal  ");
            Sql.Append("      And Status_Cf in('F','C')   ");
            Sql.Append("      UNION ALL ");
            Sql.Append("      SELECT CodEmpresa_cf,NroECF_cf,NroCupom_cf,CodProduto_cf,Quantidade_cf,Tributacao_Cf, ");
            Sql.Append("      Aliquota_Cf,Status_Cf,DataHora_Cf,CAST( (precototal_cf * CAST((valor_cfp /  ");
            Sql.Append("      ( ");
            Sql.Append("          SELECT SUM(PrecoTotal_Cf)  ");
            Sql.Append("          from Caixa..cupomfiscal as cf1 ");
            Sql.Append("          where cfg.NroECF_cf = cf1.NroECF_cf ");
            Sql.Append("          And NroECF_cf NOT LIKE 'NFCE%' ");
            Sql.Append("          And Left(NroECF_cf,7) <> '" + codigoEmpresa.ToString().PadRight(7, '0') + "' ");
            Sql.Append("          and cfg.NroCupom_cf = cf1.NroCupom_cf)) as numeric(18,2))*-1) as numeric(18,2) ");
            Sql.Append("      ) as PrecoTotal_cf, ");
            Sql.Append("      2 as Tp  ");
            Sql.Append("      from Caixa..cupomfiscal as cfg ");
            Sql.Append("      inner join Caixa..cupomformapagto ");
            Sql.Append("      on NroECF_cf = NroEcf_cfp ");
            Sql.Append("      and NroCupom_cf = NroCupom_Cfp ");
            Sql.Append("      And CodEmpresa_Cf = CodEmpresa_Cfp ");
            Sql.Append("      where CodFPagto_Cfp = -2 ");
            Sql.Append("      And NroECF_cf NOT LIKE 'NFCE%' ");
            Sql.Append("      And Left(NroECF_cf,7) <> '" + codigoEmpresa.ToString().PadRight(7, '0') + "' ");
            Sql.Append("      and CodEmpresa_cf = @codigoEmpresa ");
            Sql.Append("      And DataHora_Cf Between @dataInicial And @dataFinal  ");
            Sql.Append("      And Status_Cf in('F','C')   ");
            Sql.Append("  ) Tmp ");
            Sql.Append("  Group by  ");
            Sql.Append("  CodEmpresa_cf,NroECF_cf,NroCupom_cf,CodProduto_cf,Quantidade_cf, ");
            Sql.Append("  Tributacao_Cf,Aliquota_Cf,Status_Cf,DataHora_Cf ");
            Sql.Append(") as CP ");
            Sql.Append("Inner Join Caixa..Config_Terminal CT  ");
            Sql.Append("On CP.CodEmpresa_cf = CT.CodEmpresa_cft ");
            Sql.Append("And CP.NroECF_cf = CT.NroEcf_cft ");
            Sql.Append("Left Join SoldarenNew..Produto PR ");
            Sql.Append("On CP.CodProduto_Cf = PR.CodProduto ");
            Sql.Append("Where CP.CodEmpresa_cf = @codigoEmpresa  ");
            Sql.Append("And CP.NroECF_cf NOT LIKE 'NFCE%' ");
            Sql.Append("And Left(NroECF_cf,7) <> '" + codigoEmpresa.ToString().PadRight(7, '0') + "' ");
            Sql.Append("And CP.DataHora_Cf Between  @dataInicial And @dataFinal ");
            // Only finalized lines reach the result, although the inner query also reads cancelled
            // ones.
            Sql.Append("And CP.Status_Cf = 'F' ");
            Sql.Append("Order By CP.NroECF_cf,CP.DataHora_Cf  ");

            var dbCommand = DAL.ObjectCommand();
            dbCommand.CommandText = Sql.ToString();
            dbCommand.Parameters.Add(DAL.ObjectParameter("@codigoEmpresa", codigoEmpresa));
            dbCommand.Parameters.Add(DAL.ObjectParameter("@dataInicial", dataInicial));
            dbCommand.Parameters.Add(DAL.ObjectParameter("@dataFinal", dataFinal));

            var cat52 = new List<Cat52RegE15>();
            using (var dr = DAL.GetDataReader(dbCommand))
            {
                while (dr.Read())
                {
                    // Quantidade goes through GetValue and Convert.ToDecimal so the column's
                    // numeric type does not have to be decimal; the other amounts are read with
                    // GetDecimal.
                    cat52.Add(new Cat52RegE15
                    {
                        NumFabricante = dr.GetString(0),
                        NumECF = dr.GetString(1),
                        COO = dr.GetString(2),
                        DataEmissao = dr.GetDateTime(3),
                        CodProduto = dr.GetInt64(4),
                        Quantidade = Convert.ToDecimal(dr.GetValue(5)),
                        EmbVendaTipo = dr.GetString(6),
                        ValorLiquido = dr.GetDecimal(7),
                        CstIcms = dr.GetString(8),
                        CFOP = dr.GetString(9),
                        AliquotaIcms = dr.GetDecimal(10)
                    });
                }
            }
            dbCommand.Dispose();
            return cat52;
        }

        /// <summary>
        /// Returns C490 totals per ECF, terminal, coupon timestamp, ICMS rate, CST and CFOP for
        /// finalized coupon lines net of form -2 payment shares, with ICMS computed from the rate,
        /// ordered by terminal and timestamp.
        /// </summary>
        public static List<Cat52RegE15> SpedRegC490(int codigoEmpresa, DateTime dataInicial, DateTime dataFinal)
        {
            var Sql = new System.Text.StringBuilder();
            Sql.Append("Select  ");
            Sql.Append("Tmp.NumFabricante,Tmp.NumECF,Tmp.DataEmissao, ");
            Sql.Append("Tmp.AliquotaIcms,Tmp.CstIcms,Tmp.CFOP, ");
            Sql.Append("Cast(Sum(Tmp.TotalIcms)as Decimal(18,2))TotalIcms, ");
            Sql.Append("Cast(sum(Tmp.ValorLiquido)as Decimal (18,2))ValorLiquido ");
            Sql.Append("From ");
            Sql.Append("( ");
            Sql.Append("	Select  ");
            Sql.Append("	CP.NroECF_cf NumFabricante, ");
            Sql.Append("	CT.NroTerminal_cft NumECF, ");
            Sql.Append("	CP.DataHora_Cf DataEmissao,  ");
            Sql.Append("	Case  ");
            // Only a 'T' line with a positive rate keeps its rate and gets CST '000'; an 'I' line
            // needs rate 0 to get '040', and every other combination, including 'T' at rate 0,
            // becomes '060' with CFOP '5405'. SpedRegC470 maps 'T' and 'I' without looking at the
            // rate.
            Sql.Append("	   When CP.Tributacao_Cf = 'T' And CP.Aliquota_Cf > 0 then Cast(CP.Aliquota_Cf as decimal(18,2))  ");
            Sql.Append("	   else 0    ");
            Sql.Append("	End AliquotaIcms, ");
            Sql.Append("	Case  ");
            Sql.Append("		When CP.Tributacao_Cf = 'T' And CP.Aliquota_Cf > 0 then '000'  ");
            Sql.Append("		When CP.Tributacao_Cf = 'I' And CP.Aliquota_Cf = 0 then '040'  ");
            Sql.Append("		else '060'  ");
            Sql.Append("	End CstIcms,  ");
            Sql.Append("	Case  ");
            Sql.Append("		When CP.Tributacao_Cf = 'T' And CP.Aliquota_Cf > 0 then '5102' ");
            Sql.Append("		When CP.Tributacao_Cf = 'I' And CP.Aliquota_Cf = 0 then '5102' ");
            Sql.Append("		else '5405'  ");
            Sql.Append("	End CFOP,  ");
            Sql.Append("	Case  ");
            // ICMS is computed per inner group (ECF, terminal, timestamp, flag, rate) from the
            // summed net amount and rounded to cents: 200.00 at rate 18 gives 36.00. The outer
            // query then adds these per-group values.
            Sql.Append("		When CP.Tributacao_Cf = 'T' And CP.Aliquota_Cf > 0 then  ");
            Sql.Append("		Cast((Sum(CP.PrecoTotal_Cf)*(CP.Aliquota_Cf / 100))as Numeric(18,2))  ");
            Sql.Append("		else  ");
            Sql.Append("		0  ");
            Sql.Append("	End TotalIcms,  ");
            Sql.Append("	Sum(CP.PrecoTotal_Cf)ValorLiquido, ");
            Sql.Append("	CP.Tributacao_Cf Tributacao ");
            Sql.Append("  FROM ");
            Sql.Append("  ( ");
            Sql.Append("      SELECT CodEmpresa_cf,NroECF_cf,NroCupom_cf,CodProduto_cf,Quantidade_cf, ");
            Sql.Append("      Tributacao_Cf,Aliquota_Cf,Status_Cf,DataHora_Cf,PrecoTotal_Cf,1 as Tp ");
            Sql.Append("      FROM Caixa..CupomFiscal ");
            Sql.Append("      Where CodEmpresa_cf = @codigoEmpresa ");
            Sql.Append("      And DataHora_Cf Between @dataInicial And @dataFinal  ");
            Sql.Append("      And  Status_Cf in('F','C')   ");
            Sql.Append("      And NroECF_cf NOT LIKE 'NFCE%' ");
            Sql.Append("      And Left(NroECF_cf,7) <> '" + codigoEmpresa.ToString().PadRight(7, '0') + "' ");
            Sql.Append("      UNION ALL ");
            Sql.Append("      SELECT CodEmpresa_cf,NroECF_cf,NroCupom_cf,CodProduto_cf,Quantidade_cf, ");
            Sql.Append("      Tributacao_Cf,Aliquota_Cf,Status_Cf,DataHora_Cf,CAST( (precototal_cf * CAST((valor_cfp / ");
            Sql.Append("      ( ");
            Sql.Append("          SELECT SUM(PrecoTotal_Cf)  ");
            Sql.Append("          FROM Caixa..cupomfiscal as cf1  ");
            Sql.Append("          where cfg.NroECF_cf = cf1.NroECF_cf  ");
            Sql.Append("          And NroECF_cf NOT LIKE 'NFCE%' ");
            Sql.Append("          And Left(NroECF_cf,7) <> '" + codigoEmpresa.ToString().PadRight(7, '0') + "' ");
            Sql.Append("          and cfg.NroCupom_cf = cf1.NroCupom_cf)) as numeric(18,2))*-1) as numeric(18,2) ");
            Sql.Append("      ) as PrecoTotal_cf, ");
            Sql.Append("      2 as Tp  ");
            Sql.Append("      FROM Caixa..cupomfiscal as cfg ");
            Sql.Append("      inner join Caixa..cupomformapagto ");
            Sql.Append("      on NroECF_cf = NroEcf_cfp ");
            Sql.Append("      and NroCupom_cf = NroCupom_Cfp ");
            Sql.Append("      And CodEmpresa_Cf = CodEmpresa_Cfp ");
            Sql.Append("      where CodFPagto_Cfp = -2 ");
            Sql.Append("      And NroECF_cf NOT LIKE 'NFCE%' ");
            Sql.Append("      And Left(NroECF_cf,7) <> '" + codigoEmpresa.ToString().PadRight(7, '0') + "' ");
            Sql.Append("      and CodEmpresa_cf = @codigoEmpresa ");
            Sql.Append("      And DataHora_Cf Between @dataInicial And @dataFinal  ");
            Sql.Append("      And  Status_Cf in('F','C')   ");
            Sql.Append("  ) as CP ");
            Sql.Append("	Inner Join Caixa..Config_Terminal CT ");
            Sql.Append("	On CP.CodEmpresa_cf = CT.CodEmpresa_cft  ");
            Sql.Append("	And CP.NroECF_cf = CT.NroEcf_cft  ");
            Sql.Append("	Where CP.CodEmpresa_cf = @codigoEmpresa ");
            Sql.Append("  And CP.NroECF_cf NOT LIKE 'NFCE%' ");
            Sql.Append("  And Left(NroECF_cf,7) <> '" + codigoEmpresa.ToString().PadRight(7, '0') + "' ");
            Sql.Append("	And CP.DataHora_Cf Between @dataInicial And @dataFinal ");
            Sql.Append("	And CP.Status_Cf = 'F' ");
            Sql.Append("	Group by  ");
            Sql.Append("	CP.NroECF_cf, ");
            Sql.Append("	CT.NroTerminal_cft, ");
            Sql.Append("	CP.DataHora_Cf,  ");
            Sql.Append("	CP.Tributacao_Cf, ");
            Sql.Append("	CP.Aliquota_Cf, ");
            Sql.Append("	Case  ");
            Sql.Append("	   When CP.Tributacao_Cf = 'T' And CP.Aliquota_Cf > 0 then Cast(CP.Aliquota_Cf as decimal(18,2)) ");
            Sql.Append("	   else 0  ");
            Sql.Append("	End,  ");
            Sql.Append("	Case  ");
            Sql.Append("		When CP.Tributacao_Cf = 'T' And CP.Aliquota_Cf > 0 then '000'  ");
            Sql.Append("		When CP.Tributacao_Cf = 'I' And CP.Aliquota_Cf = 0 then '040'  ");
            Sql.Append("		else '060'  ");
            Sql.Append("	End,  ");
            Sql.Append("	Case  ");
            Sql.Append("		When CP.Tributacao_Cf = 'T' And CP.Aliquota_Cf > 0 then '5102' ");
            Sql.Append("		When CP.Tributacao_Cf = 'I' And CP.Aliquota_Cf = 0 then '5102' ");
            Sql.Append("		else '5405'  ");
            Sql.Append("	End  ");
            Sql.Append(")Tmp ");
            // The outer grouping drops the flag and raw rate, so inner groups that map to the same
            // rate, CST and CFOP at the same timestamp are summed together.
            Sql.Append("Group By ");
            Sql.Append("Tmp.NumFabricante,Tmp.NumECF,Tmp.DataEmissao, ");
            Sql.Append("Tmp.AliquotaIcms,Tmp.CstIcms,Tmp.CFOP ");
            Sql.Append("Order by Tmp.NumECF,Tmp.DataEmissao ");

            var dbCommand = DAL.ObjectCommand();
            dbCommand.CommandText = Sql.ToString();
            dbCommand.Parameters.Add(DAL.ObjectParameter("@codigoEmpresa", codigoEmpresa));
            dbCommand.Parameters.Add(DAL.ObjectParameter("@dataInicial", dataInicial));
            dbCommand.Parameters.Add(DAL.ObjectParameter("@dataFinal", dataFinal));

            var cat52 = new List<Cat52RegE15>();
            using (var dr = DAL.GetDataReader(dbCommand))
            {
                while (dr.Read())
                {
                    // TotalIcms at ordinal 6 is stored as ValorIcms after RoundDecimal(2), on top
                    // of the Decimal(18,2) cast already done in SQL.
                    cat52.Add(new Cat52RegE15
                    {
                        NumFabricante = dr.GetString(0),
                        NumECF = dr.GetString(1),
                        DataEmissao = dr.GetDateTime(2),
                        AliquotaIcms = dr.GetDecimal(3),
                        CstIcms = dr.GetString(4),
                        CFOP = dr.GetString(5),
                        ValorIcms = dr.GetDecimal(6).RoundDecimal(2),
                        ValorLiquido = dr.GetDecimal(7)
                    });
                }
            }
            dbCommand.Dispose();
            return cat52;
        }

    }
}
