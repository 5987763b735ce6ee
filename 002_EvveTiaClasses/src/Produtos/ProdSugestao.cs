/*
 * Loads purchase-suggestion rows for one or more stores. A public search builds a T-SQL batch as a
 * string, runs it through CommandSql and passes the reader to MontaListaGeral, which turns each
 * distinct product into a ProdSugestao with its nested product, price and stock objects.
 * MontaSelectPedido takes the monthly average from stored movement history, while
 * MontaSelectPedidoPeriodo computes it from sales in a date window. Either can append
 * MontaSelectZero's low-stock rows with UNION ALL. The SQL column order must match the ordinal
 * reads in MontaListaGeral, and the final ORDER BY is what lets the loader keep one row per
 * product.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Config;

namespace EvveTia.Classes.Produtos
{
    /// <summary>
    /// One suggestion line per store and product: the ProdLoja data plus nested product, price,
    /// stock and manufacturer objects filled from a single result row.
    /// </summary>
    public class ProdSugestao : ProdLoja
    {
        /// <summary>
        /// Creates the nested objects up front so MontaListaGeral can assign their properties
        /// directly without null checks.
        /// </summary>
        public ProdSugestao()
        {
            BProduto = new Produto();
            BProdPreco = new ProdPreco();
            BEstoque = new ProdEstoque();
            BProdFabricante = new ProdFabricante();
        }
        public List<HistoricoProduto.MovimentacoesProd> HistMov { get; set; }
        public List<HistoricoProduto.Alteracao> HistAlter { get; set; }
        public List<HistoricoProduto.MovMensal> Movimetacao { get; set; }
        public ProdEstoque BEstoque { get; set; }
        public ProdPreco BProdPreco { get; set; }
        public ProdFabricante BProdFabricante { get; set; }
        public int QuantPend { get; set; }
        public DateTime DataUltimaEntr { get; set; }
        public DateTime DataUltimaSai { get; set; }
        public Produto BProduto { get; set; }
        public int CodLinha { get; set; }
        public int Sugestao { get; set; }
        public DateTime DataRecon { get; set; }
        public int Pagina { get; set; }
        public int TipoPed { get; set; }
        public int Marcacao { get; set; }
        /// <summary>
        /// MontaListaGeral stores the manufacturer name in BProduto.NomeFabricante, not in
        /// BProdFabricante, so this reads whatever the BProdFabricante object holds.
        /// </summary>
        public string Fabricante => BProdFabricante.NomeFantasia;
        /// <summary>
        /// Cost times suggested quantity. For example, PrecoCusto 2.5 and Sugestao 4 give 10.
        /// </summary>
        public decimal PrecoTotalItem => (BProdPreco.PrecoCusto * Sugestao).ToDecimal();
        /// <summary>
        /// Uses the stored monthly movement history for the average. On any exception the error is
        /// logged and ProdP is null, so callers can tell a failure (null) from a search with no
        /// rows (empty list).
        /// </summary>
        public static void BuscarProdSugestao(List<int> NumLojas, bool ConsideraZero, string Condicional,
            bool[] Parametros, out List<ProdSugestao> ProdP)
        {
            try
            {
                // A null Condicional throws inside MontaSelectPedido and ends up in the catch
                // below.
                ProdP = MontaListaGeral(CommandSql.Select(MontaSelectPedido(NumLojas, ConsideraZero, Parametros,
                    Condicional)).GetDataReader());
                // Forces a collection after the possibly large list is built.
                GC.Collect();

            }
            catch (Exception ex)
            {
                Erros.ValidaErro(ex, "ProdutoBase - BuscarProdSugestao");
                ProdP = null;
            }
        }

        /// <summary>
        /// Same as BuscarProdSugestao, but the average comes from sales between DataIni and
        /// DataFim. Only products with sales in that window appear in the main branch.
        /// </summary>
        public static void BuscarProdSugestaoDemPer(List<int> NumLojas, bool ConsideraZero, string Condicional,
            bool[] Parametros, DateTime DataIni, DateTime DataFim, out List<ProdSugestao> ProdP)
        {
            try
            {
                ProdP = MontaListaGeral(CommandSql.Select(MontaSelectPedidoPeriodo(NumLojas, ConsideraZero, Parametros
                    , Condicional, DataIni, DataFim)).GetDataReader());

                GC.Collect();

            }
            catch (Exception ex)
            {
                Erros.ValidaErro(ex, "ProdutoBase - BuscarProdSugestaoDemPer");
                ProdP = null;
            }
        }

        /// <summary>
        /// Maps rows by column position, 0 to 20, in the order the SELECT lists produce them. Rows
        /// arrive sorted by store, product and TipoPed descending, so only the first row of each
        /// run with the same product code is kept. When a zero-stock row exists, that first row is
        /// the TipoPed 3 row.
        /// </summary>
        private static List<ProdSugestao> MontaListaGeral(IDataReader dataReader)
        {
            var ProdPedido = new List<ProdSugestao>();
            // Only column 1, the product code, is compared here; the store code is not part of the
            // check.
            int codAtual = 0;
            while (dataReader.Read())
            {
                try
                {
                    // Skips later rows of the same product, for example the TipoPed 1 row that
                    // follows a TipoPed 3 row.
                    if (codAtual == Convert.ToInt32(dataReader[1]))
                        continue;
                    var temp = new ProdSugestao
                    {
                        CodEmpresa = Convert.ToInt32(dataReader[0]),
                        CodProduto = Convert.ToInt32(dataReader[1])
                    };

                    // Set before the remaining conversions, so a row that fails later still marks
                    // its product as seen, and further rows of that product are skipped.
                    codAtual = temp.CodProduto;
                    temp.CodLinha = Convert.ToInt32(dataReader[2]);
                    temp.BProduto.EmbCompraQtd = Convert.ToInt32(dataReader[3]);
                    temp.Classe = Convert.ToString(dataReader[4]);
                    temp.Demanda = Convert.ToInt32(dataReader[5]);
                    temp.BEstoque.Quantidade = Convert.ToInt32(dataReader[6]);
                    // Prices come from SQL as decimals and are stored as float by the ToFloat
                    // extension.
                    temp.BProdPreco.PrecoCusto = Convert.ToDecimal(dataReader[7]).ToFloat();
                    temp.BProdPreco.PrecoVenda = Convert.ToDecimal(dataReader[8]).ToFloat();
                    temp.BProdPreco.PrecoMaximo = Convert.ToDecimal(dataReader[9]).ToFloat();
                    temp.CodSecao = Convert.ToString(dataReader[10]);
                    temp.BProduto.DescricaoProduto = Convert.ToString(dataReader[11]);
                    // The SQL replaces null dates with a fixed default date, so GetDateTime does
                    // not meet DBNull here.
                    temp.DataUltimaEntr = dataReader.GetDateTime(12);
                    temp.DataUltimaSai = dataReader.GetDateTime(13);
                    temp.DataRecon = dataReader.GetDateTime(14);
                    // TipoPed arrives as the string '1', '2' or '3' and is converted to a number.
                    temp.TipoPed = Convert.ToByte(dataReader[15]);
                    // Prefixing "0" turns a null or empty value into "0", and "12.5" into "012.5".
                    // Any parse failure leaves the price at 0.
                    try { temp.BProdPreco.PrecoFabrica = Convert.ToDecimal("0" + dataReader[16]?.ToString()).ToFloat(); } catch { temp.BProdPreco.PrecoFabrica = 0; }
                    temp.BProduto.DataCadastro = dataReader.GetDateTime(17);
                    temp.BProduto.CodBarra = Convert.ToString(dataReader[18]);
                    temp.DemandaFixa = Convert.ToBoolean(dataReader[19]);
                    // Column 20 holds RazaoSocial in the main branches and the literal
                    // 'FABRICANTE' in rows from MontaSelectZero.
                    temp.BProduto.NomeFabricante = dataReader[20].ToString();
                    // A row whose conversion throws is dropped silently by the catch below and
                    // never reaches the list.
                    ProdPedido.Add(temp);
                }
                catch
                {
                    // ignored
                }
            }
            // The result is empty, not null, when the reader has no usable rows.
            return ProdPedido;
        }

        /// <summary>
        /// Cond is the caller's filter, starting with WHERE. Column names in it are qualified with
        /// their table, and the whole filter is appended to the fixed store and status conditions.
        /// </summary>
        private static string MontaSelectPedido(List<int> Loja, bool ConsideraZero, bool[] Parametros, string Cond)
        {
            // Qualifies the names so they resolve against Produto once the query joins several
            // tables.
            Cond = Cond.Replace("codLinha", $"Produto.CodLinha");
            Cond = Cond.Replace("codFabricante", $"Produto.codFabricante");
            // A missing flag array becomes five false flags, which turns off the history average.
            if (Parametros == null)
                Parametros = new bool[5];
            var PEstoque = "";
            // With lot stock control, quantities are summed per store and product into the table
            // variable @PEST, which is then joined under the ProdEstoque alias. The zero-stock
            // branch uses the same variable, so it must stay in this batch.
            if (Geral.Geral.ContEstoqLote)
                PEstoque = $@"DECLARE @PEST as table(CodEmpresa int,CodProduto int, Quantidade int); " +
                           $"INSERT INTO @PEST SELECT CodEmpresa, CODPRODUTO,SUM(Quantidade) as Quantidade " +
                           $" from DETNEW..ProdEstoque where CodEmpresa in({Loja.ToStringIn()}) GROUP BY CodEmpresa, " +
                           $"CODPRODUTO;  ";

            // SET DATEFORMAT dmy makes the day-first date literals parse correctly. TipoPed is 2
            // when the filter mentions DataRecontagem and 1 otherwise. With Parametros[1] set,
            // Media is the average TotalSaidas since the first of the month six months back;
            // otherwise it is 0. The caller's WHERE becomes AND, a token spelled WHER becomes
            // WHERE, and "AND TipoPed IN(3)" is removed from the inner query.
            var result = PEstoque + $@" SET DATEFORMAT dmy;SELECT * FROM( SELECT ProdLoja.CodEmpresa,"+
                         $@"ProdLoja.CodProduto,Produto.CodLinha,EmbCompraQtd,Classe,"+
                         $"COALESCE(Demanda,0)as Deman,COALESCE(ProdEstoque.Quantidade,0) as Quan,    " +
                         $"COALESCE(ProdPreco.PrecoCusto,0) as PCusto,"+
                         $"COALESCE(ProdPreco.PrecoVenda,0) as Pvenda,COALESCE(ProdPreco.PrecoMaximo,0)as Pmax,"+
                         $"CodSecao,Produto.DescricaoProduto," +
                         $"      COALESCE(ProdLoja.DataUltEntrada,'01/01/2000') as DtUltE," +
                         $"COALESCE(ProdLoja.DataUltSaida,'01/01/2000')as DtUltS,"+
                         $"COALESCE(ProdRevisoes.DataRecontagem,'01/01/2000')as DatRec,"+
                         $"'{(Cond.Contains("DataRecontagem") ? "2" : "1")}' as TipoPed,  " +
                         $"{(Parametros[1] ? $"    (select CAST((SUM(TotalSaidas) / count(*)) as numeric(18,2))" +
                                           $" " + $" from Historico..ProdmovMensal where ProdmovMensal.codempresa" + 
                                           $" = Prodloja.CodEmpresa and ProdmovMensal.CodProduto = ProdLoja.CodProduto and " +
                                           $"Periodo >='{DateTime.Now.AddMonths(-6):01/MM/yyyy}' group by ProdmovMensal.CodEmpresa" +
                                           $",ProdmovMensal.CodProduto )as Media " : " 0 as Media")}"+
                         $",COALESCE(Produto.DataCadastro,'01/01/2000') as DatCad,Produto.CodBarra,DemandaFixa " +
                         $",pf.RazaoSocial"+
                         $"     FROM SoldarenNEW..ProdLoja        " +
                         $"INNER JOIN SoldarenNEW..Produto        " +
                         $"ON Produto.CodProduto = ProdLoja.CodProduto       " +
                         $"LEFT JOIN SoldarenNEW..ProdPreco     ON ProdPreco.CodEmpresa = ProdLoja.CodEmpresa        " +
                         $"AND ProdPreco.CodProduto =ProdLoja.CodProduto       " +
                         $"LEFT JOIN SoldarenNEW..ProdRevisoes        ON ProdRevisoes.CodEmpresa = ProdLoja.CodEmpresa         " +
                         $"AND ProdRevisoes.CodProduto = ProdLoja.CodProduto  " +
                         $"{(Geral.Geral.ContEstoqLote ? "     LEFT JOIN @PEST as ProdEstoque " : "     LEFT JOIN SoldarenNEW..ProdEstoque  ")}" +
                         $"      ON ProdEstoque.CodEmpresa = ProdLoja.CodEmpresa        " +
                         $"AND ProdEstoque.CodProduto  = ProdLoja.CodProduto  " +
                         $"LEFT JOIN DETNEW..ProdFabricante PF ON PF.CodFabricante = Produto.CodFabricante " +
                         $"WHERE ProdLoja.CodEmpresa in({Loja.ToStringIn()}) AND ProdLoja.Status ='A' " +
                         $"{Cond.Replace("WHERE", " AND ").Replace("WHER", "WHERE").Replace("AND TipoPed IN(3)", "")}";

            // The UNION ALL branch takes its column names from this first SELECT, so both branches
            // must list the same 21 columns in the same order.
            if (ConsideraZero)
                result += " UNION ALL " + MontaSelectZero(Loja, Parametros, Cond);


            // A filter asking for TipoPed IN(3) is applied to the combined Result, so only the
            // zero-stock rows remain. The ordering by TipoPed descending supports the per-product
            // deduplication in MontaListaGeral.
            result += $" )"+
                      $" as Result {(Cond.Contains("TipoPed IN(3)") ? "WHERE " +
                                                                      " TipoPed IN" + "(3)" : "")}" +
                                                                      $"     order by CodEmpresa,CodProduto,tipoPed desc ";
            return result;
        }

        /// <summary>
        /// Same layout as MontaSelectPedido, but Media is the sales quantity in the window divided
        /// by an approximate number of months.
        /// </summary>
        private static string MontaSelectPedidoPeriodo(List<int> Loja, bool ConsideraZero, bool[] Parametros, 
            string Cond, DateTime DataIni, DateTime DataFim)
        {
            Cond = Cond.Replace("codLinha", $"Produto.CodLinha");
            Cond = Cond.Replace("codFabricante", $"Produto.codFabricante");
            if (Parametros == null)
                Parametros = new bool[5];
            // Counts whole days between the two dates.
            var diferenca = Convert.ToDateTime(DataFim) - Convert.ToDateTime(DataIni);
            // Days are divided by 30 and rounded, with a minimum of 1. For example, 89 days gives
            // 3.47 and rounds to 3. 10 days gives 0.83 and rounds to 1. 0 days gives 0.5, which
            // Convert.ToInt32 rounds to 0, and Max raises that to 1, so the division never uses
            // zero.
            var meses = Math.Max(1, Convert.ToInt32(Convert.ToDouble(diferenca.Days) / 30 + 0.5));
            var PEstoque = "";
            // Same lot-stock table variable as in MontaSelectPedido.
            if (Geral.Geral.ContEstoqLote)
                PEstoque = $@"DECLARE @PEST as table(CodEmpresa int,CodProduto int, Quantidade int); " +
                           $"INSERT INTO @PEST SELECT CodEmpresa, CODPRODUTO,SUM(Quantidade) as Quantidade " +
                           $" from DETNEW..ProdEstoque where " +
                           $"CodEmpresa in({Loja.ToStringIn()}) GROUP BY CodEmpresa, CODPRODUTO;  ";

            // The INNER JOIN on Vendas keeps only products sold in the window. It sums quantities
            // from cupomfiscal and from LogCaixa, whose values are read through
            // DECRYPTBYPASSPHRASE. The time range runs from 00:00:00 on DataIni to 23:59:59 on
            // DataFim.
            var result = PEstoque + $@" SET DATEFORMAT dmy;SELECT * FROM( SELECT ProdLoja.CodEmpresa,
                       ProdLoja.CodProduto,Produto.CodLinha,EmbCompraQtd,Classe,
                           COALESCE(Demanda,0)as Deman,COALESCE(ProdEstoque.Quantidade,0) as Quan,    
                           COALESCE(ProdPreco.PrecoCusto,0) as PCusto,COALESCE(ProdPreco.PrecoVenda,0) as Pvenda,
                           COALESCE(ProdPreco.PrecoMaximo,0)as Pmax,CodSecao,Produto.DescricaoProduto,      
                           COALESCE(ProdLoja.DataUltEntrada,'01/01/2000') as DtUltE,
                           COALESCE(ProdLoja.DataUltSaida,'01/01/2000')as DtUltS,COALESCE(ProdRevisoes.DataRecontagem,'01/01/2000')as DatRec,
                           '{(Cond.Contains("DataRecontagem") ? "2" : "1")}' as TipoPed,(Vendas.Quant /{meses}) as Media
                            ,COALESCE(Produto.DataCadastro,'01/01/2000') as DatCad,Produto.CodBarra,DemandaFixa ,pf.RazaoSocial
                 
                 FROM SoldarenNEW..ProdLoja        
                 INNER JOIN SoldarenNEW..Produto        
                 ON Produto.CodProduto = ProdLoja.CodProduto 
                    
                    INNER JOIN( SELECT CodEmpresa_cf,CodProduto_Cf,SUM(quant) as quant
                    FROM (
                   select CodEmpresa_cf,CodProduto_Cf,SUM(Quantidade_Cf) as quant from CAIXA..cupomfiscal 
                   where CodEmpresa_cf  in({Loja.ToStringIn()})
                   AND DataHora_Cf between '{DataIni:dd/MM/yyyy} 00:00:00' and '{DataFim:dd/MM/yyyy} 23:59:59'
                   and Status_Cf in('F','N') and CodPrecificacao_cf <> -1 
                   group by CodEmpresa_cf,CodProduto_Cf
                   UNION ALL
                    select CodEmpresa_Lc,cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lc)) as varchar),SUM(cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col3_Lc)) as int)) as quant from CAIXA..LogCaixa 
                   where CodEmpresa_Lc  in({Loja.ToStringIn()})
                   AND DataHora_Lc between '{DataIni:dd/MM/yyyy} 00:00:00' and '{DataFim:dd/MM/yyyy} 23:59:59'
                   and cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col9_Lc)) as int) <> -1 
                   group by CodEmpresa_Lc,cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lc)) as varchar)
                   ) as Res group by CodEmpresa_Cf,CodProduto_cf 
                   ) as Vendas ON Vendas.CodProduto_cf = Produto.CodProduto and Vendas.CodEmpresa_cf = Prodloja.CodEmpresa




                 LEFT JOIN SoldarenNEW..ProdPreco     
                    ON ProdPreco.CodEmpresa = ProdLoja.CodEmpresa        
                 AND ProdPreco.CodProduto =ProdLoja.CodProduto       
                 LEFT JOIN SoldarenNEW..ProdRevisoes        ON ProdRevisoes.CodEmpresa = ProdLoja.CodEmpresa         
                 AND ProdRevisoes.CodProduto = ProdLoja.CodProduto  
                 {(Geral.Geral.ContEstoqLote ? "     LEFT JOIN @PEST as ProdEstoque " : "     LEFT JOIN SoldarenNEW..ProdEstoque  ") }
                  ON ProdEstoque.CodEmpresa = ProdLoja.CodEmpresa        
                 AND ProdEstoque.CodProduto  = ProdLoja.CodProduto 
                 LEFT JOIN DETNEW..ProdFabricante PF ON PF.CodFabricante = Produto.CodFabricante
                 WHERE ProdLoja.CodEmpresa in({Loja.ToStringIn()}) AND ProdLoja.Status ='A' 
                 {Cond.Replace("WHERE", " AND ").Replace("WHER", "WHERE").Replace("AND TipoPed IN(3)", "")}";

            // The zero-stock branch here still uses the history average and not the window sales.
            if (ConsideraZero)
                result += " UNION ALL " + MontaSelectZero(Loja, Parametros, Cond);


            result += $" )"+
                      $" as Result {(Cond.Contains("TipoPed IN(3)") ? "WHERE " +
                                                                      " TipoPed IN" + "(3)" : "")}" +
                                                                      $"     order by CodEmpresa,CodProduto,tipoPed desc ";
            // The passphrase token is replaced last, so it is also filled in for any occurrence in
            // the appended text.
            result = result.Replace("@senhaSoldaren", Geral.Geral.GetSenha("SENHA_PLACEHOLDER"));
            return result;
        }

        /// <summary>
        /// Builds the TipoPed 3 branch: active products whose stock is below a reorder level. The
        /// level is Demanda divided by the class's level column (RevisaoA, NivelServicoB or
        /// NivelServicoC), times the absolute days between today and the recount date plus
        /// PrazoEntrega. For example, Demanda 60, level 30, recount 5 days away and lead time 10
        /// give 2 × 15 = 30.
        /// </summary>
        private static string MontaSelectZero(List<int> Loja, bool[] Parametros, string Cond)
        {
            // The sixth flag switches the test to less-than-or-equal. A default array of five
            // flags has no sixth entry, so the comparison stays strict.
            bool ConsSpedA = false;
            if(Parametros != null && Parametros.Length > 5)
                ConsSpedA = Parametros[5];
            // This branch is already TipoPed 3, so that filter is dropped here.
            Cond = Cond.Replace("AND TipoPed IN(3)", "");
            // Cuts the filter at the recount-date condition, so that condition and everything
            // after it do not apply to this branch. A match at index 0 is left uncut.
            var IndexX = Cond.IndexOf("AND convert(varchar,DataRecontagem,3)");
            if (IndexX > 0) Cond = Cond.Substring(0, IndexX);
            // The columns have no aliases because UNION ALL uses the names from the first SELECT.
            // Here the average looks back four months instead of six, and the literal 'FABRICANTE'
            // fills the manufacturer column.
            var result = " SELECT ProdLoja.CodEmpresa,ProdLoja.CodProduto,Produto.CodLinha,EmbCompraQtd,Classe,COALESCE(Demanda,0),"+
                         "COALESCE(ProdEstoque.Quantidade,0),    COALESCE(ProdPreco.PrecoCusto,0),COALESCE(ProdPreco.PrecoVenda,0),"+
                         "COALESCE(ProdPreco.PrecoMaximo,0),CodSecao,Produto.DescricaoProduto,"+
                         "      COALESCE(ProdLoja.DataUltEntrada,'01/01/2000'),COALESCE(ProdLoja.DataUltSaida,'01/01/2000')," +
                         "COALESCE(ProdRevisoes.DataRecontagem,'01/01/2000'),'3' as TipoPed,  " +
                         $"{(Parametros[1] ? $"    (select CAST((SUM(TotalSaidas) / COUNT(*)) as numeric(18,2))" +
                                           $"  from Historico..ProdmovMensal where ProdmovMensal.codempresa " +
                                           $"= Prodloja.CodEmpresa and ProdmovMensal.CodProduto " +
                                           $"= ProdLoja.CodProduto and Periodo >='{DateTime.Now.AddMonths(-4):01/MM/yyyy}' " +
                                           $"group by ProdmovMensal.CodEmpresa,ProdmovMensal.CodProduto )as Media " : "0")}" +
                         ",COALESCE(Produto.DataCadastro,'01/01/2000') ,Produto.CodBarra,DemandaFixa,'FABRICANTE' "+
                         $"  FROM SoldarenNEW..ProdLoja        INNER JOIN SoldarenNEW..Produto        ON Produto.CodProduto = ProdLoja.CodProduto   " +
                         $"    LEFT JOIN SoldarenNEW..ProdPreco     ON ProdPreco.CodEmpresa = ProdLoja.CodEmpresa        AND ProdPreco.CodProduto" +
                         $" =ProdLoja.CodProduto       LEFT JOIN SoldarenNEW..ProdRevisoes        ON ProdRevisoes.CodEmpresa = " +
                         $"ProdLoja.CodEmpresa         AND ProdRevisoes.CodProduto = ProdLoja.CodProduto  " +
                         $"{(Geral.Geral.ContEstoqLote ? "     LEFT JOIN @PEST as ProdEstoque " : "     LEFT JOIN SoldarenNEW..ProdEstoque  ")}" +
                         $"      ON ProdEstoque.CodEmpresa = ProdLoja.CodEmpresa        AND ProdEstoque.CodProduto  = ProdLoja.CodProduto " +
                         $"    INNER JOIN SoldarenNEW..ProdLinha " +
                         $" on ProdLinha.CodLinha = Produto.CodLinha  INNER JOIN DETNEW..ProdLinhaSoldaren PLD ON PLD.CodEmpresa = ProdLoja.CodEmpresa " +
                         $"AND PLD.CodLinha = ProdLinha.CodLinha WHERE ProdEstoque.Quantidade <{(ConsSpedA ? "=" : "")} cast(((ProdLoja.Demanda / (" +
                         $"case  ProdLoja.Classe " +
                         $"WHEN 'A' Then PLD.RevisaoA " +
                         $"WHEN 'B' then PLD.NivelServicoB " +
                         $"when 'C' then PLD.NivelServicoC END)) * (DATEDIFF(DAY,GETDATE(),ProdRevisoes.DataRecontagem) " +
                         $"*(case WHEN ProdRevisoes.Datarecontagem <GETDATE()" +
                         $"THEN -1 ELSE 1 END) + PLD.PrazoEntrega)) as Numeric(18,1))  AND ProdLoja.CodEmpresa in({Loja.ToStringIn()}) AND ProdLoja.Status ='A' " +
                         $"{Cond.Replace("WHERE", " AND ").Replace("WHER", "WHERE")}";
            // The returned text has no leading UNION ALL, which the caller adds.
            return result;
        }

    }
}
