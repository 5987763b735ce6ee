/*
 * Reads and caches pricing-rule rows from ProdPrecificacao, and builds sales-goal and commission
 * reports as DataTables by joining SQL Server text together. Each report starts from the same
 * union of sales: fiscal receipt lines from caixa..cupomfiscal, returned pre-sales from PreVenda
 * with negated totals, and LogCaixa rows whose columns are decrypted with DECRYPTBYPASSPHRASE. The
 * three commission methods first run UPDATE statements that fill in missing registered prices and
 * pricing codes on those sources, so the later SELECT can divide by PrecoCad and join on a pricing
 * code. Tokens such as @CodEmpresa, @DataIni, [EMP] and @senhaSoldaren are replaced as text before
 * the SQL runs, with dates written as dd/MM/yyyy and read under SET DATEFORMAT DMY. ListaCodigos
 * rewrites caller code lists before they go into NOT IN clauses.
 */
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Caixa;
using EvveTia.Classes.Geral;
using EvveTia.Classes.Gestao;
using DalviZa.Db;
using DalviZa.Util;
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Windows.Forms;

namespace EvveTia.Classes.Produtos
{
    /// <summary>
    /// The DataBase attribute carries the DETNEW.. prefix for the mapping layer. The hand-written
    /// SQL below spells out the DETNEW.., CAIXA.. and HISTORICO.. prefixes itself wherever it joins
    /// across databases.
    /// </summary>
    [DataBase(NOME = "DETNEW..")]
    public class ProdPrecificacao
    {
        /// <summary>
        /// A cache shared by the whole process, filled by Buscar(int) on its first use and assigned
        /// nowhere else. Rows added or changed after that first load are not in it, so Buscar(int)
        /// falls back to Find for codes it does not hold. If the table has no rows, the list stays
        /// empty and every lookup reloads it.
        /// </summary>
        private static List<ProdPrecificacao> ListaGeral = new List<ProdPrecificacao>();

        /// <summary>
        /// CodPrecificacao is the key. Buscar(int), Find, MaxCodigo and Delete select or filter on
        /// it, and ProdLoja, PrevendaProd and CupomFiscal (as CodPrecificacao_cf) point at it in
        /// the report queries.
        /// </summary>
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodPrecificacao { get; set; }
        public string DescricaoPrecificacao { get; set; }
        public float MargemLucro { get; set; }
        public string AlteraPreco { get; set; }
        public string Arredondamento { get; set; }
        public float ValorArredondamento { get; set; }
        public String Agrupador { get; set; }
        /// <summary>
        /// In the commission queries, TipoComissao 1 pays a fixed amount per unit and 0 pays a
        /// percentage of the line total. Any other value pays 0.00, including the 3 that the
        /// queries force when PagaComissao is 0.
        /// </summary>
        public int TipoComissao { get; set; }
        public string PrecoReferencia { get; set; }
        public string TipoMargem { get; set; }
        public int AbaixarPreco { get; set; }
        public string RefCalcPmaximo { get; set; }
        public float PrecCalcPmaximo { get; set; }
        public float MargemLucro2 { get; set; }
        public float MargemLucro3 { get; set; }
        public float MargemLucro4 { get; set; }
        public int UtilizaDF { get; set; }
        public int DigitoFinal { get; set; }
        public int PrecoLimitador { get; set; }
        /// <summary>
        /// Tipo, MetaG1 and MetaG2 are flagged as not mapped and are not among the columns that
        /// Buscar and Find select.
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public string Tipo { get; set; }
        [Coluna(NAO_MAPEADA = true)]
        public Single MetaG1 { get; set; }
        [Coluna(NAO_MAPEADA = true)]
        public Single MetaG2 { get; set; }

        /// <summary>
        /// Looks up a rule by code and loads the whole table into ListaGeral on the first call. A
        /// code missing from the cache runs Find, which queries that single row. The result is
        /// returned but not added to the cache, so a code created after the load costs one query on
        /// every call.
        /// </summary>
        public static ProdPrecificacao Buscar(int Codigo)
        {
            // Count == 0 is the only thing that triggers a reload. An empty table leaves the cache
            // empty, so this branch runs again on the next call.
            if (ListaGeral.Count == 0)
                ListaGeral = ProdPrecificacao.Buscar();
            ProdPrecificacao obj = ListaGeral.Find(i => i.CodPrecificacao == Codigo);

            // The ?? operator sends only cache misses to Find. A cached hit is the same shared
            // instance on every call, so a change one caller makes to it is seen by every later
            // caller.
            return obj ?? Find(Codigo);
        }

        /// <summary>
        /// Loads every ProdPrecificacao row with no filter and no ORDER BY, so the list comes back
        /// in whatever order SQL Server returns the rows.
        /// </summary>
        public static List<ProdPrecificacao> Buscar()
        {
            StringBuilder Strcom = new StringBuilder();
            Strcom.Append("Select CodPrecificacao, DescricaoPrecificacao,");
            Strcom.Append("MargemLucro,AlteraPreco, ");
            // The column names here have to match the property names for ListT to fill them. Tipo,
            // MetaG1 and MetaG2 are not selected.
            Strcom.Append("Arredondamento,ValorArredondamento,Agrupador,TipoComissao,PrecoReferencia,TipoMargem,AbaixarPreco,RefCalcPmaximo,PrecCalcPmaximo,MargemLucro2,MargemLucro3,MargemLucro4,UtilizaDF,DigitoFinal,PrecoLimitador  ");
            Strcom.Append("From ProdPrecificacao ");
            // DAL.ObjectCommand supplies the command object. Only its text is set, since this
            // query takes no parameters.
            IDbCommand objCom = DAL.ObjectCommand();
            objCom.CommandText = Strcom.ToString();

            return AcessoDados.Gerenciador.ListT<ProdPrecificacao>(objCom);

        }
        /// <summary>
        /// Fetches one row by code, using a bound parameter. Its column list leaves out
        /// PrecoReferencia, TipoMargem and AbaixarPreco, which Buscar() does select.
        /// </summary>
        public static ProdPrecificacao Find(int codPrecificacao)
        {
            StringBuilder Strcom = new StringBuilder();
            Strcom.Append("Select CodPrecificacao, DescricaoPrecificacao,");
            Strcom.Append("MargemLucro,AlteraPreco, ");
            Strcom.Append("Arredondamento,ValorArredondamento,Agrupador,TipoComissao,RefCalcPmaximo,PrecCalcPmaximo,MargemLucro2,MargemLucro3,MargemLucro4,UtilizaDF,DigitoFinal,PrecoLimitador  ");
            Strcom.Append("From ProdPrecificacao ");
            Strcom.Append("where CodPrecificacao = @CodPrecificacao ");

            IDbCommand objCom = DAL.ObjectCommand();
            objCom.CommandText = Strcom.ToString();

            // Unlike the report methods, which paste values into the text, this sends the code as
            // a real parameter built by DAL.ObjectParameter.
            objCom.Parameters.Add(DAL.ObjectParameter("@CodPrecificacao", codPrecificacao));

            // Gerenciador.Find maps the single row. Whatever it returns when no row matches,
            // Buscar(int) passes on unchanged.
            return AcessoDados.Gerenciador.Find<ProdPrecificacao>(objCom);
        }

        /// <summary>
        /// Returns the largest CodPrecificacao that Gerenciador.MaxValue reports for this class's
        /// table, converted with Convert.ToInt32. A new empty instance is passed together with the
        /// column name.
        /// </summary>
        public static Int32 MaxCodigo()
        {
            return Convert.ToInt32(AcessoDados.Gerenciador.MaxValue(new ProdPrecificacao(), "CodPrecificacao"));
        }

        /// <summary>
        /// Builds a goal report grouped by GrupoMeta in two passes. The first pass reads each
        /// group's distinct Tipo values and prepares three column lists per group: raw sums
        /// (StrCampoTP), pass-through plus per-day target and projection columns
        /// (StrCampoTPRecalc), and the final projection list (StrCampoMeta). The second pass runs
        /// three queries per group: one scalar query for the company-wide sales total, then a group
        /// summary row with TP = 1, then one row per seller with TP = 0. All of these rows are
        /// loaded into dtResul in that order.
        /// </summary>
        public static DataTable MontaMetaAgrupado(int CodEmpresa, DateTime DataIni, DateTime DataFim)
        {
            // These three builders serve both loops, and each loop replaces them per group before
            // use.
            StringBuilder StrCampoTP = new StringBuilder();
            StringBuilder StrCampoTPRecalc = new StringBuilder();
            StringBuilder StrCampoMeta = new StringBuilder();

            // ExcessoesMetas is the configured list of excluded customer codes, normalised by
            // ListaCodigos. When it is empty, every query leaves out its NOT IN filters.
            string ExcessoesMetas = ListaCodigos(ConfiguracaoGeral.W_EXCESSOESMETAS);

            // Dias counts calendar days inclusively. A range from the 1st to the 10th has a
            // difference of 9 days, so Dias = 10. The .Date calls drop the time parts first, so
            // the hour of either end does not change the count.
            int Dias = Convert.ToInt32((DataFim.Date - DataIni.Date).TotalDays) + 1;
            int DiasMes;
            DataTable dtResul = new DataTable();
            // TotalVenda is overwritten for each group in the second loop. The query that fills it
            // does not depend on the group, so every group gets the same company total.
            double TotalVenda = 0;
            // DiasMes is the length of DataIni's month. The date is rewritten as day 01 of its
            // month, one month is added and one day is taken off, which leaves the month's last
            // day. A start date in a 30-day month gives DiasMes = 30. Convert.ToDateTime parses
            // the text with the current culture, so this relies on a culture that reads the first
            // field as the day.
            DateTime dataAtual = Convert.ToDateTime(DataIni.ToString("01/MM/yyyy"));
            dataAtual = dataAtual.AddMonths(1);
            dataAtual = dataAtual.AddDays(-1);
            DiasMes = dataAtual.Day;

            // Grupos fixes the order of both passes. Index i in CamposTP, CamposTPRecalc and
            // CamposMeta refers to Grupos[i] in both loops.
            List<GrupoMeta> Grupos = GrupoMeta.Listar();
            string[] CamposTP = new string[Grupos.Count];
            string[] CamposTPRecalc = new string[Grupos.Count];
            string[] CamposMeta = new string[Grupos.Count];
            for (int i = 0; i < Grupos.Count; i++)
            {
                // New builders for each group keep one group's Tipo columns out of the next
                // group's lists.
                StrCampoMeta = new StringBuilder();
                StrCampoTPRecalc = new StringBuilder();
                StrCampoTP = new StringBuilder();
                // One reader per group returns that group's distinct Tipo values. Each Tipo
                // becomes its own set of four columns, so groups with different Tipo values
                // produce result rows with different columns.
                IDataReader rs = DAL.GetDataReader(CommandSql.Select(" SELECT DISTINCT TIPO FROM DETNEW..GRUPOMETA Where CodGrupoMeta =" + Grupos[i].CodGrupoMeta.ToString()));
                // Every group's raw list starts with the G1 and G2 totals, which the [%G1] and
                // [%G2] columns of the second pass divide by TotalVenda. A group whose reader
                // returns no Tipo still gets these two columns.
                StrCampoTP.Append(",CAST(SUM(case when GrupoMeta.Agrupador =\'G1\' then PrecoTotal_Cf ELSE 0 END) as numeric(18,2)) as TotalG1  ");
                StrCampoTP.Append(",CAST(SUM(case when GrupoMeta.Agrupador =\'G2\' then PrecoTotal_Cf ELSE 0 END) as numeric(18,2)) as TotalG2  ");
                while (rs.Read())
                {
                    string Tipo = Convert.ToString(rs.GetValue(0));
                    // TipoTexto is escaped for a quoted SQL literal, with single quotes doubled.
                    // TipoNome is escaped for a bracketed column name, with closing brackets
                    // doubled. A Tipo of A]B yields the column [MetaA]]B], which SQL Server names
                    // MetaA]B.
                    string TipoTexto = Tipo.Replace("'", "''");
                    string TipoNome = Tipo.Replace("]", "]]");
                    // Meta<Tipo> sums MetaG1 + MetaG2 over the seller's MetaVenda rows for this
                    // group and Tipo, and COALESCE turns a seller with no target into 0. The
                    // summary query removes the text "and CodVendedor = NroVendedor_cf" by an
                    // exact-match Replace, so any change to its spelling here must also be made
                    // there.
                    StrCampoTP.Append(",CAST((SELECT COALESCE(SUM(MetaG1 + MetaG2),0) from MetaVenda Where CodGrupoMeta = GrupoMeta.CodgrupoMeta and CodVendedor = NroVendedor_cf and Tipo =\'" + TipoTexto + "\') as numeric(18,2)) as [Meta" + TipoNome + "]");
                    // Total<Tipo> sums only the sale lines whose GrupoMeta.Tipo equals this Tipo.
                    // The G1 and G2 totals above split the same lines by GrupoMeta.Agrupador
                    // instead.
                    StrCampoTP.Append(",CAST(SUM(case when GrupoMeta.Tipo =\'" + TipoTexto + "\' then PrecoTotal_Cf ELSE 0 END) as numeric(18,2)) as [Total" + TipoNome + "]");
                    // StrCampoTPRecalc carries Total and Meta through the middle query unchanged
                    // and adds MetaDia and Projecao, which are computed from them.
                    StrCampoTPRecalc.Append(",[Total" + TipoNome + "]");
                    StrCampoTPRecalc.Append(",[Meta" + TipoNome + "]");
                    // MetaDia spreads the target evenly over the whole month. A Meta of 3000 with
                    // DiasMes 30 gives a MetaDia of 100.00.
                    StrCampoTPRecalc.Append(",CAST(([Meta" + TipoNome + "] / " + DiasMes.ToString() + ") as numeric(18,2)) as [MetaDia" + TipoNome + "]");
                    // Projecao extends the pace so far to the whole month. A Total of 1000 over
                    // Dias 10 with DiasMes 30 gives (1000 / 10) * 30 = 3000.00.
                    StrCampoTPRecalc.Append(",CAST((([Total" + TipoNome + "] / " + Dias.ToString() + ") * " + DiasMes.ToString() + ") as numeric(18,2)) as [Projecao" + TipoNome + "]");
                    // StrCampoMeta names the four per-Tipo columns that the outer SELECT returns,
                    // in the order Total, Meta, MetaDia, Projecao.
                    StrCampoMeta.Append(",[Total" + TipoNome + "]");
                    StrCampoMeta.Append(",[Meta" + TipoNome + "]");
                    StrCampoMeta.Append(",[MetaDia" + TipoNome + "]");
                    StrCampoMeta.Append(",[Projecao" + TipoNome + "]");
                }
                // The three lists are stored by group index because the builders are replaced at
                // the top of each iteration and would otherwise lose this group's text.
                CamposTP[i] = StrCampoTP.ToString();
                CamposTPRecalc[i] = StrCampoTPRecalc.ToString();
                CamposMeta[i] = StrCampoMeta.ToString();
            }
            // Second pass over the same groups. It restores StrCampoTP, StrCampoTPRecalc and
            // StrCampoMeta as the first loop built them for each group.
            for (int i = 0; i < Grupos.Count; i++)
            {
                StrCampoTP = new StringBuilder(CamposTP[i]);
                StrCampoTPRecalc = new StringBuilder(CamposTPRecalc[i]);
                StrCampoMeta = new StringBuilder(CamposMeta[i]);
                // SqlVenda sums PrecoTotal_cf over the three sources for the whole company and
                // range. A line counts only when the seller's goal group has a GrupoMeta row for
                // the product's pricing rule. In the cupomfiscal branch, a line total equal to
                // quantity × 0.01 is replaced by quantity × unit price. Returned pre-sale lines
                // enter with negative prices and totals, so returns lower the sum. The result is
                // the denominator of [%GERAL].
                string SqlVenda = " SELECT SUM(PrecoTotal_cf)  from ("
                       + "                   select codempresa_cf,nrovendedor_cf,codproduto_cf,Quantidade_Cf,PrecoUnitario_Cf,CASE WHEN PrecoTotal_cf =(Quantidade_Cf *0.01) THEN (quantidade_cf * PrecoUnitario_cf) ELSE PrecoTotal_cf END as PrecoTotal_cf ,DataHora_Cf,Status_Cf from caixa..cupomfiscal "
                       + "                   where  Status_cf IN(\'F\',\'N\')  " + (!string.IsNullOrEmpty(ExcessoesMetas) ? " AND Cliente_cf not in(" + ExcessoesMetas + ")" : "") + " and DataHora_Cf between \'[DATAI] 00:00:00\' and \'[DATAF] 23:59:59\' "
                       + "                     UNION ALL "
                       + "                     select prevenda.codempresa,prevenda.NumVendedor,CodProduto,QuantSol,Preco*-1,(QuantSol *pliquido)*-1,Data,\'F\'  from DETNEW..PreVenda inner join DETNEW..PreVendaProd on PreVendaProd.NumPrevenda = PreVenda.NumPrevenda and PrevendaProd.CodEmpresa = Prevenda.CodEmpresa where Status =\'D\' "
                       + "                     and Data between \'[DATAI] 00:00:00\' and \'[DATAF] 23:59:59\' " + (!string.IsNullOrEmpty(ExcessoesMetas) ? " AND Prevenda.CodPessoa not in(" + ExcessoesMetas + ")" : "") + "    UNION ALL select codempresa_Lc,cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col1_Lc)) as int),cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lc)) as varchar),cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col3_Lc)) as int),cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col4_Lc)) as numeric(18,2)) / cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col3_Lc)) as int),cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col4_Lc)) as numeric(18,2)),DataHora_Lc,\'N\' from caixa..LogCaixa "
                       + " "
                       + " where  DataHora_Lc between \'[DATAI] 00:00:00\' and \'[DATAF] 23:59:59\' "
                       + "                     ) as InfoCupom "
                       + "                  inner join ProdLoja on ProdLoja.CodProduto = CodProduto_Cf AND ProdLoja.Codempresa = CodEmpresa_cf "
                       + "                     inner join prodprecificacao ON prodprecificacao.CodPrecificacao = Prodloja.CodPrecificacao"
                       + "                    inner join Vendedor on Vendedor.CodVendedor = NroVendedor_Cf"
                       + "                    inner join GrupoMeta on GrupoMeta.CodGrupoMeta = Vendedor.CodGrupoMeta and GrupoMeta.CodPrecificacao = ProdPrecificacao.CodPrecificacao"
                       + "                   where CodEmpresa_cf =[EMP]  "
                       + "                   AND  Status_cf IN(\'F\',\'N\') and DataHora_Cf between \'[DATAI] 00:00:00\' and \'[DATAF] 23:59:59\' ";
                // The placeholders are plain text tokens. They are swapped in here rather than
                // sent as parameters, so every copy of [EMP], [DATAI], [DATAF] and @senhaSoldaren
                // in the text is replaced. Dates go in as dd/MM/yyyy, which matches SET DATEFORMAT
                // DMY in the later queries.
                SqlVenda = SqlVenda.Replace("[EMP]", CodEmpresa.ToString()).Replace("[DATAI]", DataIni.ToString("dd/MM/yyyy")).Replace("[DATAF]", DataFim.ToString("dd/MM/yyyy")).Replace("@senhaSoldaren", Geral.Geral.GetSenha("SENHA_PLACEHOLDER"));
                // Putting "0" in front turns a null or DBNull result into the text "0", so an
                // empty period gives TotalVenda = 0. A value such as 1234.56 becomes 01234.56 and
                // parses to the same number. The parse uses the current culture, the same one the
                // scalar's ToString used.
                TotalVenda = Convert.ToDouble("0" + DAL.ExecuteScalar(CommandSql.Select(SqlVenda))?.ToString());

                // This is the group summary row. NomeVendedor holds the group description padded
                // with spaces to 50 characters, and TP = 1. TotalVenda is written in as a literal:
                // ToString("F") followed by a comma-to-dot swap keeps it a valid SQL decimal under
                // a comma culture, so 1234,50 becomes 1234.50. The Replace on StrCampoTP removes
                // the seller filter, so each Meta subquery sums every seller's target in the
                // group. A description longer than 50 characters makes PadLeft throw
                // ArgumentOutOfRangeException.
                string SqlMeta = "SET DATEFORMAT DMY; SELECT \'" + Grupos[i].Descricao.Replace("'", "''") + "".PadLeft(50 - Grupos[i].Descricao.Length, ' ') + "\' As NomeVendedor,MetaGeral,TotalVenda " + StrCampoMeta
                + ",[%G1], [%G2],[%GERAL],1 as TP from("
                + "  select MetaGeral, TotalVenda,CAST(((TotalG1 / TotalVenda)*100) as Numeric(18,2)) as [%G1],CAST(((TotalG2 / TotalVenda )*100) as Numeric(18,2)) as [%G2],CAST(((TotalVenda / " + TotalVenda.ToString("F").Replace(",", ".") + " )*100) as Numeric(18,2)) as [%GERAL] "
                + StrCampoTPRecalc
                + " from ("
                + "  select (SELECT COALESCE(SUM(MetaG1 + MetaG2),0) from MetaVenda Where CodGrupoMeta = GrupoMEta.CodgrupoMeta) as MetaGeral,CAST(SUM(PrecoTotal_Cf) as numeric(18,2)) as TotalVenda   "
                + StrCampoTP.ToString().Replace("and CodVendedor = NroVendedor_cf", "") + "                  from ("
                + "                   select codempresa_cf,nrovendedor_cf,codproduto_cf,Quantidade_Cf,PrecoUnitario_Cf,CASE WHEN PrecoTotal_cf =(Quantidade_Cf *0.01) THEN (quantidade_cf * PrecoUnitario_cf) ELSE PrecoTotal_cf END as PrecoTotal_cf ,DataHora_Cf,Status_Cf from caixa..cupomfiscal "
                + "                   where  Status_cf IN(\'F\',\'N\')  " + (!string.IsNullOrEmpty(ExcessoesMetas) ? " AND Cliente_cf not in(" + ExcessoesMetas + ")" : "") + " and DataHora_Cf between \'[DATAI] 00:00:00\' and \'[DATAF] 23:59:59\' "
                + "                     UNION ALL "
                + "                     select prevenda.codempresa,prevenda.NumVendedor,CodProduto,QuantSol,Preco*-1,(QuantSol *pliquido)*-1,Data,\'F\'  from DETNEW..PreVenda inner join DETNEW..PreVendaProd on PreVendaProd.NumPrevenda = PreVenda.NumPrevenda and PrevendaProd.CodEmpresa = Prevenda.CodEmpresa where Status =\'D\' "
                + "                     and Data between \'[DATAI] 00:00:00\' and \'[DATAF] 23:59:59\' " + (!string.IsNullOrEmpty(ExcessoesMetas) ? " AND Prevenda.CodPessoa not in(" + ExcessoesMetas + ")" : "") + "    UNION ALL  select codempresa_Lc,cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col1_Lc)) as int),cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lc)) as varchar),cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col3_Lc)) as int),cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col4_Lc)) as numeric(18,2)) / cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col3_Lc)) as int),cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col4_Lc)) as numeric(18,2)),DataHora_Lc,\'N\' from caixa..LogCaixa "
                + " "
                + "                   where  DataHora_Lc between \'[DATAI] 00:00:00\' and \'[DATAF] 23:59:59\' "
                + "                     ) as InfoCupom "
                + "                    inner join ProdLoja on ProdLoja.CodProduto = CodProduto_Cf AND ProdLoja.Codempresa = CodEmpresa_cf "
                + "                     inner join prodprecificacao ON prodprecificacao.CodPrecificacao = Prodloja.CodPrecificacao"
                + "                    inner join Vendedor on Vendedor.CodVendedor = NroVendedor_Cf"
                + "                    inner join GrupoMeta on GrupoMeta.CodGrupoMeta = Vendedor.CodGrupoMeta and GrupoMeta.CodPrecificacao = ProdPrecificacao.CodPrecificacao"
                + "                   where GrupoMeta.CodGrupoMeta =" + Grupos[i].CodGrupoMeta.ToString()
                + " AND CodEmpresa_cf =[EMP] AND  Status_cf IN(\'F\',\'N\') and DataHora_Cf between \'[DATAI] 00:00:00\' and \'[DATAF] 23:59:59\' "
                + "                    group by GrupoMeta.CodgrupoMeta "
                + "                 ) as Res) as REs2";
                SqlMeta = SqlMeta.Replace("[EMP]", CodEmpresa.ToString()).Replace("[DATAI]", DataIni.ToString("dd/MM/yyyy")).Replace("[DATAF]", DataFim.ToString("dd/MM/yyyy")).Replace("@senhaSoldaren", Geral.Geral.GetSenha("SENHA_PLACEHOLDER"));
                // DataTable.Load appends the reader's rows to dtResul, and the first load creates
                // its columns. Each group's summary row lands before that group's seller rows.
                dtResul.Load(DAL.GetDataReader(CommandSql.Select(SqlMeta)));

                // These are the seller rows for the same group, with TP = 0. They have the same
                // columns as the summary row but are grouped by NroVendedor_Cf and NomeVendedor,
                // and the Meta subqueries keep the seller filter. [%G1] is TotalG1 over the
                // seller's TotalVenda: 300 of 500 gives 60.00. [%GERAL] compares the seller with
                // the company total: 500 of 2000 gives 25.00.
                SqlMeta = "SET DATEFORMAT DMY; SELECT NomeVendedor,MetaGeral,TotalVenda " + StrCampoMeta
                + ",[%G1],[%G2],[%GERAL] ,0 as TP FROM ( select Res.NomeVendedor,MetaGeral, TotalVenda,CAST(((TotalG1 / TotalVenda)*100) as Numeric(18,2)) as [%G1],CAST(((TotalG2 / TotalVenda )*100) as Numeric(18,2)) as [%G2],CAST(((TotalVenda / " + TotalVenda.ToString("F").Replace(",", ".") + " )*100) as Numeric(18,2)) as [%GERAL] "
                + StrCampoTPRecalc
                + " from ("
                + "  select NroVendedor_Cf,Vendedor.NomeVendedor,(SELECT COALESCE(SUM(MetaG1 + MetaG2),0) from MetaVenda Where CodGrupoMeta = GrupoMEta.CodgrupoMeta and CodVendedor = NroVendedor_cf ) as MetaGeral,CAST(SUM(PrecoTotal_Cf) as numeric(18,2)) as TotalVenda   "
                + StrCampoTP + "                  from ("
                + "                   select codempresa_cf,nrovendedor_cf,codproduto_cf,Quantidade_Cf,PrecoUnitario_Cf,CASE WHEN PrecoTotal_cf =(Quantidade_Cf *0.01) THEN (quantidade_cf * PrecoUnitario_cf) ELSE PrecoTotal_cf END as PrecoTotal_cf ,DataHora_Cf,Status_Cf from caixa..cupomfiscal "
                + "                   where  Status_cf IN(\'F\',\'N\')  " + (!string.IsNullOrEmpty(ExcessoesMetas) ? " AND Cliente_cf not in(" + ExcessoesMetas + ")" : "") + " and DataHora_Cf between \'[DATAI] 00:00:00\' and \'[DATAF] 23:59:59\' "
                + "                     UNION ALL "
                + "                     select prevenda.codempresa,prevenda.NumVendedor,CodProduto,QuantSol,Preco*-1,(QuantSol *pliquido)*-1,Data,\'F\'  from DETNEW..PreVenda inner join DETNEW..PreVendaProd on PreVendaProd.NumPrevenda = PreVenda.NumPrevenda and PrevendaProd.CodEmpresa = Prevenda.CodEmpresa where Status =\'D\' "
                + "                     and Data between \'[DATAI] 00:00:00\' and \'[DATAF] 23:59:59\' " + (!string.IsNullOrEmpty(ExcessoesMetas) ? " AND Prevenda.CodPessoa not in(" + ExcessoesMetas + ")" : "") + "    UNION ALL  select codempresa_Lc,cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col1_Lc)) as int),cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lc)) as varchar),cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col3_Lc)) as int),cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col4_Lc)) as numeric(18,2)) / cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col3_Lc)) as int),cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col4_Lc)) as numeric(18,2)),DataHora_Lc,\'N\' from caixa..LogCaixa "
                + " "
                + "                   where  DataHora_Lc between \'[DATAI] 00:00:00\' and \'[DATAF] 23:59:59\' "
                + "                     ) as InfoCupom "
                + "                    inner join ProdLoja on ProdLoja.CodProduto = CodProduto_Cf AND ProdLoja.Codempresa = CodEmpresa_cf "
                + "                     inner join prodprecificacao ON prodprecificacao.CodPrecificacao = Prodloja.CodPrecificacao"
                + "                    inner join Vendedor on Vendedor.CodVendedor = NroVendedor_Cf"
                + "                    inner join GrupoMeta on GrupoMeta.CodGrupoMeta = Vendedor.CodGrupoMeta and GrupoMeta.CodPrecificacao = ProdPrecificacao.CodPrecificacao"
                + "                   where GrupoMeta.CodGrupoMeta =" + Grupos[i].CodGrupoMeta.ToString()
                + " AND CodEmpresa_cf =[EMP] AND  Status_cf IN(\'F\',\'N\') and DataHora_Cf between \'[DATAI] 00:00:00\' and \'[DATAF] 23:59:59\' "
                + "                    group by NroVendedor_Cf,Vendedor.NomeVendedor,GrupoMeta.CodgrupoMeta "
                + "                 ) as Res) as REs2";
                // The same text substitution as for the summary query. SqlMeta is rebuilt from
                // scratch for each query, so no token is left over from the group before.
                SqlMeta = SqlMeta.Replace("[EMP]", CodEmpresa.ToString()).Replace("[DATAI]", DataIni.ToString("dd/MM/yyyy")).Replace("[DATAF]", DataFim.ToString("dd/MM/yyyy")).Replace("@senhaSoldaren", Geral.Geral.GetSenha("SENHA_PLACEHOLDER"));
                dtResul.Load(DAL.GetDataReader(CommandSql.Select(SqlMeta)));
            }
            // Rows come out group by group: each group's TP = 1 summary row is followed by its TP
            // = 0 seller rows, and a caller can tell headings from details by TP.
            return dtResul;
        }
        /// <summary>
        /// Counts the ProdLoja rows that point at the given pricing code. The "0" prefix turns a
        /// null scalar into 0 before Convert.ToInt32, and the code is written into the text as an
        /// integer.
        /// </summary>
        public static int QuantItensPrecificacao(int CodPrecificacao)
        {
            return Convert.ToInt32("0" + DAL.ExecuteScalar(CommandSql.Select("Select COUNT(*) FROM PRODLOJA where CodPrecificacao = " + CodPrecificacao.ToString()))?.ToString());
        }

        /// <summary>
        /// Builds a goal report per group and per Tipo, with G1 and G2 side by side. For each group
        /// and each of its Tipo values, it loads a heading row (TP = 1, all figures 0.00) and then
        /// one row per seller (TP = 0). The seller rows are inner-joined to the seller's MetaVenda
        /// row for that group and Tipo, so sellers without one drop out.
        /// </summary>
        public static DataTable MontaMeta(int CodEmpresa, DateTime DataIni, DateTime DataFim)
        {
            // The same exclusion list as in MontaMetaAgrupado, read from ConfiguracaoGeral again
            // on every call.
            string ExcessoesMetas = ListaCodigos(ConfiguracaoGeral.W_EXCESSOESMETAS);
            
            int Dias = Convert.ToInt32((DataFim.Date - DataIni.Date).TotalDays) + 1;
            int DiasMes;
            DataTable dtResul = new DataTable();
            // The same last-day-of-month computation as in MontaMetaAgrupado, with the same
            // reliance on a current culture that reads the day first.
            DateTime dataAtual = Convert.ToDateTime(DataIni.ToString("01/MM/yyyy"));
            dataAtual = dataAtual.AddMonths(1);
            dataAtual = dataAtual.AddDays(-1);
            DiasMes = dataAtual.Day;
            // Groups are taken in the order GrupoMeta.Listar returns them, and that order sets the
            // order of the blocks in the result.
            List<GrupoMeta> Grupos = GrupoMeta.Listar();
            for (int i = 0; i < Grupos.Count; i++)
            {
                IDataReader rs = DAL.GetDataReader(CommandSql.Select(" SELECT DISTINCT TIPO FROM DETNEW..GRUPOMETA Where CodGrupoMeta =" + Grupos[i].CodGrupoMeta.ToString()));
                // GetValue(0) is the Tipo, and its quotes are doubled wherever it is put into a
                // literal.
                while (rs.Read())
                {
                    // The heading label is the group description, a space and the Tipo, padded to
                    // 50 characters. Every figure is a 0.00 literal so that the column list
                    // matches the seller query below. A label longer than 50 characters makes
                    // PadLeft throw.
                    string SqlMesCalc = " SELECT \'" + (Grupos[i].Descricao + " " + rs.GetValue(0)?.ToString()).Replace("'", "''") + "".PadLeft((50 - (Grupos[i].Descricao + " " + Convert.ToString(rs.GetValue(0))).Length), ' ') + "\' As NomeVendedor,0.00 as MetaGeral,0.00 as MetaG1,0.00 as MetaDiaG1,0.00 as TotalG1,0.00 as TotalDiaG1,0.00 as ProjecaoG1,0.00  as RecalcProjDiaG1,0.00 as [%G1]  ,0.00 as MetaG2,0.00 as MetaDiaG2,0.00 as TotalG2,0.00 as TotalDiaG2,0.00 as ProjecaoG2,0.00 as RecalcProjDiaG2,0.00 as [%G2],0.00 TotalVenda,0.00 as ProjecaoGeral,0.00 TotalDia,1 as TP ";
                    dtResul.Load(DAL.GetDataReader(CommandSql.Select(SqlMesCalc)));
                    // DiasRest is the number of days left in the month after the range: DiasMes 30
                    // and Dias 10 give 20. A range that runs from the 1st to the month's last day
                    // gives 0, which is replaced by 1 to keep the divisor nonzero. Only zero is
                    // replaced, so a range longer than the month yields a negative divisor.
                    int DiasRest = DiasMes - Dias;
                    if (DiasRest == 0) DiasRest = 1;
                    // RecalcProjDia spreads the gap between target and projection over the
                    // remaining days: MetaG1 3000, ProjecaoG1 2400 and DiasRest 20 give 30.00 per
                    // day. TotalDiaG1 is the average per day, TotalG1 / Dias. TotaldG1 and
                    // TotaldG2 sum only the sales dated on DataFim, so TotalDia is the last day's
                    // G1 plus G2. ProjecaoGeral adds the two projections.
                    string sqlMes = "SET DATEFORMAT DMY; SELECT NomeVendedor,MetaGeral,MetaG1,MetaDiaG1,TotalG1,TotalDiaG1,ProjecaoG1,CAST(((MetaG1 - ProjecaoG1) / " + DiasRest.ToString() + ") as numeric(18,2)) as RecalcProjDiaG1,CAST(((TotalG1 / TotalVenda)*100) as Numeric(18,2)) as [%G1]  ,MetaG2,MetaDiaG2,TotalG2,TotalDiaG2,ProjecaoG2,CAST(((MetaG2 - ProjecaoG2) / " + DiasRest.ToString() + ") as numeric(18,2)) as RecalcProjDiaG2,CAST(((TotalG2 / TotalVenda)*100) as Numeric(18,2)) as [%G2],TotalVenda,CAST((ProjecaoG1 + ProjecaoG2) as Numeric(18,2)) as ProjecaoGeral,TotalDia,0 as TP FROM ("
                   + "  select Res.NomeVendedor,MetaGeral,CAST((MetaG1 / " + DiasMes.ToString() + ") as numeric(18,2)) as MetaDiaG1,CAST((MetaG2 / " + DiasMes.ToString() + ") as numeric(18,2)) as MetaDiaG2, TotalVenda,MetaG1,TotalG1,CAST(((TotalG1 / " + Dias.ToString() + ") * " + DiasMes.ToString() + ") as numeric(18,2)) as ProjecaoG1,MetaG2,TotalG2,CAST(((TotalG2 / " + Dias.ToString() + ") * " + DiasMes.ToString() + ") as numeric(18,2)) as ProjecaoG2 , CAST((TotalG1 / " + Dias.ToString() + ") as numeric(18,2)) as "
                   + " TotalDiaG1" + ",CAST((TotalG2 / " + Dias.ToString() + ") as numeric(18,2)) as TotalDiaG2, (TotaldG1 + TotaldG2) as TotalDia    from ("
                   + "  select NroVendedor_Cf,Vendedor.NomeVendedor,(MetaVenda.MetaG1 + MetaVenda.MetaG2) as MetaGeral,MetaVenda.MetaG1,MetaVenda.MetaG2 "
                   + "   ,CAST(SUM(PrecoTotal_Cf) as numeric(18,2)) as TotalVenda    "
                   + "   ,CAST(SUM(case when GrupoMeta.Agrupador =\'G1\' then PrecoTotal_Cf ELSE 0 END) as numeric(18,2)) as TotalG1   "
                   + "   ,CAST(SUM(case when GrupoMeta.Agrupador =\'G2\' then PrecoTotal_Cf ELSE 0 END) as numeric(18,2)) as TotalG2   "
                   + "   ,CAST(SUM(case when GrupoMeta.Agrupador =\'G1\' and cast(DataHora_cf as date) = \'[DATAF]\'   then PrecoTotal_Cf ELSE 0 END) as numeric(18,2)) as TotaldG1   "
                   + "   ,CAST(SUM(case when GrupoMeta.Agrupador =\'G2\' and cast(DataHora_cf as date) = \'[DATAF]\'   then PrecoTotal_Cf ELSE 0 END) as numeric(18,2)) as TotaldG2   "
                   + "                   from ("
                   + "                   select codempresa_cf,nrovendedor_cf,codproduto_cf,Quantidade_Cf,PrecoUnitario_Cf,CASE WHEN PrecoTotal_cf =(Quantidade_Cf *0.01) THEN (quantidade_cf * PrecoUnitario_cf) ELSE PrecoTotal_cf END as PrecoTotal_cf ,DataHora_Cf,Status_Cf from caixa..cupomfiscal "
                   + "                   where  Status_cf IN(\'F\',\'N\')  " + (!string.IsNullOrEmpty(ExcessoesMetas) ? " AND Cliente_cf not in(" + ExcessoesMetas + ")" : "") + " "
                   + "and DataHora_Cf between \'[DATAI] 00:00:00\' and \'[DATAF] 23:59:59\' "
                   + "                     UNION ALL "
                   + "                     select prevenda.codempresa,prevenda.NumVendedor,CodProduto,QuantSol,Preco*-1,(QuantSol *pliquido)*-1,Data,\'F\'  from DETNEW..PreVenda inner join DETNEW..PreVendaProd on PreVendaProd.NumPrevenda = PreVenda.NumPrevenda and PrevendaProd.CodEmpresa = Prevenda.CodEmpresa where Status =\'D\' "
                   + "                     and Data between \'[DATAI] 00:00:00\' and \'[DATAF] 23:59:59\' " + (!string.IsNullOrEmpty(ExcessoesMetas) ? " AND Prevenda.CodPessoa not in(" + ExcessoesMetas + ")" : "") + "    UNION ALL  select codempresa_Lc,cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col1_Lc)) as int),cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lc)) as varchar),cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col3_Lc)) as int),cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col4_Lc)) as numeric(18,2)) / cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col3_Lc)) as int),cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col4_Lc)) as numeric(18,2)),DataHora_Lc,\'N\' from caixa..LogCaixa "
                   + " "
                   + "                   where  DataHora_Lc between \'[DATAI] 00:00:00\' and \'[DATAF] 23:59:59\' "
                   + "                     ) as InfoCupom "
                   + "                    inner join ProdLoja on ProdLoja.CodProduto = CodProduto_Cf AND ProdLoja.Codempresa = CodEmpresa_cf "
                   + "                     inner join prodprecificacao ON prodprecificacao.CodPrecificacao = Prodloja.CodPrecificacao"
                   + "                    inner join Vendedor on Vendedor.CodVendedor = NroVendedor_Cf"
                   + "                    inner join GrupoMeta on GrupoMeta.CodGrupoMeta = Vendedor.CodGrupoMeta and GrupoMeta.CodPrecificacao = ProdPrecificacao.CodPrecificacao"
                   + "                  inner join MetaVenda on MetaVenda.CodGrupoMeta = GrupoMeta.CodGrupoMeta AND MetaVenda.Tipo = GrupoMeta.Tipo And MetaVenda.CodVendedor = Vendedor.CodVendedor "
                   + "                   where GrupoMeta.CodGrupoMeta =" + Grupos[i].CodGrupoMeta.ToString() + " AND GrupoMeta.Tipo =\'" + Convert.ToString(rs.GetValue(0)).Replace("'", "''") + "\'"
                   + "                   AND CodEmpresa_cf =[EMP] AND  Status_cf IN(\'F\',\'N\') and DataHora_Cf between \'[DATAI] 00:00:00\' and \'[DATAF] 23:59:59\' "
                   + "                    group by NroVendedor_Cf,Vendedor.NomeVendedor,MetaVenda.MetaG1,MetaVenda.MetaG2 "
                   + "                 ) as Res) as REs2";
                    // Same token substitution as in MontaMetaAgrupado. This query uses
                    // [EMP], [DATAI], [DATAF] and the pass phrase token.
                    sqlMes= sqlMes.Replace("[EMP]", CodEmpresa.ToString()).Replace("[DATAI]", DataIni.ToString("dd/MM/yyyy")).Replace("[DATAF]", DataFim.ToString("dd/MM/yyyy")).Replace("@senhaSoldaren", Geral.Geral.GetSenha("SENHA_PLACEHOLDER"));
                    // Each seller block is appended right after its heading row, so dtResul holds
                    // heading and seller blocks in group order and then Tipo order.
                    dtResul.Load(DAL.GetDataReader(CommandSql.Select(sqlMes)));
                }
            }
            return dtResul;
        }
        /// <summary>
        /// A commission report by payment date instead of sale date. After updating data on the
        /// sale tables, it stages each receipt's payments in Caixa..TempCAIXA with a due date (sale
        /// date plus the form's prazo_fp days). It then replaces form 4 payments with their
        /// ComprasConvenio entries and prices each item line by the share of the receipt that a
        /// staged payment covers. Tipo 0 returns rows per seller; any other value returns store
        /// totals labelled TOTAL LOJA. On a caught error it shows a message box and returns null.
        /// </summary>
        public static DataTable MontaComissaoDataBaixa(int CodEmpresa, DateTime DataIni, DateTime DataFim, string Exces = "", int Tipo = 0)
        {
            // Exces holds customer codes to leave out. After ListaCodigos it is either empty or a
            // comma list of plain integers ready for NOT IN.
            Exces = ListaCodigos(Exces);
            // A DataBaseHelper is created per call, and LimparParametros clears its parameters
            // before the first statement. Every statement here carries its values as text.
            DataBaseHelper DataBase = new DataBaseHelper();
            DataBase.LimparParametros();
            // ComissaoVenda (W_USACOMISSAOVENDA = "1") makes the report join the pricing code
            // stored on each sale line; otherwise it uses the product's current ProdLoja code.
            // PrecoCad (W_NCPROMPRCAD = "1") chooses how the missing registered prices below are
            // filled.
            bool ComissaoVenda = ConfiguracaoGeral.W_USACOMISSAOVENDA == "1";
            bool PrecoCad = ConfiguracaoGeral.W_NCPROMPRCAD == "1";
            // Called with today's date as dd/MM/yyyy text, not with DataIni or DataFim, and before
            // any of the updates.
            Pdv.LimparDuplicidadesTeste(CodEmpresa, 0, DateTime.Now.ToString("dd/MM/yyyy"));
            // Codes on pre-sale items in the range that have no matching ProdPrecificacao row are
            // reset to 0, so the last update of this block can refill them from ProdLoja. The same
            // reset, fill and refill then runs on CupomFiscal, followed by the price fill on
            // LogCaixa.
            DataBase.ExecuteNonQuery("UPDATE DETNEW..PrevendaProd Set PrevendaProd.CodPrecificacao = 0 FROM DETNEW..PrevendaProd INNER JOIN DETNEW..PreVenda  ON Prevenda.NumPrevenda = PrevendaProd.NumPrevenda and Prevenda.CodEmpresa = PrevendaProd.CodEmpresa LEFT JOIN DETNEW..ProdPrecificacao ON  ProdPrecificacao.CodPrecificacao = PrevendaProd.CodPrecificacao  WHere COALESCE(ProdPrecificacao.CodPrecificacao,0) =0  and CAST(Data as Date) between \'" + DataIni.ToString("dd/MM/yyyy") + "\' and \'" + DataFim.ToString("dd/MM/yyyy") + "\' ");
            // A missing PrecoCad (null or 0) is filled from ProdPreco. With the setting off, a
            // positive promotion price is used, divided by its multiple when PPromMultiplo is
            // above 1, so PrecoPromocao 30 with PPromMultiplo 3 gives 10; otherwise PrecoVenda is
            // used. With the setting on, PrecoVenda is used. This fill is not limited to the date
            // range. DescVenda later divides by this price.
            if (!PrecoCad)
                DataBase.ExecuteNonQuery("UPDATE DETNEW..PrevendaProd Set PrecoCad = (CASE WHEN ProdPreco.PrecoPromocao >0   THEN (ProdPreco.PrecoPromocao / CASE WHEN COALESCE(ProdPreco.PPromMultiplo,0) <=1 THEN 1 ELSE ProdPreco.PPromMultiplo END ) ELSE ProdPreco.PrecoVenda END) FROM DETNEW..PrevendaProd INNER JOIN DETNEW..ProdPreco ON ProdPreco.CodEmpresa = PrevendaProd.CodEmpresa and ProdPreco.CodProduto = PrevendaProd.CodProduto  WHere PrevendaProd.PrecoCad is null Or PrevendaProd.PrecoCad =0");
            else
                DataBase.ExecuteNonQuery("UPDATE DETNEW..PrevendaProd Set PrecoCad =  ProdPreco.PrecoVenda FROM DETNEW..PrevendaProd INNER JOIN DETNEW..ProdPreco ON ProdPreco.CodEmpresa = PrevendaProd.CodEmpresa and ProdPreco.CodProduto = PrevendaProd.CodProduto  WHere PrevendaProd.PrecoCad is null Or PrevendaProd.PrecoCad =0");
            // Any pre-sale item whose code is still 0 or null takes the product's current ProdLoja
            // code for the same company.
            DataBase.ExecuteNonQuery("UPDATE DETNEW..PrevendaProd Set PrevendaProd.CodPrecificacao = ProdLoja.CodPrecificacao FROM DETNEW..PrevendaProd INNER JOIN DETNEW..ProdLoja ON ProdLoja.CodEmpresa = PrevendaProd.CodEmpresa and ProdLoja.CodProduto = PrevendaProd.CodProduto  WHere COALESCE(PrevendaProd.CodPrecificacao,0)=0");

            // The same reset for receipt lines in the range. The unqualified CodPrecificacao in
            // the WHERE is the ProdPrecificacao column from the LEFT JOIN, which is null when
            // CodPrecificacao_cf has no match.
            DataBase.ExecuteNonQuery(" UPDATE CAIXA..CupomFiscal Set CodPrecificacao_cf = 0 FROM CAIXA..CupomFiscal LEFT JOIN DETNEW..ProdPrecificacao ON  ProdPrecificacao.CodPrecificacao = CodPrecificacao_cf  WHere COALESCE(CodPrecificacao,0) =0  and CAST(DataHora_Cf as Date) between \'" + DataIni.ToString("dd/MM/yyyy") + "\' and \'" + DataFim.ToString("dd/MM/yyyy") + "\' ");
            // The same two ways of filling the price as for PrevendaProd, applied to receipt lines
            // whose PrecoCad_cf is null or 0, over every date.
            if (!PrecoCad)
                DataBase.ExecuteNonQuery("UPDATE CAIXA..CupomFiscal Set PrecoCad_cf = (CASE WHEN ProdPreco.PrecoPromocao >0  THEN (ProdPreco.PrecoPromocao / CASE WHEN COALESCE(ProdPreco.PPromMultiplo,0) <=1 THEN 1 ELSE ProdPreco.PPromMultiplo END ) ELSE ProdPreco.PrecoVenda END) FROM CAIXA..CupomFiscal INNER JOIN DETNEW..ProdPreco ON ProdPreco.CodEmpresa = CodEmpresa_cf and ProdPreco.CodProduto = CodProduto_cf  WHere COALESCE(PrecoCad_cf,0)=0");
            else
                DataBase.ExecuteNonQuery("UPDATE CAIXA..CupomFiscal Set PrecoCad_cf =  ProdPreco.PrecoVenda  FROM CAIXA..CupomFiscal INNER JOIN DETNEW..ProdPreco ON ProdPreco.CodEmpresa = CodEmpresa_cf and ProdPreco.CodProduto = CodProduto_cf  WHere COALESCE(PrecoCad_cf,0)=0");
            // Receipt lines left at code 0 or null get the ProdLoja code for their company and
            // product.
            DataBase.ExecuteNonQuery("UPDATE CAIXA..CupomFiscal Set CodPrecificacao_cf = ProdLoja.CodPrecificacao FROM CAIXA..CupomFiscal INNER JOIN DETNEW..ProdLoja ON ProdLoja.CodEmpresa = CodEmpresa_cf and ProdLoja.CodProduto = CodProduto_cf  WHere COALESCE(CodPrecificacao_cf,0) =0");
            // LogCaixa keeps its values encrypted. Col8_Lc is decrypted for the check, and the new
            // price is written back with ENCRYPTBYPASSPHRASE under the same pass phrase. The
            // product is matched by decrypting Col2_Lc. A Col8_Lc that is null or decrypts to 0.00
            // counts as missing.
            if (!PrecoCad)
                DataBase.ExecuteNonQuery("UPDATE CAIXA..LogCaixa Set Col8_Lc = ENCRYPTBYPASSPHRASE(@senhaSoldaren,CAST((CASE WHEN ProdPreco.PrecoPromocao >0  THEN (ProdPreco.PrecoPromocao / CASE WHEN COALESCE(ProdPreco.PPromMultiplo,0) <=1 THEN 1 ELSE ProdPreco.PPromMultiplo END ) ELSE ProdPreco.PrecoVenda END)as Varchar)) FROM CAIXA..LogCaixa INNER JOIN DETNEW..ProdPreco ON ProdPreco.CodEmpresa = CodEmpresa_Lc and ProdPreco.CodProduto = cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lc)) as varchar)  WHere COALESCE(cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col8_Lc)) as Numeric(18,2)),0.00)=0".Replace("@senhaSoldaren", Geral.Geral.GetSenha("SENHA_PLACEHOLDER")));
            else
                DataBase.ExecuteNonQuery("UPDATE CAIXA..LogCaixa Set Col8_Lc = ENCRYPTBYPASSPHRASE(@senhaSoldaren,CAST(ProdPreco.PrecoVenda as Varchar)) FROM CAIXA..LogCaixa INNER JOIN DETNEW..ProdPreco ON ProdPreco.CodEmpresa = CodEmpresa_Lc and ProdPreco.CodProduto = cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lc)) as varchar)  WHere COALESCE(cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col8_Lc)) as Numeric(18,2)),0.00)=0".Replace("@senhaSoldaren", Geral.Geral.GetSenha("SENHA_PLACEHOLDER")));
            
                // Only the staging and report steps are inside the try. An exception from the
                // updates above reaches the caller.
                try
                {
                    // The work table is emptied at the start of every run, before it is filled
                    // again.
                    DataBase.ExecuteNonQuery("delete from Caixa..TempCAIXA;");

                    // Stages one row per receipt and payment form. Valor4 is the source (1 for
                    // cupomformapagto, 2 for LogCaixaSoldaren), Chave the company, Valor1 the ECF
                    // or terminal, Valor2 the receipt number, Valor3 the form code with codes
                    // below 1 folded into 1, Valor6 the amount paid, Valor8 the due date, Valor10
                    // the sale date, and Valor5 the NSU cut to its first 24 characters by
                    // SUBSTRING from 0. A row qualifies when its due date is in range or its form
                    // is 4; form -3 is skipped.
                    string strInsert =
                    ("insert into Caixa..TempCAIXA(valor4,chave,Valor1,Valor2,Valor3,Valor6,Valor8,Valor10,valor5) " +
                    " select 1 as Tipo, codempresa_cfp, NroEcf_cfp, NroCupom_Cfp, (case when CodFPagto_Cfp < 1 then 1 else CodFPagto_Cfp end) as CodF, SUM(Valor_Cfp) as TotalFp, CAST(DATEADD(DAY, coalesce(prazo_fp, 0), DataHora_Cfp) as DATE) as DataVencimento, CAST(datahora_cfp as DATE), rtrim(SUBSTRING(nsu_cfp, 0, 25)) from Caixa..cupomformapagto " +
                    " LEFT join Caixa..formapagto on formapagto.Codigo_fp = CodFPagto_Cfp " +
                    " where CodEmpresa_cfp = @CodEmpresa and " +
                    " (CAST(DATEADD(DAY, coalesce(prazo_fp, 0), DataHora_Cfp) as DATE) between @DataIni and @DataFim or CodFPagto_Cfp=4) and " +
                    " CodFPagto_Cfp <> -3 and CAST(datahora_Cfp as DATE) >= \'" + DataIni.AddMonths(-6).ToString("01/MM/yyyy") + "\' " +
                    " group by   codempresa_cfp, NroEcf_cfp, NroCupom_Cfp, " +
                    " (case when CodFPagto_Cfp < 1 then 1 else CodFPagto_Cfp end)," +
                    " CAST(DATEADD(DAY, coalesce(prazo_fp, 0), DataHora_Cfp) as DATE)," +
                    " CAST(datahora_cfp as DATE),nsu_cfp " +
                    " UNION ALL " +
                    " select 2 as Tipo, codempresa_LCf,NroTerminal_Lcf,Numero_Lcf,(case when cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col1_Lcf)) as int) < 1 then 1 else cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col1_Lcf)) as int) end) as CodF," +
                    " SUM(cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col2_Lcf)) as numeric(18, 2))) as TotalFp," +
                    " CAST(DATEADD(DAY, coalesce(prazo_fp, 0), DataHora_Lcf) as DATE) as DataVencimento," +
                    " CAST(datahora_lcf as DATE),cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col3_Lcf)) as varchar) from Caixa..LogCaixaSoldaren " +
                    " LEFT join Caixa..formapagto on formapagto.Codigo_fp = cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col1_Lcf)) as int) " +
                    " where CodEmpresa_Lcf = @CodEmpresa and" +
                    " (CAST(DATEADD(DAY, coalesce(prazo_fp, 0), DataHora_Lcf) as DATE) between @DataIni and @DataFim " +
                    " or cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col1_Lcf)) as int) =4 ) and " +
                    " cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col1_Lcf)) as int) <> -3 "+
                    " and CAST(DataHora_Lcf as DATE) >= \'" + DataIni.AddMonths(-6).ToString("01/MM/yyyy") + "\' group by " +
                    " codempresa_LCf, NroTerminal_Lcf, Numero_Lcf, " +
                    " (case when cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col1_Lcf)) as int) < 1 then 1 else cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col1_Lcf)) as int) end)," +
                    " CAST(DATEADD(DAY, coalesce(prazo_fp, 0), DataHora_Lcf) as DATE)," +
                    " CAST(DataHora_Lcf as DATE),cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col3_Lcf)) as varchar);")
                    .Replace("@CodEmpresa", CodEmpresa.ToString())
                    .Replace("@DataIni", "\'" + DataIni.ToString("dd/MM/yyyy") + "\'")
                    .Replace("@DataFim", "\'" + DataFim.ToString("dd/MM/yyyy") + "\'")
                    .Replace("@senhaSoldaren", Geral.Geral.GetSenha("SENHA_PLACEHOLDER"));

                    // Sale dates are bounded below by the first day of the month six months before
                    // DataIni. A DataIni in month 8 keeps sales from day 1 of month 2 onward, so
                    // payments falling due in range for older sales are not staged.
                    DataBase.ExecuteNonQuery(strInsert);
                    // Valor7 is the receipt's full line total, taken from cupomfiscal or from the
                    // decrypted LogCaixa Col4_Lc. valor11 is the share of that total covered by
                    // the payment: 50 paid on a 200 receipt gives 0.25. A zero or missing total is
                    // replaced by 1. Valor9 takes the receipt's customer, but only for form 4
                    // rows, for the ComprasConvenio match next.
                    string StrAux =
                          ("update Caixa..TempCAIXA set Valor7 =(select SUM(precototal_Cf) from Caixa..cupomfiscal where CodEmpresa_cf = Chave and NroECF_cf = Valor1 and NroCupom_cf = Valor2) where Valor4 =\'1\';  \r\n"
                        + "                                                    update Caixa..TempCAIXA set Valor7 = (select SUM(cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col4_Lc)) as numeric(18, 2))) from Caixa..LogCaixa where CodEmpresa_Lc = Chave and NroTerminal_Lc = Valor1 and Numero_Lc = Valor2) where Valor4 = \'2\';  \r\n"
                        + "                                                    update Caixa..TempCAIXA set valor11 = (CAST( Valor6 as decimal(18,2))/ (case when  COALESCE(ISNULL( Valor7,0),0)=0 then  1  else valor7 end));  \r\n"
                        + "                                                    update Caixa..TempCAIXA set Valor9 = (select MAX(Cliente_cf) from Caixa..cupomfiscal where CodEmpresa_cf = Chave and NroECF_cf = Valor1 and NroCupom_cf = Valor2) where Valor4 = \'1\' and Valor3 = \'4\';  \r\n"
                        + "                                                    update Caixa..TempCAIXA set Valor9 = (select MAX(cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col5_Lc)) as int)) from Caixa..LogCaixa where CodEmpresa_Lc = Chave and NroTerminal_Lc = Valor1 and Numero_Lc = Valor2) where Valor4 = \'2\' and Valor3 = \'4\'; ")
                        .Replace("@CodEmpresa", CodEmpresa.ToString())
                        .Replace("@DataIni", "\'" + DataIni.ToString("dd/MM/yyyy") + "\'")
                        .Replace("@DataFim", "\'" + DataFim.ToString("dd/MM/yyyy") + "\'")
                        .Replace("@senhaSoldaren", Geral.Geral.GetSenha("SENHA_PLACEHOLDER"));

                    // The five updates run as one batch. They must come after the staging insert
                    // and before the form 4 swap, which reads Valor9.
                    DataBase.ExecuteNonQuery(StrAux);
                    // Form 4 rows with an NSU are copied with Valor4 = '3' when
                    // Historico..ComprasConvenio has a Status 'B' entry for the same
                    // authorisation, company and customer, with DataBaixa in the range; DataBaixa
                    // takes the Valor8 slot. The insert has no column list, so the select order
                    // must match the table's column order. Only the last literal of the
                    // concatenation goes through the Replace chain, and it holds the @DataIni and
                    // @DataFim tokens.
                    DataBase.ExecuteNonQuery(
                        "insert into caixa..TempCAIXA " +
                        " select Chave, Valor1, Valor2, Valor3, " +
                        "\'3\'," +
                        " Valor5,Valor6,Valor7,DataBaixa,Valor9,Valor10,valor11 " +
                        " from Caixa..TempCAIXA " +
                        " inner join Historico..ComprasConvenio on Autorizacao = Valor5 and CodEmpresa = Chave and CodPessoa = Valor9 " +
                        " where valor3 = \'4\' and CAST(coalesce(DataBaixa,\'01/01/2000\') as date) between @DataIni and @DataFim and Status = \'B\' and coalesce(Valor5,\'\')<> \'\'; "
                        .Replace("@CodEmpresa", CodEmpresa.ToString())
                        .Replace("@DataIni", "\'" + DataIni.ToString("dd/MM/yyyy") + "\'")
                        .Replace("@DataFim", "\'" + DataFim.ToString("dd/MM/yyyy") + "\'")
                        .Replace("@senhaSoldaren", Geral.Geral.GetSenha("SENHA_PLACEHOLDER")));

                    // The original form 4 rows with an NSU are then removed. Such payments count
                    // only through their copies, dated by DataBaixa, and not at all when no
                    // matching entry exists. Form 4 rows without an NSU stay as staged.
                    DataBase.ExecuteNonQuery("delete from Caixa..TempCAIXA where Valor3 =\'4\' and Valor4 <>\'3\' and coalesce(Valor5,\'\')<>\'\';");

                    // Each receipt line is inner-joined to its staged payments, so a receipt paid
                    // in two forms appears twice, once for each share. PrecoTotal is multiplied by
                    // valor11 and the date is replaced by the staged Valor8, so the date filter
                    // selects by due or entry date. Returned pre-sales join no staged row and
                    // enter by pre-sale date, with negated quantity and total.
                    StrAux =
                            "SET DATEFORMAT DMY;   " +
                            "select CodEmpresa," + ((Tipo == 0) ? " NroVendedor_Cf, isnull(NomeVendedor,\'\') as NomeVendedor" : "0 as NroVendedor_cf,\'TOTAL LOJA\' as NomeVendedor") + " ,Agrupador,Infocupom.CodPrecificacao,DescricaoPrecificacao,cast(SUM(Total) as numeric(18,2)) as Total, " +
                            " cast(sum(CASE WHEN TipoComissao = 1 THEN (Quantidade_cf * COALESCE(ComFaixa.Comissao,0) ) ELSE CASE WHEN TipoComissao = 0 THEN  (Total * (COALESCE(ComFaixa.Comissao,0)/100)) ELSE 0.00 END END) as numeric(18,6)) as Comissao, NomeFant,CNPJ ,ComFaixa.Faixa,ComFaixa.Comissao as Percentual ,@DataIni as DataInicial,@DataFim as DataFim " +
                            "    FROM " +
                            "     ( " +
                            "    SELECT Prodloja.CodEmpresa, NroVendedor_Cf,NomeVendedor,Agrupador,ProdPrecificacao.CodPrecificacao,ProdPrecificacao.DescricaoPrecificacao, " +
                            "   codproduto_cf, PrecoTotal_cf as Total,quantidade_cf,precocad_cf AS PrecoCad, " +
                            "   DescVenda, " +
                            "  (SELECT MIN(Faixa) FROM DETNEW..ProdPrecificacaoFaixaCom inner join DETNEW..ProdPrecificacaoSoldaren on ProdPrecificacaoSoldaren.CodPrecificacao = ProdPrecificacaoFaixaCom.CodPrecificacao and ProdPrecificacaoSoldaren.CodEmpresa = CodEmpresa_cf Where ProdPrecificacaoFaixaCom.CodPrecificacao = ProdPrecificacao.CodPrecificacao And CASE WHEN Faixa = 0 THEN (COALESCE(desconto,0) + COALESCE(descadic,0)) ELSE FAIXA END >= case when COALESCE(PRevendaPBM.CodPrograma,0) >0 THEN 0 ELSE DescVenda END) as FaixaDesc, case when PagaComissao = 0 then 3 else  ProdPrecificacao.TipoComissao end as TipoComissao, Empresanf.NomeFant,EmpresaNf.CNPJ,COALESCE(PRevendaPBM.CodPrograma,0) as CodPBM " +
                            "         from (  " +
                            "  select codempresa_cf,nrovendedor_cf,codproduto_cf,Quantidade_Cf,PrecoUnitario_Cf,((CASE WHEN PrecoTotal_cf = (Quantidade_cf *0.01) THEN  (Quantidade_Cf * PrecoUnitario_Cf) ELSE PrecoTotal_cf END) * COALESCE( valor11,1)) as PrecoTotal_cf,cast(valor8 as datetime) DataHora_Cf,Status_Cf,PrecoCad_cf,COALESCE(Prevenda_cf,0) as Prevenda_cf,CodPrecificacao_cf,cast((((((  PrecoTotal_cf  /Quantidade_Cf) / PrecoCad_cf)*100)-100)*-1) as numeric(18,2)) as DescVenda, Cliente_cf as CodPessoa from caixa..cupomfiscal   " +
                            "   inner join Caixa..TempCAIXA on codempresa_cf = Chave and NroECF_cf = Valor1 and NroCupom_cf = Valor2  " +
                            "  where CodEmpresa_cf = @CodEmpresa and Status_cf IN(\'F\', \'N\') " + (!string.IsNullOrEmpty(Exces) ? " AND Cliente_Cf not in(" + Exces + ")" : "") +
                            "   UNION ALL  select prevenda.codempresa,PrevendaProd.CodVendedor,CodProduto,QuantSol * -1,Preco * -1,(QuantSol * pliquido) * -1,Data,\'F\',PrecoCad,Prevenda.NumPrevenda,PrevendaProd.CodPrecificacao,cast(((((((QuantSol * pliquido) / QuantSol) / PrecoCad) * 100) - 100) * -1) as numeric(18, 2)), CodPessoa  from DETNEW..PreVenda inner join DETNEW..PreVendaProd on PreVendaProd.NumPrevenda = PreVenda.NumPrevenda and PrevendaProd.CodEmpresa = Prevenda.CodEmpresa " +
                            "  where Status = \'D\'  and CAST(Data as date) between @DataIni and @DataFim  AND Prevenda.CodEmpresa = @CodEmpresa  " + (!string.IsNullOrEmpty(Exces) ? " AND Prevenda.CodPessoa not in(" + Exces + ")" : "") + "     " +
                            "  UNION ALL  select codempresa_Lc, cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col1_Lc)) as int), cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col2_Lc)) as varchar), cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col3_Lc)) as int), cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col4_Lc)) as numeric(18, 2)) / cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col3_Lc)) as int), " +
                            "(cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col4_Lc)) as numeric(18, 2)) * COALESCE(valor11, 1))," +
                            "cast(valor8 as datetime),\'N\',cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col8_Lc)) as numeric(18, 2)),cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col7_Lc)) as int),cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col9_Lc)) as int), " +
                            "cast((((((cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col4_Lc)) as numeric(18, 2)) / cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col3_Lc)) as int)) / cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col8_Lc)) as numeric(18, 2)))*100)-100)*-1) as numeric(18,2)), cast( convert(varchar(20),DECRYPTBYPASSPHRASE(\'SENHA_PLACEHOLDER\',Col5_Lc)) as Numeric(18,0)) as cliente_cf from caixa..LogCaixa " +
                            " inner join Caixa..TempCAIXA on CodEmpresa_Lc = Chave and NroTerminal_Lc = Valor1 and Numero_Lc = Valor2  " +
                            "  where CodEmpresa_Lc = @CodEmpresa  " +
                            "  ) as InfoCupom " +
                            "inner join detnew..produto on produto.codproduto = codproduto_cf  " +
                            "inner join ProdLoja on ProdLoja.CodProduto = CodProduto_Cf AND ProdLoja.Codempresa = CodEmpresa_cf " +
                            "inner join prodprecificacao ON prodprecificacao.CodPrecificacao =  " + (ComissaoVenda ? " InfoCupom.CodPrecificacao_cf " : " ProdLoja.CodPrecificacao ") +
                            "     left join Vendedor on Vendedor.CodVendedor = NroVendedor_Cf " +
                            "     left join PreVendaPBM on PreVendaPBM.NumPrevenda = PreVenda_cf and PreVendaPBM.CodEmpresa = CodEmpresa_cf" +
                            "    INNER JOIN EMPRESANF ON EMPRESANF.CodEmpresa = CodEmpresa_cf" +
                            " where CodEmpresa_cf = @CodEmpresa and Status_cf IN(\'F\',\'N\') and Cast(DataHora_Cf as date) between @DataIni and @DataFim " +
                            " AND InfoCupom.CodPessoa NOT IN (SELECT CODPESSOA FROM DETNEW..Conveniados INNER JOIN HISTORICO..ExcessoesConvenio ON ExcessoesConvenio.CodConvenio = Conveniados.CodConvenio) " +
                            ")as InfoCupom " +
                            "left join detnew..prodprecificacaoFaixaCom as ComFaixa " +
                            "      on ComFaixa.CodPrecificacao = InfoCupom.CodPrecificacao " +
                            "      and ComFaixa.Faixa = InfoCupom.FaixaDesc " +
                            "   group by CodEmpresa " + ((Tipo == 0) ? ",NroVendedor_Cf,NomeVendedor " : "") + ",Agrupador,InfoCupom.CodPrecificacao,DescricaoPrecificacao,nomefant,CNPJ ,ComFaixa.Faixa,ComFaixa.Comissao " +
                            "   order by CodEmpresa,NomeVendedor,Agrupador,DescricaoPrecificacao,ComFaixa.Faixa;" +
                            "";
                        // @CodEmpresa goes in as a bare number and the dates as quoted dd/MM/yyyy
                        // text, so the DataInicial and DataFim output columns hold those same
                        // texts.
                        StrAux = StrAux
                        
                            .Replace("@CodEmpresa", CodEmpresa.ToString())
                            .Replace("@DataIni", "\'" + DataIni.ToString("dd/MM/yyyy") + "\'")
                            .Replace("@DataFim", "\'" + DataFim.ToString("dd/MM/yyyy") + "\'")
                            .Replace("@senhaSoldaren", Geral.Geral.GetSenha("SENHA_PLACEHOLDER"));

                    // GetDataTable runs the whole batch, SET DATEFORMAT DMY included, so the
                    // quoted dates are read day first.
                    DataTable TabelaSalva = DataBase.GetDataTable(StrAux);
                    return TabelaSalva;
                }
                catch (Exception E)
                {
                    // The message text is checked for "por zero". In that case a query lists the
                    // likely zero divisors in the range: receipt lines with PrecoCad_cf 0,
                    // LogCaixa lines whose decrypted Col4_Lc total is 0, and returned pre-sale
                    // items with QuantSol 0.
                    if (E.Message.Contains("por zero"))
                    {
                        // Each result becomes one text line naming the product or the pre-sale
                        // number. UNION also removes duplicate lines between the sources.
                        string strSql = ("select \'O produto :\'+ CAST(codproduto_cf as varchar) +\' - \' + Produto.DescricaoProduto +\' está com o preço de venda zero.\'  from ( "+
                                        "select distinct CodProduto_Cf from CAIXA..cupomfiscal where PrecoCad_cf = 0 and CodEmpresa_cf = @CodEmpresa and cast(DataHora_Cf as date) between @DataIni and @DataFim "+
                                        "UNION select distinct cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col2_Lc)) as varchar) from CAIXA..LogCaixa where cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col4_Lc)) as numeric(18, 2)) = 0 and CodEmpresa_Lc = @CodEmpresa "+
                                        "and cast(DataHora_Lc as date) between @DataIni and @DataFim ) as Venda inner join DETNEW..Produto on CodProduto_Cf = CodProduto UNION select \'A devolução da prevenda :\' + CAST(PreVenda.NumPrevenda as varchar) + \' tem um produto com quantidade zero.\'  from PreVenda "+
                                        "inner join PreVendaProd on PreVendaProd.CodEmpresa = PreVenda.CodEmpresa and PreVendaProd.NumPrevenda = PreVenda.NumPrevenda where PreVendaProd.QuantSol = 0 and PreVenda.Status = \'D\' and Prevenda.CodEmpresa = @CodEmpresa and cast(PreVenda.Data as DATE) between " +
                                        "@DataIni and @DataFim ")
                            .Replace("@CodEmpresa", CodEmpresa.ToString())
                            .Replace("@DataIni", "\'" + DataIni.ToString("dd/MM/yyyy") + "\'")
                            .Replace("@DataFim", "\'" + DataFim.ToString("dd/MM/yyyy") + "\'")
                            .Replace("@senhaSoldaren", Geral.Geral.GetSenha("SENHA_PLACEHOLDER"));
                        StringBuilder strRetorno = new StringBuilder();
                        IDataReader rsErro = DataBase.GetDataReader(strSql);
                        // The lines are joined with line breaks into one message. If the query
                        // finds nothing, the box shows empty text.
                        while (rsErro.Read())
                        {
                            strRetorno.AppendLine(Convert.ToString(rsErro.GetValue(0)));
                        }
                        MessageBox.Show(strRetorno.ToString());
                    }
                    else
                    {
                        // Any other error shows its message text unchanged.
                        MessageBox.Show(E.Message);
                    }
                // Both error paths return null, so a caller has to check for null before using the
                // table.
                return null;
                }
        }

        /// <summary>
        /// A commission report by sale date. It runs the same updates as MontaComissaoDataBaixa,
        /// except that it calls Pdv.LimparDuplicidades, and then reads sales directly, with no
        /// TempCAIXA staging and no payment-share factor. Rows are also grouped by product and sale
        /// day, so each row covers one product on one day for a seller, pricing rule and commission
        /// band. Errors are not caught here.
        /// </summary>
        public static DataTable MontaComissaoTemp(int CodEmpresa, DateTime DataIni, DateTime DataFim, string Exces = "", int Tipo = 0)
        {
            // Exces is normalised as in MontaComissaoDataBaixa. The query also drops customers
            // whose agreement is listed in HISTORICO..ExcessoesConvenio.
            Exces = ListaCodigos(Exces);
            DataBaseHelper DataBase = new DataBaseHelper();
            DataBase.LimparParametros();
            bool ComissaoVenda = ConfiguracaoGeral.W_USACOMISSAOVENDA == "1";
            bool PrecoCad = ConfiguracaoGeral.W_NCPROMPRCAD == "1";
            Pdv.LimparDuplicidades(CodEmpresa, 0, DateTime.Now.ToString("dd/MM/yyyy"));
            // These updates are the same statements as in MontaComissaoDataBaixa, in the same
            // order, so both reports read equally prepared sale data.
            DataBase.ExecuteNonQuery("UPDATE DETNEW..PrevendaProd Set PrevendaProd.CodPrecificacao = 0 FROM DETNEW..PrevendaProd INNER JOIN DETNEW..PreVenda  ON Prevenda.NumPrevenda = PrevendaProd.NumPrevenda and Prevenda.CodEmpresa = PrevendaProd.CodEmpresa LEFT JOIN DETNEW..ProdPrecificacao ON  ProdPrecificacao.CodPrecificacao = PrevendaProd.CodPrecificacao  WHere COALESCE(ProdPrecificacao.CodPrecificacao,0) =0  and CAST(Data as Date) between \'" + DataIni.ToString("dd/MM/yyyy") + "\' and \'" + DataFim.ToString("dd/MM/yyyy") + "\' ");
            if (!PrecoCad)
                DataBase.ExecuteNonQuery("UPDATE DETNEW..PrevendaProd Set PrecoCad = (CASE WHEN ProdPreco.PrecoPromocao >0   THEN (ProdPreco.PrecoPromocao / CASE WHEN COALESCE(ProdPreco.PPromMultiplo,0) <=1 THEN 1 ELSE ProdPreco.PPromMultiplo END ) ELSE ProdPreco.PrecoVenda END) FROM DETNEW..PrevendaProd INNER JOIN DETNEW..ProdPreco ON ProdPreco.CodEmpresa = PrevendaProd.CodEmpresa and ProdPreco.CodProduto = PrevendaProd.CodProduto  WHere PrevendaProd.PrecoCad is null Or PrevendaProd.PrecoCad =0");
            else
                DataBase.ExecuteNonQuery("UPDATE DETNEW..PrevendaProd Set PrecoCad =  ProdPreco.PrecoVenda FROM DETNEW..PrevendaProd INNER JOIN DETNEW..ProdPreco ON ProdPreco.CodEmpresa = PrevendaProd.CodEmpresa and ProdPreco.CodProduto = PrevendaProd.CodProduto  WHere PrevendaProd.PrecoCad is null Or PrevendaProd.PrecoCad =0");
            DataBase.ExecuteNonQuery("UPDATE DETNEW..PrevendaProd Set PrevendaProd.CodPrecificacao = ProdLoja.CodPrecificacao FROM DETNEW..PrevendaProd INNER JOIN DETNEW..ProdLoja ON ProdLoja.CodEmpresa = PrevendaProd.CodEmpresa and ProdLoja.CodProduto = PrevendaProd.CodProduto  WHere COALESCE(PrevendaProd.CodPrecificacao,0)=0");

            DataBase.ExecuteNonQuery(" UPDATE CAIXA..CupomFiscal Set CodPrecificacao_cf = 0 FROM CAIXA..CupomFiscal LEFT JOIN DETNEW..ProdPrecificacao ON  ProdPrecificacao.CodPrecificacao = CodPrecificacao_cf  WHere COALESCE(CodPrecificacao,0) =0  and CAST(DataHora_Cf as Date) between \'" + DataIni.ToString("dd/MM/yyyy") + "\' and \'" + DataFim.ToString("dd/MM/yyyy") + "\' ");
            if (!PrecoCad)
                DataBase.ExecuteNonQuery("UPDATE CAIXA..CupomFiscal Set PrecoCad_cf = (CASE WHEN ProdPreco.PrecoPromocao >0  THEN (ProdPreco.PrecoPromocao / CASE WHEN COALESCE(ProdPreco.PPromMultiplo,0) <=1 THEN 1 ELSE ProdPreco.PPromMultiplo END ) ELSE ProdPreco.PrecoVenda END) FROM CAIXA..CupomFiscal INNER JOIN DETNEW..ProdPreco ON ProdPreco.CodEmpresa = CodEmpresa_cf and ProdPreco.CodProduto = CodProduto_cf  WHere COALESCE(PrecoCad_cf,0)=0");
            else
                DataBase.ExecuteNonQuery("UPDATE CAIXA..CupomFiscal Set PrecoCad_cf =  ProdPreco.PrecoVenda  FROM CAIXA..CupomFiscal INNER JOIN DETNEW..ProdPreco ON ProdPreco.CodEmpresa = CodEmpresa_cf and ProdPreco.CodProduto = CodProduto_cf  WHere COALESCE(PrecoCad_cf,0)=0");
            DataBase.ExecuteNonQuery("UPDATE CAIXA..CupomFiscal Set CodPrecificacao_cf = ProdLoja.CodPrecificacao FROM CAIXA..CupomFiscal INNER JOIN DETNEW..ProdLoja ON ProdLoja.CodEmpresa = CodEmpresa_cf and ProdLoja.CodProduto = CodProduto_cf  WHere COALESCE(CodPrecificacao_cf,0) =0");
            if (!PrecoCad)
                DataBase.ExecuteNonQuery("UPDATE CAIXA..LogCaixa Set Col8_Lc = ENCRYPTBYPASSPHRASE(@senhaSoldaren,CAST((CASE WHEN ProdPreco.PrecoPromocao >0  THEN (ProdPreco.PrecoPromocao / CASE WHEN COALESCE(ProdPreco.PPromMultiplo,0) <=1 THEN 1 ELSE ProdPreco.PPromMultiplo END ) ELSE ProdPreco.PrecoVenda END)as Varchar)) FROM CAIXA..LogCaixa INNER JOIN DETNEW..ProdPreco ON ProdPreco.CodEmpresa = CodEmpresa_Lc and ProdPreco.CodProduto = cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lc)) as varchar)  WHere COALESCE(cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col8_Lc)) as Numeric(18,2)),0.00)=0".Replace("@senhaSoldaren", Geral.Geral.GetSenha("SENHA_PLACEHOLDER")));
            else
                DataBase.ExecuteNonQuery("UPDATE CAIXA..LogCaixa Set Col8_Lc = ENCRYPTBYPASSPHRASE(@senhaSoldaren,CAST(ProdPreco.PrecoVenda as Varchar)) FROM CAIXA..LogCaixa INNER JOIN DETNEW..ProdPreco ON ProdPreco.CodEmpresa = CodEmpresa_Lc and ProdPreco.CodProduto = cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lc)) as varchar)  WHere COALESCE(cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col8_Lc)) as Numeric(18,2)),0.00)=0".Replace("@senhaSoldaren", Geral.Geral.GetSenha("SENHA_PLACEHOLDER")));

            // DescVenda is the percentage below the registered price: a unit price of 90 against
            // PrecoCad 100 gives ((90 / 100) * 100 - 100) * -1 = 10.00. FaixaDesc is the smallest
            // band of the rule, among bands set for this company in ProdPrecificacaoSoldaren,
            // whose value (desconto + descadic when the band is 0) is at least DescVenda, or at
            // least 0 for PBM sales. Commission uses that band's rate: type 0 gives Total ×
            // Comissao / 100, so 150 at 2 gives 3.00, and type 1 gives quantity × Comissao.
            string StrAux =
                        "SET DATEFORMAT DMY;   " +
                        "select CodEmpresa," + ((Tipo == 0) ? " NroVendedor_Cf,NomeVendedor" : "0 as NroVendedor_cf,\'TOTAL LOJA\' as NomeVendedor") + " ,Agrupador,Infocupom.CodPrecificacao,DescricaoPrecificacao,cast(SUM(Total) as numeric(18,2)) as Total,  " +
                        "   convert( numeric(18,6) ,sum(CASE WHEN TipoComissao = 1 THEN (Quantidade_cf * COALESCE(ComFaixa.Comissao,0) ) ELSE CASE WHEN TipoComissao = 0 THEN (Total * (COALESCE(ComFaixa.Comissao,0)/100)) ELSE 0.00 END END)) as Comissao," +
                        "  NomeFant,CNPJ ,ComFaixa.Faixa,ComFaixa.Comissao as Percentual ,@DataIni as DataInicial,@DataFim as DataFim " +
                        "  FROM " +
                        "   ( " +
                        "   SELECT Prodloja.CodEmpresa, NroVendedor_Cf,NomeVendedor,Agrupador,ProdPrecificacao.CodPrecificacao,ProdPrecificacao.DescricaoPrecificacao, " +
                        "  codproduto_cf,DescricaoProduto, PrecoTotal_cf as Total,quantidade_cf,precocad_cf AS PrecoCad, " +
                        "  DescVenda, " +
                        " (SELECT MIN(Faixa) FROM DETNEW..ProdPrecificacaoFaixaCom inner join DETNEW..ProdPrecificacaoSoldaren on ProdPrecificacaoSoldaren.CodPrecificacao = ProdPrecificacaoFaixaCom.CodPrecificacao and ProdPrecificacaoSoldaren.CodEmpresa = CodEmpresa_cf Where ProdPrecificacaoFaixaCom.CodPrecificacao = ProdPrecificacao.CodPrecificacao And CASE WHEN Faixa = 0 THEN (COALESCE(desconto,0) + COALESCE(descadic,0)) ELSE FAIXA END >= case when COALESCE(PRevendaPBM.CodPrograma,0) >0 THEN 0 ELSE DescVenda END) as FaixaDesc,  " +
                        " case when PagaComissao = 0 then 3 else  ProdPrecificacao.TipoComissao end as TipoComissao, Empresanf.NomeFant,EmpresaNf.CNPJ,COALESCE(PRevendaPBM.CodPrograma,0) as CodPBM, CAST(DataHora_cf as date) as  DataHora_cf " +
                        "        from (       " +
                        " select codempresa_cf,nrovendedor_cf,codproduto_cf,Quantidade_Cf,PrecoUnitario_Cf,(CASE WHEN PrecoTotal_cf = (Quantidade_cf *0.01) THEN  (Quantidade_Cf * PrecoUnitario_Cf) ELSE PrecoTotal_cf END) as PrecoTotal_cf,DataHora_Cf,Status_Cf,PrecoCad_cf,COALESCE(Prevenda_cf,0) as Prevenda_cf,CodPrecificacao_cf,cast((((((  PrecoTotal_cf  /Quantidade_Cf) / PrecoCad_cf)*100)-100)*-1) as numeric(18,2)) as DescVenda, Cliente_cf as CodPessoa from caixa..cupomfiscal" +
                        "        where CodEmpresa_cf = @CodEmpresa and Status_cf IN(\'F\', \'N\') and CAST(DataHora_Cf as Date) between @DataIni and @DataFim  " + (!string.IsNullOrEmpty(Exces) ? " AND Cliente_Cf not in(" + Exces + ")" : "") +
                        "      UNION ALL     " +
                        "     select prevenda.codempresa,PreVendaProd.CodVendedor,CodProduto,QuantSol *-1,Preco*-1,(QuantSol *pliquido)*-1,Data,\'F\',PrecoCad,Prevenda.NumPrevenda,PrevendaProd.CodPrecificacao,cast(  ((((((QuantSol *pliquido) /QuantSol) / PrecoCad)*100)-100)*-1) as numeric(18,2)), CodPessoa  from DETNEW..PreVenda      " +
                        "      inner join DETNEW..PreVendaProd on PreVendaProd.NumPrevenda = PreVenda.NumPrevenda and PrevendaProd.CodEmpresa = Prevenda.CodEmpresa      " +
                        "      where Status =\'D\'       " +
                        "    and CAST(Data as date) between @DataIni and @DataFim " +
                        "    "
                        + "      AND Prevenda.CodEmpresa = @CodEmpresa  " + (!string.IsNullOrEmpty(Exces) ? " AND Prevenda.CodPessoa not in(" + Exces + ")" : "") +
                        " UNION ALL select codempresa_Lc,cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col1_Lc)) as int),cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lc)) as varchar),cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col3_Lc)) as int),cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col4_Lc)) as numeric(18,2)) / cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col3_Lc)) as int),cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col4_Lc)) as numeric(18,2)),DataHora_Lc,\'N\',cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col8_Lc)) as numeric(18,2)),cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col7_Lc)) as int),cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col9_Lc)) as int),cast((((((  cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col4_Lc)) as numeric(18,2))  /cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col3_Lc)) as int)) / cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col8_Lc)) as numeric(18,2)))*100)-100)*-1) as numeric(18,2)), cast( convert(varchar(20),DECRYPTBYPASSPHRASE(\'SENHA_PLACEHOLDER\',Col5_Lc)) as Numeric(18,0)) as cliente_cf from caixa..LogCaixa " +
                        "  where CodEmpresa_Lc = @CodEmpresa AND cast(DataHora_Lc as date) between @DataIni and @DataFim      " +
                        "      " +
                        "  ) as InfoCupom    inner join detnew..produto on produto.codproduto = codproduto_cf    " +
                        "   inner join ProdLoja on ProdLoja.CodProduto = CodProduto_Cf AND ProdLoja.Codempresa = CodEmpresa_cf       " +
                        "   inner join prodprecificacao ON prodprecificacao.CodPrecificacao =  " + (ComissaoVenda ? " InfoCupom.CodPrecificacao_cf " : " ProdLoja.CodPrecificacao ") +
                        "     left join Vendedor on Vendedor.CodVendedor = NroVendedor_Cf       " +
                        "    left join PreVendaPBM on PreVendaPBM.NumPrevenda = PreVenda_cf and PreVendaPBM.CodEmpresa = CodEmpresa_cf" +
                        "    INNER JOIN EMPRESANF ON EMPRESANF.CodEmpresa = CodEmpresa_cf     where CodEmpresa_cf = @CodEmpresa and Status_cf IN(\'F\',\'N\') and Cast(DataHora_Cf as date) between @DataIni and @DataFim " +
                        " AND InfoCupom.CodPessoa NOT IN ( SELECT CODPESSOA FROM DETNEW..Conveniados INNER JOIN HISTORICO..ExcessoesConvenio ON ExcessoesConvenio.CodConvenio = Conveniados.CodConvenio)" +
                        "  )as InfoCupom  " +
                        "  left join detnew..prodprecificacaoFaixaCom as ComFaixa   " +
                        "      on ComFaixa.CodPrecificacao = InfoCupom.CodPrecificacao   " +
                        "    and ComFaixa.Faixa = InfoCupom.FaixaDesc " +
                        "    group by CodEmpresa " + ((Tipo == 0) ? ",NroVendedor_Cf,NomeVendedor " : ", NroVendedor_cf ") + ",Agrupador,InfoCupom.CodPrecificacao,DescricaoPrecificacao,nomefant,CNPJ ,ComFaixa.Faixa,ComFaixa.Comissao,codproduto_cf,DescricaoProduto, DataHora_cf " +
                        "   order by CodEmpresa,NomeVendedor,Agrupador,DescricaoPrecificacao,ComFaixa.Faixa;";
            // The same substitution as in MontaComissaoDataBaixa: the company as a bare number,
            // dates quoted, and the pass phrase token swapped everywhere it appears.
            StrAux = StrAux
                .Replace("@CodEmpresa", CodEmpresa.ToString())
                .Replace("@DataIni", "\'" + DataIni.ToString("dd/MM/yyyy") + "\'")
                .Replace("@DataFim", "\'" + DataFim.ToString("dd/MM/yyyy") + "\'")
                .Replace("@senhaSoldaren", Geral.Geral.GetSenha("SENHA_PLACEHOLDER"));
            DataTable TabelaSalva = DataBase.GetDataTable(StrAux);
            return TabelaSalva;
        }

        /// <summary>
        /// A commission summary per seller, with G1 and G2 in separate columns. It runs the same
        /// sale-data updates, then computes commission per seller and Agrupador with the band rules
        /// of MontaComissaoTemp, rounding each to two decimals. It then pivots into TotalG1,
        /// ComissaoG1, TotalG2 and ComissaoG2, plus VendaGeral and ComissaoGeral summed over every
        /// Agrupador. It takes no exclusion list, and the pricing rule is joined through the code
        /// stored on each sale line.
        /// </summary>
        public static DataTable MontaComissaoSint(int CodEmpresa, DateTime DataIni, DateTime DataFim)
        {
            DataBaseHelper DataBase = new DataBaseHelper();
            DataBase.LimparParametros();
            bool ComissaoVenda = ConfiguracaoGeral.W_USACOMISSAOVENDA == "1";
            bool PrecoCad = ConfiguracaoGeral.W_NCPROMPRCAD == "1";
            Pdv.LimparDuplicidades(CodEmpresa, 0, DateTime.Now.ToString("dd/MM/yyyy"));
            DataBase.ExecuteNonQuery("UPDATE DETNEW..PrevendaProd Set PrevendaProd.CodPrecificacao = 0 FROM DETNEW..PrevendaProd INNER JOIN DETNEW..PreVenda  ON Prevenda.NumPrevenda = PrevendaProd.NumPrevenda and Prevenda.CodEmpresa = PrevendaProd.CodEmpresa LEFT JOIN DETNEW..ProdPrecificacao ON  ProdPrecificacao.CodPrecificacao = PrevendaProd.CodPrecificacao  WHere COALESCE(ProdPrecificacao.CodPrecificacao,0) =0  and CAST(Data as Date) between \'" + DataIni.ToString("dd/MM/yyyy") + "\' and \'" + DataFim.ToString("dd/MM/yyyy") + "\' ");
            // The branches are written in the opposite order to the other commission methods but
            // fill the same prices: PrecoVenda when the setting is on, the promotion-aware price
            // otherwise.
            if (PrecoCad)
                DataBase.ExecuteNonQuery("UPDATE DETNEW..PrevendaProd Set PrecoCad =  ProdPreco.PrecoVenda FROM DETNEW..PrevendaProd INNER JOIN DETNEW..ProdPreco ON ProdPreco.CodEmpresa = PrevendaProd.CodEmpresa and ProdPreco.CodProduto = PrevendaProd.CodProduto  WHere PrevendaProd.PrecoCad is null Or PrevendaProd.PrecoCad =0");
            else
                DataBase.ExecuteNonQuery("UPDATE DETNEW..PrevendaProd Set PrecoCad = (CASE WHEN ProdPreco.PrecoPromocao >0   THEN (ProdPreco.PrecoPromocao / CASE WHEN COALESCE(ProdPreco.PPromMultiplo,0) <=1 THEN 1 ELSE ProdPreco.PPromMultiplo END ) ELSE ProdPreco.PrecoVenda END) FROM DETNEW..PrevendaProd INNER JOIN DETNEW..ProdPreco ON ProdPreco.CodEmpresa = PrevendaProd.CodEmpresa and ProdPreco.CodProduto = PrevendaProd.CodProduto  WHere PrevendaProd.PrecoCad is null Or PrevendaProd.PrecoCad =0");
            DataBase.ExecuteNonQuery("UPDATE DETNEW..PrevendaProd Set PrevendaProd.CodPrecificacao = ProdLoja.CodPrecificacao FROM DETNEW..PrevendaProd INNER JOIN DETNEW..ProdLoja ON ProdLoja.CodEmpresa = PrevendaProd.CodEmpresa and ProdLoja.CodProduto = PrevendaProd.CodProduto  WHere COALESCE(PrevendaProd.CodPrecificacao,0)=0");
            DataBase.ExecuteNonQuery(" UPDATE CAIXA..CupomFiscal Set CodPrecificacao_cf = 0 FROM CAIXA..CupomFiscal LEFT JOIN DETNEW..ProdPrecificacao ON  ProdPrecificacao.CodPrecificacao = CodPrecificacao_cf  WHere COALESCE(CodPrecificacao,0) =0  and CAST(DataHora_Cf as Date) between \'" + DataIni.ToString("dd/MM/yyyy") + "\' and \'" + DataFim.ToString("dd/MM/yyyy") + "\' ");
            if (PrecoCad)
                DataBase.ExecuteNonQuery("UPDATE CAIXA..CupomFiscal Set PrecoCad_cf =  ProdPreco.PrecoVenda  FROM CAIXA..CupomFiscal INNER JOIN DETNEW..ProdPreco ON ProdPreco.CodEmpresa = CodEmpresa_cf and ProdPreco.CodProduto = CodProduto_cf  WHere COALESCE(PrecoCad_cf,0)=0");
            else
                DataBase.ExecuteNonQuery("UPDATE CAIXA..CupomFiscal Set PrecoCad_cf = (CASE WHEN ProdPreco.PrecoPromocao >0  THEN (ProdPreco.PrecoPromocao / CASE WHEN COALESCE(ProdPreco.PPromMultiplo,0) <=1 THEN 1 ELSE ProdPreco.PPromMultiplo END ) ELSE ProdPreco.PrecoVenda END) FROM CAIXA..CupomFiscal INNER JOIN DETNEW..ProdPreco ON ProdPreco.CodEmpresa = CodEmpresa_cf and ProdPreco.CodProduto = CodProduto_cf  WHere COALESCE(PrecoCad_cf,0)=0");
            DataBase.ExecuteNonQuery("UPDATE CAIXA..CupomFiscal Set CodPrecificacao_cf = ProdLoja.CodPrecificacao FROM CAIXA..CupomFiscal INNER JOIN DETNEW..ProdLoja ON ProdLoja.CodEmpresa = CodEmpresa_cf and ProdLoja.CodProduto = CodProduto_cf  WHere COALESCE(CodPrecificacao_cf,0) =0");

            // The union branches must line up column for column: company, seller, product,
            // quantity, unit price, total, date, status, PrecoCad, pre-sale, pricing code,
            // DescVenda. Lines whose Agrupador is neither G1 nor G2 count only in VendaGeral and
            // ComissaoGeral.
            string StrAux =
                        "SET DATEFORMAT DMY;  " +
                        "SELECT CodEmpresa, NroVendedor_Cf,NomeVendedor,SUM(CASE WHEN Agrupador =\'G1\' THEN Total ELSE 0 END) as TotalG1, SUM(CASE WHEN Agrupador =\'G1\' THEN comissao ELSE 0 END) as ComissaoG1, SUM(CASE WHEN Agrupador =\'G2\' THEN Total ELSE 0 END) as TotalG2, SUM(CASE WHEN Agrupador =\'G2\' THEN comissao ELSE 0 END) as ComissaoG2,NomeFant,SUM(Total) as VendaGeral,SUM(Comissao) as ComissaoGeral " +
                        "  from( " +
                        " select CodEmpresa, NroVendedor_Cf,NomeVendedor,Agrupador,cast(SUM(Total) as numeric(18,2)) as Total, " +
                        " cast(sum(CASE WHEN TipoComissao = 1 THEN (Quantidade_cf * COALESCE(ComFaixa.Comissao,0) ) ELSE CASE WHEN TipoComissao = 0 THEN  (Total * (COALESCE(ComFaixa.Comissao,0)/100)) ELSE 0.00 END END) as numeric(18,2)) as Comissao, NomeFant " +
                        " from( " +
                        "select Prodloja.CodEmpresa, NroVendedor_Cf,NomeVendedor,Agrupador,ProdPrecificacao.CodPrecificacao,ProdPrecificacao.DescricaoPrecificacao, " +
                        "codproduto_cf, PrecoTotal_cf as Total,quantidade_cf, " +
                        "PrecoCad_cf as PrecoCad, " +
                        "(SELECT MIN(Faixa) FROM DETNEW..ProdPrecificacaoFaixaCom inner join DETNEW..ProdPrecificacaoSoldaren on ProdPrecificacaoSoldaren.CodPrecificacao = ProdPrecificacaoFaixaCom.CodPrecificacao and ProdPrecificacaoSoldaren.CodEmpresa = CodEmpresa_cf Where ProdPrecificacaoFaixaCom.CodPrecificacao = ProdPrecificacao.CodPrecificacao And CASE WHEN Faixa = 0 THEN (COALESCE(desconto,0) + COALESCE(descadic,0)) ELSE FAIXA END >= case when COALESCE(PRevendaPBM.CodPrograma,0) >0 THEN 0 ELSE DescVenda END) as FaixaDesc, " +
                        " case when PagaComissao = 0 then 3 else ProdPrecificacao.TipoComissao end as TipoComissao, COALESCE(PRevendaPBM.CodPrograma,0) as CodPBM ,Empresanf.NomeFant   from ( " +
                        "select codempresa_cf,nrovendedor_cf,codproduto_cf,Quantidade_Cf,PrecoUnitario_Cf,(CASE WHEN PrecoTotal_cf = (Quantidade_cf *0.01) THEN  (Quantidade_Cf * PrecoUnitario_Cf) ELSE PrecoTotal_cf END) as PrecoTotal_cf ,DataHora_Cf,Status_Cf,PrecoCad_cf,COALESCE(Prevenda_cf,0) as Prevenda_cf,CodPrecificacao_cf,cast((((((  PrecoTotal_cf  /Quantidade_Cf) / PrecoCad_cf)*100)-100)*-1) as numeric(18,2)) as DescVenda from caixa..cupomfiscal" +
                        "      where codempresa_cf = @CodEmpresa and Status_cf IN(\'F\',\'N\') and CAST(DataHora_Cf as Date) between @DataIni and @DataFim " +
                        "      UNION ALL " +
                        "      select prevenda.codempresa,PreVendaProd.CodVendedor,CodProduto,QuantSol * -1,Preco*-1,(QuantSol *Pliquido)*-1,Data,\'F\',PrecoCad,PRevenda.NumPrevenda,PrevendaProd.CodPrecificacao,cast(  ((((((QuantSol *pliquido) /QuantSol) / PrecoCad)*100)-100)*-1) as numeric(18,2))  from DETNEW..PreVenda " +
                        "      inner join DETNEW..PreVendaProd on PreVendaProd.NumPrevenda = PreVenda.NumPrevenda and PrevendaProd.CodEmpresa = Prevenda.CodEmpresa " +
                        "      where Prevenda.CodEmpresa = @CodEmpresa and Status =\'D\' and CAST(Data as date) between @DataIni and @DataFim " +
                        "   UNION ALL select codempresa_Lc,cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col1_Lc)) as int),cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lc)) as varchar),cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col3_Lc)) as int),(cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col4_Lc)) as numeric(18,2)) / cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col3_Lc)) as int)),cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col4_Lc)) as numeric(18,2)),DataHora_Lc,\'N\',cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col8_Lc)) as numeric(18,2)),cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col7_Lc)) as int),cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col9_Lc)) as int),cast((((((  cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col4_Lc)) as numeric(18,2))  /cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col3_Lc)) as int)) / cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col8_Lc)) as numeric(18,2)))*100)-100)*-1) as numeric(18,2)) from caixa..LogCaixa " +
                        "  where CodEmpresa_Lc = @CodEmpresa AND cast(DataHora_Lc as date) between @DataIni and @DataFim " +
                        "      " +
                        "  ) as InfoCupom   inner join detnew..produto on produto.codproduto = codproduto_cf   " +
                        "    inner join ProdLoja on ProdLoja.CodProduto = CodProduto_Cf AND ProdLoja.Codempresa = CodEmpresa_cf   " +
                        "    inner join prodprecificacao ON prodprecificacao.CodPrecificacao = Infocupom.CodPrecificacao_cf   " +
                        "    left join Vendedor on Vendedor.CodVendedor = NroVendedor_Cf left join PreVendaPBM on PreVendaPBM.NumPrevenda = PreVenda_cf and PreVendaPBM.CodEmpresa = CodEmpresa_cf left join empresanf on empresanf.codempresa = prodloja.codempresa " +
                        "   where Prodloja.CodEmpresa = @CodEmpresa AND Status_cf IN(\'F\',\'N\') and Cast(DataHora_Cf as date) between @DataIni and @DataFim " +
                        "  )as Res" +
                        "    left join detnew..prodprecificacaoFaixaCom as ComFaixa on ComFaixa.CodPrecificacao = Res.CodPrecificacao and ComFaixa.Faixa = Res.FaixaDesc  group by CodEmpresa, NroVendedor_Cf,NomeVendedor,Agrupador,nomefant  " +
                        "  )as resul  group by CodEmpresa, NroVendedor_Cf,NomeVendedor,NomeFant order by CodEmpresa,NomeVendedor";
            // The company is inserted as a bare number and the dates as quoted dd/MM/yyyy text, as
            // in the other commission methods.
            StrAux = StrAux
                .Replace("@CodEmpresa", CodEmpresa.ToString())
                .Replace("@DataIni", "\'" + DataIni.ToString("dd/MM/yyyy") + "\'")
                .Replace("@DataFim", "\'" + DataFim.ToString("dd/MM/yyyy") + "\'")
                .Replace("@senhaSoldaren", Geral.Geral.GetSenha("SENHA_PLACEHOLDER"));
            DataTable TabelaSalva = DataBase.GetDataTable(StrAux);
            return TabelaSalva;
        }

        /// <summary>
        /// Lists sale lines sold below the lowest price that the rule's ProdPrecificacaoSoldaren
        /// row for the company allows. The floor is PrecoCad less desconto + descadic percent, less
        /// 0.05: PrecoCad 100 with 15% allowed gives 84.95, so a unit price of 84.90 is listed and
        /// 84.96 is not. With no such row the allowed discount is 100%, the floor becomes -0.05,
        /// and the line is not listed.
        /// </summary>
        public static DataTable VendaDescExcessivo(int CodEmpresa, DateTime DataIni, DateTime DataFim, string Exces = "")
        {
            DataBaseHelper DataBase = new DataBaseHelper();
            DataBase.LimparParametros();
            // PBM sales and sellers whose name starts with LOJA are left out. A returned pre-sale
            // line enters with a negative total, and the CASE flips its sign before dividing by
            // quantity, so the check compares positive unit prices. The receipt and pre-sale
            // branches are not filtered by company inside the union; the company limit is applied
            // on ProdLoja.CodEmpresa. UsrAprovou is empty when the line has no linked pre-sale.
            string StrAux =
                    "select NomeVendedor,DescricaoPrecificacao,CodProduto,Descricaoproduto,quantidade_cf as Qtd,Total,PrecoCad,DescontoCad as DescCad,DescontoVenda as DescVenda from ( " +
                    "select Prodloja.CodEmpresa, NroVendedor_Cf,NomeVendedor,ProdPrecificacao.DescricaoPrecificacao, " +
                    "codproduto_cf as CodProduto,descricaoproduto, PrecoTotal_cf as Total,quantidade_cf, " +
                    "PrecoCad_cf as PrecoCad,COALESCE((ProdPrecificacaoSoldaren.desconto +  ProdPrecificacaoSoldaren.descadic),100) as DescontoCad, " +
                    "cast((((((PrecoTotal_cf /Quantidade_Cf) / PrecoCad_cf)*100)-100)*-1) as numeric(18,2)) as DescontoVenda, " +
                    "CASE WHEN (PrecoTotal_cf *(case when PrecoTotal_cf <0" + "THEN -1 ELSE 1 END)  /Quantidade_Cf) " +
                    "<(PrecoCad_cf -(PrecoCad_cf * (COALESCE((ProdPrecificacaoSoldaren.desconto +  ProdPrecificacaoSoldaren.descadic),100)/100))-0.05) " +
                    "and coalesce(prevendapbm.codprograma,0) <=0 THEN  1 ELSE 0 END As ValorAbaixo,prevenda_cf, coalesce(prevenda.UsrAprovou,\'\') as UsrAprovou  " +
                    " from (   " +
                    "  select codempresa_cf,nrovendedor_cf,codproduto_cf,Quantidade_Cf,PrecoUnitario_Cf,(CASE WHEN PrecoTotal_cf = (Quantidade_cf *0.01) THEN  (Quantidade_Cf * PrecoUnitario_Cf) ELSE PrecoTotal_cf END) as PrecoTotal_cf ,DataHora_Cf,Status_Cf,PrecoCad_cf,PreVenda_cf from caixa..cupomfiscal" +
                    "    where Status_cf IN(\'F\',\'N\') and CAST(DataHora_Cf as Date) between @DataIni and @DataFim " +
                    "    UNION ALL " +
                    "     select prevenda.codempresa,PrevendaProd.CodVendedor,CodProduto,QuantSol,Preco*-1,(QuantSol *Pliquido)*-1,Data,\'F\',PrecoCad,PreVenda.NumPrevenda  from DETNEW..PreVenda " +
                    "     inner join DETNEW..PreVendaProd on PreVendaProd.NumPrevenda = PreVenda.NumPrevenda and PrevendaProd.CodEmpresa = Prevenda.CodEmpresa " +
                    "     where Status =\'D\' and CAST(Data as date) between @DataIni and @DataFim " +
                    "UNION ALL select codempresa_Lc,cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col1_Lc)) as int),cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lc)) as varchar),cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col3_Lc)) as int),cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col4_Lc)) as numeric(18,2)) / cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col3_Lc)) as int),cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col4_Lc)) as numeric(18,2)),DataHora_Lc,\'N\',cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col8_Lc)) as numeric(18,2)),cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col7_Lc)) as int) from caixa..LogCaixa " +
                    "  where CodEmpresa_Lc = @CodEmpresa AND cast(DataHora_Lc as date) between @DataIni and @DataFim " +
                    "      " +
                    "  ) as InfoCupom " +
                    "      inner join produto on Produto.CodProduto = CodProduto_cf  inner join ProdLoja on ProdLoja.CodProduto = CodProduto_Cf AND ProdLoja.Codempresa = CodEmpresa_cf " +
                    "      inner join prodprecificacao ON prodprecificacao.CodPrecificacao = Prodloja.CodPrecificacao " +
                    "      left join ProdPrecificacaoSoldaren ON ProdPrecificacaoSoldaren.CodPrecificacao = Prodloja.CodPrecificacao and ProdPrecificacaoSoldaren.CodEmpresa = CodEmpresa_cf  " +
                    "     left join Vendedor on Vendedor.CodVendedor = NroVendedor_Cf" +
                    "     left join empresanf on empresanf.codempresa = prodloja.codempresa" +
                    "     left join PreVenda on PreVenda.NumPrevenda = PreVenda_cf and PreVenda.CodEmpresa = CodEmpresa_cf" +
                    "     left join PreVendaPBM on PreVendaPBM.NumPrevenda = PreVenda_cf and PreVendaPBM.CodEmpresa = CodEmpresa_cf" +
                    "     where Prodloja.CodEmpresa like @CodEmpresa AND Status_cf IN(\'F\',\'N\') and cast(DataHora_Cf as date) between @DataIni and @DataFim" +
                    "     and NomeVendedor not like\'LOJA%\' " +
                    "     ) as res where ValorAbaixo =1 order by CodEmpresa,NomeVendedor,DescricaoPrecificacao,DescricaoProduto";
            // Here @CodEmpresa goes in as a quoted literal. The outer filter compares it with LIKE
            // and the LogCaixa branch with =.
            StrAux = StrAux
                .Replace("@CodEmpresa", "\'" + CodEmpresa.ToString() + "\'")
                .Replace("@DataIni", "\'" + DataIni.ToString("dd/MM/yyyy") + "\'")
                .Replace("@DataFim", "\'" + DataFim.ToString("dd/MM/yyyy") + "\'")
                .Replace("@senhaSoldaren", Geral.Geral.GetSenha("SENHA_PLACEHOLDER"));
            // Rows come ordered by company, seller, pricing rule and product description.
            DataTable TabelaSalva = DataBase.GetDataTable(StrAux);
            return TabelaSalva;
        }

        /// <summary>
        /// Returns the command that DbHelper.CriarComando builds for deleting the rule's row, with
        /// the code written into the text as an integer. ListaGeral is not touched, so Buscar(int)
        /// keeps returning a cached row after the delete.
        /// </summary>
        public static IDbCommand Delete(ProdPrecificacao precificacao)
        {
            return DbHelper.CriarComando("Delete From DETNEW..ProdPrecificacao Where CodPrecificacao = " + precificacao.CodPrecificacao.ToString());
        }

        /// <summary>
        /// Rewrites a comma list of codes as plain integers. Entries are split on commas, empty
        /// ones dropped, spaces and single quotes trimmed, and each one parsed as a long with the
        /// invariant culture, so " '12', 7,,003" becomes "12,7,3". Null or empty input comes back
        /// unchanged, and a list of only commas becomes an empty string. A non-numeric entry makes
        /// long.Parse throw FormatException, and one outside the long range throws
        /// OverflowException.
        /// </summary>
        private static string ListaCodigos(string lista)
        {
            if (string.IsNullOrEmpty(lista))
                return lista;
            return string.Join(",", lista.Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries)
                .Select(c => long.Parse(c.Trim().Trim('\''), NumberStyles.Integer, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture)));
        }
    }
}
