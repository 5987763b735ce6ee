/*
 * Loads the data behind the PIS/COFINS records of block C: note headers and items, NFC-e
 * summaries, fiscal coupon totals and energy payables. Header and entry-item queries go to the
 * matching methods in SpedFiscal.Blocos.BlocoCDadosBd, always with TipoTributacaoEmpresa.Normal.
 * Every other method builds its SQL with a StringBuilder, binds parameters through DAL and reads
 * each row by column ordinal into NFSaidaItens or Cat52RegE15, so the SELECT order and the reader
 * indexes must move together. PIS and COFINS rates arrive as percentages and are divided by 100
 * before they reach the SQL. The three NFC-e item queries share the FROM/WHERE text from
 * StringSqlBaseReg175e181e185NFCe, and each caller adds its own leading columns and GROUP BY.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Config;
using EvveTia.Classes.Financeiro;
using EvveTia.Classes.Notas;
using EvveTia.Classes.SpedFiscal;

using EvveTia.Classes.SpedFiscal.Blocos;
using EvveTia.Classes.Cat52;
using DalviZa.Util;


namespace EvveTia.Classes.SpedContrib.Blocos
{
    /// <summary>
    /// Holds only static methods and no fields; each query method creates its own command and
    /// reader, so calls need no set order.
    /// </summary>
    public class BlocoCDadosBd
    {
        /// <summary>
        /// Entry (purchase) note headers for the period, taken unchanged from the SpedFiscal query
        /// with the tax regime fixed to Normal.
        /// </summary>
        public static List<NFBaseCab> SpedRegC100NFEntradaCompraCab(int codEmpresa,
                                                                     DateTime dataInicial,
                                                                     DateTime dataFinal)
        {
            return Classes.SpedFiscal.Blocos.BlocoCDadosBd.SpedRegC100NFEntradaCompraCab(codEmpresa, dataInicial, dataFinal,TipoTributacaoEmpresa.Normal);
        }
        /// <summary>
        /// NF-e exit note headers, taken unchanged from the SpedFiscal query with the tax regime
        /// fixed to Normal.
        /// </summary>
        public static List<NFBaseCab> SpedRegC100NFe(int codigoEmpresa,
                                                        DateTime dataInicial,
                                                        DateTime dataFinal)
        {
            return Classes.SpedFiscal.Blocos.BlocoCDadosBd.SpedRegC100NFe(codigoEmpresa, dataInicial, dataFinal, TipoTributacaoEmpresa.Normal);
        }

        /// <summary>
        /// NFC-e headers from the SpedFiscal query, cut down in memory to those with Status "F";
        /// headers with any other status are dropped here, not in SQL.
        /// </summary>
        public static List<NFBaseCab> SpedRegC100NFCe(int codigoEmpresa,
                                                         DateTime dataInicial,
                                                         DateTime dataFinal)
        {
            var items = Classes.SpedFiscal.Blocos.BlocoCDadosBd.SpedRegC100NFCe(codigoEmpresa, dataInicial, dataFinal, TipoTributacaoEmpresa.Normal);

            return items.Where(x => x.Status == "F").ToList();
        }


        /// <summary>
        /// Entry note items from the SpedFiscal query with regime Normal and false as the last
        /// argument; aliquotaPis and aliquotaCofins are not passed on.
        /// </summary>
        public static List<NFBaseItens> SpedRegC170NFEntradaCompraItens(int codEmpresa,
                                                                        DateTime dataInicial,
                                                                        DateTime dataFinal, 
                                                                        decimal aliquotaPis, 
                                                                        decimal aliquotaCofins)
        {
            var itensRetorno = new List<NFBaseItens>();

            itensRetorno = Classes.SpedFiscal.Blocos.BlocoCDadosBd.SpedRegC170NFEntradaCompraItens(codEmpresa, dataInicial, dataFinal, TipoTributacaoEmpresa.Normal, false);

            // Rewrites each CST as a zero-padded three-digit number, so "10" becomes "010" and "0"
            // becomes "000".
            itensRetorno.ForEach(l => l.CST = l.CST.ToInt32().ToString("000"));

            return itensRetorno;
        }

        /// <summary>
        /// One row per item of the finalized exit notes issued in the period, with the ICMS, PIS
        /// and COFINS columns worked out in SQL from the CFOP, the nature of operation, the note
        /// type and the product's PisCofins flag.
        /// </summary>
        public static List<NFBaseItens> SpedRegC170NFe(int codigoEmpresa,
                                                        DateTime dataInicial,
                                                        DateTime dataFinal, 
                                                        decimal aliquotaPis, 
                                                        decimal aliquotaCofins)
        {
            var sql = new StringBuilder();

            sql.Append("Select NI.NumLanc,NC.NumNF,NI.SeqItem, ");

            sql.Append("CP.CodBarra Codigo,");
            
            sql.Append("NI.CFOP,NI.Quantidade,CP.EmbVendaTipo UnidadeVenda, ");
            sql.Append("NI.TotalItem, ");
            // Items with CFOP 1403 or 2403 report an ICMS base and value of 0 and CstIcms '010';
            // every other CFOP keeps the stored ICMS amounts and gets '000'.
            sql.Append("Case ");
            sql.Append("  when NI.CFOP IN('1403','2403') Then 0 ");
            sql.Append("  Else NI.ValorBCIcms ");
            sql.Append("End ValorBCIcms, ");
            sql.Append("NI.AliquotaIcms, ");
            sql.Append("Case ");
            sql.Append("  when NI.CFOP IN('1403','2403') Then 0 ");
            sql.Append("  Else NI.ValorIcms ");
            sql.Append("End ValorIcms, ");
            sql.Append("NI.ValorBCSubstTrib,NI.AliquotaIcmsSubstTrib, ");
            sql.Append("NI.ValorIcmsSubstTrib,NI.IpiBaseCalculo,NI.IPIAliquota,NI.IpiValor, ");
            sql.Append("case ");
            sql.Append("  when NI.CFOP Not IN('1403','2403') Then '000' ");
            sql.Append("  when NI.CFOP IN('1403','2403') Then '010' ");
            sql.Append("End CstIcms, ");
            // The branches are tested in order: CodNatOper 2, 6 or 7 gives '49' whatever the
            // product flag is; otherwise the PisCofins flag ('S'/'N') and TipoNF (0/1) pick '50',
            // '70', '01' or '07'.
            sql.Append("Case ");
            sql.Append("  When NC.CodNatOper in(2,6,7) Then '49' ");
            sql.Append("  When CP.PisCofins = 'S' And NC.TipoNF = 0 Then '50' ");
            sql.Append("  When CP.PisCofins = 'N' And NC.TipoNF = 0 Then '70' ");
            sql.Append("  When CP.PisCofins = 'S' And NC.TipoNF = 1 Then '01' ");
            sql.Append("  When CP.PisCofins = 'N' And NC.TipoNF = 1 Then '07' ");
            sql.Append("End PisCST, ");
            sql.Append("Case ");
            sql.Append("  When NC.CodNatOper in(2,6,7) Then 0 ");
            sql.Append("  When CP.PisCofins = 'S' Then NI.TotalItem ");
            sql.Append("  Else 0 ");
            sql.Append("End PisBaseCalculo, ");
            // @aliquotaPis is already a fraction here: a 1.65 rate is bound as 0.0165, so a
            // TotalItem of 200.00 gives 3.30 after the cast to Numeric(18,2).
            sql.Append("Case ");
            sql.Append("  When NC.CodNatOper in(2,6,7) Then 0 ");
            sql.Append("  When CP.PisCofins = 'S' Then Cast((@aliquotaPis * NI.TotalItem)as Numeric(18,2)) ");
            sql.Append("  Else 0 ");
            sql.Append("End PisValor, ");

            // The COFINS columns repeat the PIS rules exactly, so CofinsCST always equals PisCST
            // and only the rate differs.
            sql.Append("Case ");
            sql.Append("  When NC.CodNatOper in(2,6,7) Then '49' ");
            sql.Append("  When CP.PisCofins = 'S' And NC.TipoNF = 0 Then '50' ");
            sql.Append("  When CP.PisCofins = 'N' And NC.TipoNF = 0 Then '70' ");
            sql.Append("  When CP.PisCofins = 'S' And NC.TipoNF = 1 Then '01' ");
            sql.Append("  When CP.PisCofins = 'N' And NC.TipoNF = 1 Then '07' ");
            sql.Append("End CofinsCST, ");

            sql.Append("Case ");
            sql.Append("  When NC.CodNatOper in(2,6,7) Then 0 ");
            sql.Append("  When CP.PisCofins = 'S' Then NI.TotalItem ");
            sql.Append("  Else 0 ");
            sql.Append("End CofinsBaseCalculo, ");
            sql.Append("Case ");
            sql.Append("  When NC.CodNatOper in(2,6,7) Then 0 ");
            sql.Append("  When CP.PisCofins = 'S' Then Cast((@aliquotaCofins * NI.TotalItem)as Numeric(18,2)) ");
            sql.Append("  Else 0  ");
            sql.Append("End CofinsValor,  ");
            sql.Append("NI.CodProduto,cast(NC.TipoNF as varchar(10))TipoOperacao,");
            sql.Append("NC.CodNatOper,NC.ChaveNFe,NC.CodSituacaoNF  ");

            // Items are matched to headers on NumLanc, CodEmpresa and ChaveNFe; only headers with
            // Status 'F' are read, and BETWEEN includes both the start and the end date.
            sql.Append("From NfSaidaItens NI ");
            sql.Append("Inner Join NfSaidaCab NC ");
            sql.Append("On NI.NumLanc = NC.NumLanc ");
            sql.Append("And NI.CodEmpresa = NC.CodEmpresa ");
            sql.Append("And NI.ChaveNFe = NC.ChaveNFe ");
            sql.Append("Inner Join Produto CP ");
            sql.Append("ON NI.CodProduto = CP.CodProduto ");
            sql.Append("Where NC.Status = 'F' ");
            sql.Append("And NC.CodEmpresa = @codigoEmpresa ");
            sql.Append("And NC.DataEmissao Between @dataInicial And @dataFinal ");
            sql.Append("Order by NC.NumLanc ");

            var comando = DAL.ObjectCommand();
            comando.CommandText = sql.ToString();
            comando.Parameters.Add(DAL.ObjectParameter("@codigoEmpresa",codigoEmpresa));
            comando.Parameters.Add(DAL.ObjectParameter("@dataInicial", dataInicial));
            comando.Parameters.Add(DAL.ObjectParameter("@dataFinal", dataFinal));
            // Rates are bound as fractions (percentage / 100) because the CASE expressions
            // multiply them straight into TotalItem.
            comando.Parameters.Add(DAL.ObjectParameter("@aliquotaPis", aliquotaPis / 100));
            comando.Parameters.Add(DAL.ObjectParameter("@aliquotaCofins", aliquotaCofins / 100));

            var itens = new List<NFBaseItens>();
            using (var dr = DAL.GetDataReader(comando))
            {
                while (dr.Read())
                {
                    // Reads columns 0 to 28 by position in SELECT order; CstIcms lands in CST, SQL
                    // decimals become float, and PisAliquota and CofinsAliquota carry the
                    // undivided percentage only when that CST is "50" or "01", else 0.
                    NFBaseItens item = new NFSaidaItens
                    {
                        NumLanc = dr.GetInt64(0),
                        NumNF = dr.GetString(1),
                        SeqItem = dr.GetInt32(2),
                        CodBarra = dr.GetString(3),
                        CFOP    = dr.GetString(4),
                        Quantidade  = (float)dr.GetDecimal(5),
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
                        PisCST = dr.GetString(18),
                        PisBaseCalculo = (float)dr.GetDecimal(19),
                        PisValor = (float)dr.GetDecimal(20),
                        PisAliquota = (dr.GetString(18) == "50"  || dr.GetString(18) == "01" ) ? (float)aliquotaPis : 0,
                        CofinsCST = dr.GetString(21),
                        CofinsBaseCalculo = (float)dr.GetDecimal(22),
                        CofinsValor       = (float)dr.GetDecimal(23),

                        CofinsAliquota = (dr.GetString(21) == "50" || dr.GetString(21) == "01") ? (float)aliquotaCofins : 0,
                        CodProduto = dr.GetInt32(24),
                        TipoOperacao = dr.GetString(25),
                        CodNatOper = dr.GetInt32(26),
                        ChaveNFE = dr.GetString(27),
                        CodSituacaoNF = dr.GetString(28),

                    };
                    itens.Add(item);
                }
            }
            return itens;
        }

        #region Sped Contri NFCe

        /// <summary>
        /// NFC-e items per note, CFOP and PIS/COFINS CST for the period: the SQL returns one row
        /// per group, and the rows are then merged again in memory.
        /// </summary>
        public static List<NFSaidaItens> SpedRegC175NFCe(int codigoEmpresa,
                                                            DateTime dataInicial,
                                                            DateTime dataFinal,
                                                            decimal aliquotaPis,
                                                            decimal aliquotaCofins)
        {
            var sql = new StringBuilder();

            sql.Append("Select ");
            sql.Append("NC.NumLanc,NC.NumNF,NC.ChaveNFe,");
            // Passing true selects the fragment that takes the CST stored on each item; because
            // its CASE expressions read CP.PisCofins, NI.PISCST and NI.COFINSCST outside an
            // aggregate, the GROUP BY below must list all three.
            sql.Append(StringSqlBaseReg175e181e185NFCe(true));
            sql.Append("Group By ");
            sql.Append("NC.NumLanc,NC.NumNF,NC.ChaveNFe, ");
            sql.Append("NI.CFOP,CP.PisCofins, NI.PISCST, NI.COFINSCST ");
            sql.Append("                  ");
            //Somente para preencher os itens Diversos onde não entra no select do count
            sql.Append("Union All ");
            // This branch must return the same 11 columns in the same order as the first SELECT
            // for UNION ALL to work; it does not join Produto, sets both CSTs to '07' and sets
            // every base and value to 0.00.
            sql.Append("Select ");
            sql.Append("NC.NumLanc,NC.NumNF,NC.ChaveNFe,");
            sql.Append("NI.CFOP, ");
            sql.Append("Sum(NI.TotalItem) TotalItem, ");
            sql.Append("'07' AS PisCST, ");
            sql.Append("0.00 PisBaseCalculo, ");
            sql.Append("0.00 PisValor, ");
            sql.Append("'07' AS CofinsCST, ");
            sql.Append("0.00 CofinsBaseCalculo, ");
            sql.Append("0.00 CofinsValor  ");
            sql.Append("From Caixa..NFCeItens NI ");
            sql.Append("Inner Join Caixa..NFCeCab NC ");
            sql.Append("On NI.NumLanc = NC.NumLanc ");
            sql.Append("And NI.CodEmpresa = NC.CodEmpresa ");
            sql.Append("And NI.NumNF = NC.NumNF ");
            sql.Append("Where NC.Status = 'F' ");
            sql.Append("And NC.CodEmpresa = @codigoEmpresa ");
            sql.Append("And NC.DataEmissao Between @dataInicial And @dataFinal ");
            // Besides Status 'F', NFC-e headers with StatusNFCe 'A' are left out; the shared
            // fragment applies the same filter to the first branch.
            sql.Append("And NC.StatusNFCe <> 'A' ");
            sql.Append("And NI.CodProduto = -1 ");
            sql.Append("Group By ");
            sql.Append("NC.NumLanc,NC.NumNF, ");
            sql.Append("NC.ChaveNFe,NI.CFOP ,NI.PISCST ");

            var comando = DAL.ObjectCommand();
            comando.CommandText = sql.ToString();
            comando.Parameters.Add(DAL.ObjectParameter("@codigoEmpresa", codigoEmpresa));
            comando.Parameters.Add(DAL.ObjectParameter("@dataInicial", dataInicial));
            comando.Parameters.Add(DAL.ObjectParameter("@dataFinal", dataFinal));
            comando.Parameters.Add(DAL.ObjectParameter("@aliquotaPis", aliquotaPis / 100));
            comando.Parameters.Add(DAL.ObjectParameter("@aliquotaCofins", aliquotaCofins / 100));

            var intens = new List<NFBaseItens>();
            using (var dr = DAL.GetDataReader(comando))
            {
                while (dr.Read())
                {
                    // Columns 0 to 10 in UNION order; a rate is stored only when its CST is "01",
                    // so rows with '07' from either branch get a rate of 0.
                    NFBaseItens item = new NFSaidaItens()
                    {
                        NumLanc = dr.GetInt64(0),
                        NumNF = dr.GetString(1),
                        ChaveNFE = dr.GetString(2),
                        CFOP = dr.GetString(3),
                        TotalItem = (float) dr.GetDecimal(4),
                        PisCST = dr.GetString(5),
                        PisBaseCalculo = (float) dr.GetDecimal(6),
                        PisValor = (float) dr.GetDecimal(7),
                        PisAliquota = dr.GetString(5) == "01" ? (float) aliquotaPis : 0,
                        CofinsCST = dr.GetString(8),
                        CofinsBaseCalculo = (float) dr.GetDecimal(9),
                        CofinsValor = (float) dr.GetDecimal(10),
                        CofinsAliquota = dr.GetString(8) == "01" ? (float) aliquotaCofins : 0
                    };
                    intens.Add(item);
                }
            }

            //Pega os cfops geral para os itens diversos porem guarda com o pis e cofins zerado onde não entra no group
            var cfopsContri = (from NFBaseItens it in intens
                               group it by new
                               {
                                   it.NumLanc,
                                   it.NumNF,
                                   it.ChaveNFE,
                                   it.CFOP,
                                   it.PisCST,
                                   it.PisAliquota,
                                   it.CofinsCST,
                                   it.CofinsAliquota
                               }
                    into x
                               select new NFSaidaItens
                               {
                                   NumLanc = x.Key.NumLanc,
                                   NumNF = x.Key.NumNF,
                                   ChaveNFE = x.Key.ChaveNFE,
                                   CFOP = x.Key.CFOP,
                                   TotalItem = x.Sum(l => l.TotalItem),
                                   PisCST = x.Key.PisCST,
                                   PisBaseCalculo = x.Sum(l => l.PisBaseCalculo),
                                   PisValor = x.Sum(l => l.PisValor),
                                   PisAliquota = x.Key.PisAliquota,
                                   CofinsCST = x.Key.CofinsCST,
                                   CofinsBaseCalculo = x.Sum(l => l.CofinsBaseCalculo),
                                   CofinsValor = x.Sum(l => l.CofinsValor),
                                   CofinsAliquota = x.Key.CofinsAliquota
                               }).ToList();
            return cfopsContri;
        }

        /// <summary>
        /// Total NFC-e sales per product and NCM over the finalized, non-'A' NFC-e in the period,
        /// with no tax columns.
        /// </summary>
        public static List<NFBaseItens> SpedRegC180NFCe(int codigoEmpresa,
                                                          DateTime dataInicial,
                                                          DateTime dataFinal)
        {
            var sql = new StringBuilder();

            sql.Append("Select ");
            sql.Append("NI.CodProduto, ");
            sql.Append("CP.CodNCM, ");
            sql.Append("Sum(NI.TotalItem) TotalItem ");
            sql.Append("From Caixa..NFCeItens NI ");
            sql.Append("Inner Join Caixa..NFCeCab NC ");
            sql.Append("On NI.NumLanc = NC.NumLanc ");
            sql.Append("And NI.CodEmpresa = NC.CodEmpresa ");
            sql.Append("And NI.NumNF = NC.NumNF ");
            sql.Append("Inner Join Produto CP ");
            sql.Append("ON NI.CodProduto = CP.CodProduto ");
            sql.Append("Where NC.Status = 'F' ");
            sql.Append("And NC.CodEmpresa = @codigoEmpresa ");
            sql.Append("And NC.DataEmissao Between @dataInicial And @dataFinal ");
            sql.Append("And NC.StatusNFCe <> 'A' ");
            // Grouping on CodNCM as well as CodProduto lets it appear in the SELECT; each product
            // has one Produto row through the join, so this yields one row per product.
            sql.Append("Group By ");
            sql.Append("NI.CodProduto,CP.CodNCM ");

            var comando = DAL.ObjectCommand();
            comando.CommandText = sql.ToString();
            comando.Parameters.Add(DAL.ObjectParameter("@codigoEmpresa", codigoEmpresa));
            comando.Parameters.Add(DAL.ObjectParameter("@dataInicial", dataInicial));
            comando.Parameters.Add(DAL.ObjectParameter("@dataFinal", dataFinal));

            var intens = new List<NFBaseItens>();
            using (var dr = DAL.GetDataReader(comando))
            {
                while (dr.Read())
                {
                    NFBaseItens item = new NFSaidaItens
                    {
                        CodProduto = dr.GetInt32(0),
                        CodNCM = dr.GetString(1),
                        TotalItem = (float)dr.GetDecimal(2)
                    };
                    intens.Add(item);
                }
            }
            return intens;
        }
        
        /// <summary>
        /// Builds the shared middle of the NFC-e queries, from NI.CFOP through the WHERE clause; it
        /// has no SELECT keyword and no GROUP BY, so the caller must put columns before it and a
        /// GROUP BY after it.
        /// </summary>
        private static string StringSqlBaseReg175e181e185NFCe(bool reg175 = false)
        {
            var sql = new StringBuilder();

            sql.Append("NI.CFOP, ");

            // Default form: the CST comes only from the product flag ('S' gives '01', 'N' gives
            // '07'), and base and value are filled only for 'S'; a base of 1000.00 at 0.0165 gives
            // 16.50.
            if (!reg175)
            {
                sql.Append("Sum(NI.TotalItem) TotalItem, ");
                sql.Append("Case ");
                sql.Append("  When CP.PisCofins = 'S' Then '01' ");
                sql.Append("  When CP.PisCofins = 'N' Then '07' ");
                sql.Append("End PisCST, ");
                sql.Append("Case ");
                sql.Append("  When CP.PisCofins = 'S' Then Sum(NI.TotalItem) ");
                sql.Append("  Else 0 ");
                sql.Append("End PisBaseCalculo, ");
                sql.Append("Case ");
                sql.Append("  When CP.PisCofins = 'S' Then Cast((@aliquotaPis * Sum(NI.TotalItem))as Numeric(18,2)) ");
                sql.Append("  Else 0 ");
                sql.Append("End PisValor, ");
                sql.Append("Case ");
                sql.Append("  When CP.PisCofins = 'S' Then '01' ");
                sql.Append("  When CP.PisCofins = 'N' Then '07' ");
                sql.Append("End CofinsCST, ");

                sql.Append("Case ");
                sql.Append("  When CP.PisCofins = 'S' Then Sum(NI.TotalItem) ");
                sql.Append("  Else 0 ");
                sql.Append("End CofinsBaseCalculo, ");
                sql.Append("Case ");
                sql.Append("  When CP.PisCofins = 'S' Then Cast((@aliquotaCofins * Sum(NI.TotalItem))as Numeric(18,2)) ");
                sql.Append("  Else 0  ");
                sql.Append("End CofinsValor  ");
            }
            // Register 175 form: for 'S' products the CST stored on the item is used and the base
            // and value are filled only when that CST is '01'; 'N' products still get '07' and
            // zeros.
            if (reg175)
            {
                sql.Append(@" Sum(NI.TotalItem) TotalItem, 
                            Case   When CP.PisCofins = 'S' Then ni.PisCst   When CP.PisCofins = 'N' Then '07' End PisCST, 
                            Case   When CP.PisCofins = 'S' And ni.PisCst = '01' Then Sum(NI.TotalItem)   Else 0 End PisBaseCalculo, 
                            Case   When CP.PisCofins = 'S' And ni.PisCst = '01' Then Cast((@aliquotaPis * Sum(NI.TotalItem))as Numeric(18,2))   Else 0 End PisValor, Case   When CP.PisCofins = 'S' Then ni.CofinsCst   When CP.PisCofins = 'N' Then '07' End CofinsCST, 
                            Case   When CP.PisCofins = 'S' And ni.CofinsCst = '01' Then Sum(NI.TotalItem)   Else 0 End CofinsBaseCalculo, 
                            Case   When CP.PisCofins = 'S' And ni.CofinsCst = '01' Then Cast((@aliquotaCofins * Sum(NI.TotalItem))as Numeric(18,2))   Else 0  End CofinsValor ");
            }
            // Both forms emit the same eight columns in the same order (CFOP, TotalItem, then CST,
            // base and value for PIS and then for COFINS), which is what the callers' reader
            // indexes assume.
            sql.Append("From Caixa..NFCeItens NI ");
            sql.Append("Inner Join Caixa..NFCeCab NC ");
            sql.Append("On NI.NumLanc = NC.NumLanc ");
            sql.Append("And NI.CodEmpresa = NC.CodEmpresa ");
            sql.Append("And NI.NumNF = NC.NumNF ");
            sql.Append("Inner Join Produto CP ");
            sql.Append("ON NI.CodProduto = CP.CodProduto ");
            sql.Append("Where NC.Status = 'F' ");
            sql.Append("And NC.CodEmpresa = @codigoEmpresa ");
            sql.Append("And NC.DataEmissao Between @dataInicial And @dataFinal ");
            sql.Append("And NC.StatusNFCe <> 'A' ");
            return sql.ToString();
        }

        #endregion

        /// <summary>
        /// NFC-e totals per product, CFOP and product flag, with PIS/COFINS worked out by the
        /// default form of the shared fragment.
        /// </summary>
        public static List<NFBaseItens> SpedRegC181eC185NFCe(int codigoEmpresa,
                                                             DateTime dataInicial,
                                                             DateTime dataFinal,
                                                             decimal aliquotaPis,
                                                             decimal aliquotaCofins)
        {
            var sql = new StringBuilder();

            sql.Append("Select ");
            sql.Append("NI.CodProduto, ");
            sql.Append(StringSqlBaseReg175e181e185NFCe());
            // CP.PisCofins has to be grouped because the CASE expressions in the fragment read it
            // outside an aggregate; CodProduto and CFOP set the row granularity.
            sql.Append("Group By ");
            sql.Append("NI.CFOP,CP.PisCofins,NI.CodProduto ");

            var comando = DAL.ObjectCommand();
            comando.CommandText = sql.ToString();
            comando.Parameters.Add(DAL.ObjectParameter("@codigoEmpresa", codigoEmpresa));
            comando.Parameters.Add(DAL.ObjectParameter("@dataInicial", dataInicial));
            comando.Parameters.Add(DAL.ObjectParameter("@dataFinal", dataFinal));
            comando.Parameters.Add(DAL.ObjectParameter("@aliquotaPis", aliquotaPis / 100));
            comando.Parameters.Add(DAL.ObjectParameter("@aliquotaCofins", aliquotaCofins / 100));

            var intens = new List<NFBaseItens>();
            using (var dr = DAL.GetDataReader(comando))
            {
                while (dr.Read())
                {
                    // Columns 0 to 8: CodProduto first, then the eight fragment columns; a rate is
                    // stored only when its CST is "01".
                    NFBaseItens item = new NFSaidaItens
                    {
                        CodProduto = dr.GetInt32(0),
                        CFOP = dr.GetString(1),
                        TotalItem = (float)dr.GetDecimal(2),
                        PisCST = dr.GetString(3),
                        PisBaseCalculo = (float)dr.GetDecimal(4),
                        PisValor = (float)dr.GetDecimal(5),
                        PisAliquota = dr.GetString(3) == "01" ? (float)aliquotaPis : 0,
                        CofinsCST = dr.GetString(6),
                        CofinsBaseCalculo = (float)dr.GetDecimal(7),
                        CofinsValor = (float)dr.GetDecimal(8),
                        CofinsAliquota = dr.GetString(6) == "01" ? (float)aliquotaCofins : 0
                    };
                    intens.Add(item);
                }
            }
            return intens;
        }

        /// <summary>
        /// Fiscal coupon totals from Caixa..CupomFiscal per product, PIS/COFINS CST and CFOP for
        /// the period, skipping NFC-e series and terminals whose number starts with the padded
        /// company code.
        /// </summary>
        public static List<Cat52RegE15> SpedRegC491E495(int codEmpresa,
                                                         DateTime dataInicial,
                                                         DateTime dataFinal,
                                                         decimal aliquotaPis,
                                                         decimal aliquotaCofins)
        {
            var sql = new StringBuilder();
            sql.Append("Select ");
            sql.Append("cast(CP.CodProduto_Cf as bigint) CodProduto,");
            sql.Append("Sum(CP.PrecoTotal_Cf) ValorLiquido, ");
            sql.Append("Case ");
            sql.Append("    When PR.PisCofins = 'S' then '01' ");
            sql.Append("    else '07' ");
            sql.Append("End CstPisCofins, ");
            sql.Append("Case ");
            sql.Append("    When PR.PisCofins = 'S' then Sum(CP.PrecoTotal_Cf) ");
            sql.Append("    else 0 ");
            sql.Append("End BasePisCofins,");
            sql.Append("Case ");
            // The CFOP is derived rather than read: Tributacao_Cf 'T' gives '5102', anything else
            // gives '5405'.
            sql.Append("    When CP.Tributacao_Cf = 'T' then '5102' ");
            sql.Append("    else '5405' ");
            sql.Append("End CFOP, ");
            sql.Append("PR.PisCofins ");
            sql.Append("From Caixa..CupomFiscal CP  ");
            sql.Append("Inner Join Caixa..Config_Terminal CT  ");
            sql.Append("On CP.CodEmpresa_cf = CT.CodEmpresa_cft ");
            sql.Append("And CP.NroECF_cf = CT.NroEcf_cft ");
            sql.Append("Inner Join SoldarenNew..Produto PR ");
            sql.Append("On CP.CodProduto_Cf = PR.CodProduto ");
            sql.Append("Where CP.CodEmpresa_cf = @codEmpresa ");
            sql.Append("And CP.NroECF_cf NOT LIKE 'NFCE%' ");
            // The company code is padded on the right to seven characters, so company 12 leaves
            // out terminals whose first seven characters are "1200000".
            sql.Append("And Left(NroECF_cf,7) <> '" + codEmpresa.ToString().PadRight(7, '0') + "' ");
            sql.Append("And CP.DataHora_Cf Between  @dataInicial And @dataFinal ");
            sql.Append("And CP.Status_Cf = 'F' ");
            sql.Append("group By  ");
            sql.Append("cast(CP.CodProduto_Cf as bigint), ");


            // SQL Server does not allow SELECT aliases in GROUP BY, so each CASE expression is
            // written out again here.
            sql.Append("Case ");
            sql.Append("    When PR.PisCofins = 'S' then '01' ");
            sql.Append("    else '07' ");
            sql.Append("End, ");
            sql.Append("Case ");
            sql.Append("    When PR.PisCofins = 'S' then '01' ");
            sql.Append("    else '07' ");
            sql.Append("End,");
            sql.Append("Case ");
            sql.Append("    When CP.Tributacao_Cf = 'T' then '5102' ");
            sql.Append("    else '5405' ");
            sql.Append("End, ");
            sql.Append("PR.PisCofins ");
            sql.Append("Order by ");
            sql.Append("cast(CP.CodProduto_Cf as bigint) ");

            var comando = DAL.ObjectCommand();
            comando.CommandText = sql.ToString();
            comando.Parameters.Add(DAL.ObjectParameter("@codEmpresa", codEmpresa));
            comando.Parameters.Add(DAL.ObjectParameter("@dataInicial", dataInicial));
            comando.Parameters.Add(DAL.ObjectParameter("@dataFinal", dataFinal));

            var lista = new List<Cat52RegE15>();

            using (var dr = DAL.GetDataReader(comando))
            {
                while (dr.Read())
                {
                    // Column 2 fills both CSTs and column 3 both bases; the rates and values use
                    // the BlocoParametrizacao percentages, not the method arguments, so a base of
                    // 100.00 at 7.6 gives a ValorCofins of 7.60, and a base of 0 gives rate 0.
                    lista.Add(new Cat52RegE15
                    {
                        CodProduto = dr.GetInt64(0),
                        ValorLiquido = dr.GetDecimal(1),
                        CstPis = dr.GetString(2),
                        PisBaseCalculo = dr.GetDecimal(3),
                        CstCofins = dr.GetString(2),
                        CofinsBaseCalculo = dr.GetDecimal(3),
                        CFOP = dr.GetString(4),
                        AliquotaPis = dr.GetDecimal(3) > 0 ? Classes.SpedContrib.Blocos.BlocoParametrizacao.AliquotaPis : 0,
                        ValorPis = (dr.GetDecimal(3) * (Classes.SpedContrib.Blocos.BlocoParametrizacao.AliquotaPis / 100)).RoundDecimal(2),
                        AliquotaCofins = dr.GetDecimal(3) > 0 ? Classes.SpedContrib.Blocos.BlocoParametrizacao.AliquotaCofins : 0,
                        ValorCofins = (dr.GetDecimal(3) * (Classes.SpedContrib.Blocos.BlocoParametrizacao.AliquotaCofins / 100)).RoundDecimal(2),
                    });
                }
            }
            // The reader is already closed by the using block, so the command can be disposed
            // before the list is returned.
            comando.Dispose();
            return lista;
        }

        /// <summary>
        /// Settled ('B') payables of the company in the period that are booked to the energy cost
        /// center, with the supplier's document, date, entry number and total.
        /// </summary>
        public static List<ContasAPagar> SpedRegC500(int codEmpresa,
                                                        DateTime dataInicial,
                                                        DateTime dataFinal,
                                                        decimal aliquotaPis,
                                                        decimal aliquotaCofins)
        {
            var centroCustoEnergiaStr = ConfiguracaoGeral.CENTROCUSTOENERGIA;
            // An empty CENTROCUSTOENERGIA setting becomes cost center 0; a non-numeric value makes
            // Convert.ToInt32 throw a FormatException before any query runs.
            var centroCustoEnergiaInt = centroCustoEnergiaStr != string.Empty ? Convert.ToInt32(centroCustoEnergiaStr) : 0;

            var sql = new StringBuilder();

            sql.Append("Select  ");
            sql.Append("PE.Cpf CnpjCpf, ");
            sql.Append("CP.DataLancamento, ");
            sql.Append("CP.NumeroLanc, ");
            sql.Append("CP.ValorTotal ");
            sql.Append("From ContasAPagar CP ");
            sql.Append("Inner Join Pessoa PE ");
            sql.Append("On CP.CodFornecedor = PE.CodPessoa ");
            sql.Append("Where CP.Status = 'B' ");
            sql.Append("And CP.CentroCusto = @centroCustoEnergia ");
            sql.Append("And CP.CodEmpresa = @codEmpresa ");
            sql.Append("And CP.DataLancamento between @dataInicial And @dataFinal ");

            using (var comando = DAL.ObjectCommand())
            {

                comando.CommandText = sql.ToString();
                comando.Parameters.Add(DAL.ObjectParameter("@centroCustoEnergia", centroCustoEnergiaInt));
                comando.Parameters.Add(DAL.ObjectParameter("@codEmpresa", codEmpresa));
                comando.Parameters.Add(DAL.ObjectParameter("@dataInicial", dataInicial));
                comando.Parameters.Add(DAL.ObjectParameter("@dataFinal", dataFinal));

                // Gerenciador.ListT turns the command's result into the list; the using block
                // disposes the command after ListT returns.
                return Gerenciador.ListT<ContasAPagar>(comando);
            }
        }
    }
}
