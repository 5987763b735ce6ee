/*
 * Reads and writes per-store product prices: the class mirrors one price row per store and
 * product, and its static methods run the queries and updates against it. Read methods either go
 * through the generic mapper Gerenciador with a column list, or build SQL and map readers by hand.
 * The bulk writers split the incoming rows into pages of 300 and build one UPDATE…FROM…JOIN
 * (VALUES…) statement per page. Each statement applies the store's Overprice factor and caps the
 * result at the maximum price, with an optional restriction to the stores of a price zone.
 * GravarAlteracaoPrecosMargens also extends each edit to the other products of the same price
 * group and writes change history before it runs the price updates.
 */
using DalviZa.Db;
using DalviZa.Util;
using System;
using System.Collections.Generic;
using System.Data;
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Computadores;
using EvveTia.Classes.Config;
using EvveTia.Classes.Geral;
using System.Linq;
using System.Text;

namespace EvveTia.Classes.Produtos
{
    /// <summary>
    /// Every query below names its columns explicitly, so only those columns are populated on the
    /// returned objects; the others keep their defaults.
    /// </summary>
    [DataBase(NOME = "DETNEW..")]
    public class ProdPreco
    {
        public ProdPreco()
        {
            // Promotion validity starts at 1900-01-01 rather than null, so a freshly created
            // object always has a date value.
            DataValPromocao = new DateTime(1900, 1, 1);
        }
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodEmpresa { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodProduto { get; set; }
        /// <summary>
        /// Not a column of the price table; the queries that join EmpresaNF alias EmpresaNF.CodZona
        /// to this name.
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public int CodZonaPreco { get; set; }
        public DateTime? DataValPromocao { get; set; }
        public DateTime? DataInicioPromocao { get; set; }
        [Coluna(NAO_MAPEADA = true)]
        public string DescricaoProduto { get; set; }
        [Coluna(NAO_MAPEADA = true)]
        public float PercDesconto { get; set; }
        public float PerCom { get; set; }
        public int PPromMultiplo { get; set; }
        public float PrecoCusto { get; set; }
        public float PrecoFabrica { get; set; }
        public float PrecoMaximo { get; set; }
        public float PrecoPromocao { get; set; }
        public float PrecoVenda { get; set; }
        public float PrecoVenda2 { get; set; }
        public float PrecoVenda3 { get; set; }
        public float PrecoVenda4 { get; set; }
        public float PrecoDelimitador { get; set; }
        public float MarkupFixo { get; set; }

        /// <summary>
        /// Returns every price row for every store and product, unfiltered; MarkupFixo,
        /// PPromMultiplo and zone are not selected.
        /// </summary>
        public static List<ProdPreco> Buscar()
        {
            StringBuilder select = new StringBuilder("SELECT CodEmpresa,CodProduto,PrecoFabrica,PrecoCusto,PrecoVenda,PrecoMaximo,PrecoVenda2,PrecoVenda3,PrecoVenda4,PrecoPromocao,DataValPromocao,PerCom FROM ProdPreco ");

            return Gerenciador.ListT<ProdPreco>(select);
        }

        /// <summary>
        /// All stores' prices for one product, each with its store's zone from EmpresaNF in
        /// CodZonaPreco. The filter column name and its value go to Gerenciador.ListT as separate
        /// arguments instead of being written into the SQL text.
        /// </summary>
        public static List<ProdPreco> Buscar(int CodProduto)
        {
            StringBuilder select = new StringBuilder("SELECT ProdPreco.CodEmpresa,CodProduto,PrecoFabrica,PrecoCusto,PrecoVenda,PrecoMaximo,PrecoVenda2,PrecoVenda3,PrecoPromocao,DataValPromocao,PPromMultiplo,PrecoVenda4,PerCom,EmpresaNf.CodZona as CodZonaPreco, ProdPreco.MarkupFixo FROM ProdPreco INNER JOIN EmpresaNF on EmpresaNF.CodEmpresa = ProdPreco.CodEmpresa");
            StringBuilder where = new StringBuilder("CodProduto");

            return Gerenciador.ListT<ProdPreco>(select, where, new List<Object>() { CodProduto });
        }

        /// <summary>
        /// Single price row for a product in one store, or whatever GetObjeto returns when nothing
        /// matches; TOP 1 keeps it to one row. Both keys are formatted into the SQL text, and no
        /// parameters are added after the clear.
        /// </summary>
        public static ProdPreco BuscarPrecoProdutoPorLoja(long codProduto, int codEmpresa)
        {
            DataBaseHelper helper = new DataBaseHelper();
            helper.LimparParametros();

            return helper.GetObjeto<ProdPreco>(string.Format("SELECT Top 1 CodEmpresa,CodProduto,PrecoFabrica,PrecoCusto,PrecoVenda,PrecoMaximo,PrecoVenda2,PrecoVenda3,PrecoPromocao,PrecoVenda4,PerCom FROM ProdPreco where CodProduto = {0} and CodEmpresa = {1}", codProduto, codEmpresa));
        }
        
        /// <summary>
        /// Both arguments are comma-separated code lists placed inside IN (...). Each list passes
        /// through SomenteListaNumerica first, so only digits, commas, spaces and minus signs reach
        /// the SQL.
        /// </summary>
        public static List<ProdPreco> ListarPrecosProdutos(string listaProdutos, string listaEmpresas)
        {
            DbHelper helper = new DbHelper();

            IDbCommand cmd = DbHelper.CriarComando("SELECT CodEmpresa,CodProduto,PrecoFabrica,PrecoCusto,PrecoVenda,PrecoMaximo,PrecoVenda2,PrecoVenda3,PrecoVenda4,PrecoPromocao,DataValPromocao,PerCom FROM DETNEW..ProdPreco WHERE codproduto in (" + SomenteListaNumerica(listaProdutos) + ") AND CodEmpresa in (" + SomenteListaNumerica(listaEmpresas) + ") ", 120, CommandType.Text);
            
            return helper.GetListaObjetos<ProdPreco>(cmd);
        }

        /// <summary>
        /// Filters a code list character by character. For example "12, 34a;5" becomes "12, 345"
        /// because 'a' and ';' are dropped. A null or empty input comes back unchanged.
        /// </summary>
        private static string SomenteListaNumerica(string lista)
        {
            if (string.IsNullOrEmpty(lista))
                return lista;

            return new string(lista.Where(c => (c >= '0' && c <= '9') || c == ',' || c == ' ' || c == '-').ToArray());
        }

        /// <summary>
        /// The byte parameter is the only thing separating this overload from Buscar(int
        /// CodProduto). A call such as Buscar(5) with an int literal binds to the product lookup,
        /// so a byte value is needed to get every product of one store.
        /// </summary>
        public static List<ProdPreco> Buscar(byte CodEmpresa)
        {
            StringBuilder select = new StringBuilder("SELECT CodEmpresa,CodProduto,PrecoFabrica,PrecoCusto,PrecoVenda,PrecoMaximo,PrecoVenda2,PrecoVenda3,PrecoVenda4,PrecoPromocao,DataValPromocao,PerCom, MarkupFixo FROM ProdPreco ");
            StringBuilder where = new StringBuilder("CodEmpresa");

            return Gerenciador.ListT<ProdPreco>(select, where, new List<Object>() { CodEmpresa });
        }

        /// <summary>
        /// Like BuscarPrecoProdutoPorLoja, but it also fills CodZonaPreco through the EmpresaNF
        /// join. The store and product filter is formatted straight into the SELECT, and Find
        /// receives no separate where clause or values.
        /// </summary>
        public static ProdPreco Buscar(long CodProduto, int CodEmpresa)
        {
            StringBuilder select = new StringBuilder(string.Format("SELECT ProdPreco.CodEmpresa,CodProduto,PrecoFabrica,PrecoCusto,PrecoVenda,PrecoMaximo,PrecoVenda2,PrecoVenda3,PrecoVenda4,PerCom,EmpresaNf.CodZona as CodZonaPreco FROM ProdPreco INNER JOIN EmpresaNF on EmpresaNF.CodEmpresa = ProdPreco.CodEmpresa WHERE PRODPRECO.CODEMPRESA = {0} AND PRODPRECO.CODPRODUTO = {1}", CodEmpresa, CodProduto));
            StringBuilder where = new StringBuilder("CodEmpresa,CodProduto");

            return Gerenciador.Find<ProdPreco>(select, null, null);
        }

        /// <summary>
        /// Loads one store's prices into a dictionary keyed by product code, so callers can look
        /// prices up without scanning. Dictionary.Add throws if the same product appears twice, and
        /// the store filter plus the (CodEmpresa, CodProduto) key is what keeps each product unique
        /// here.
        /// </summary>
        public static Dictionary<long, ProdPreco> BuscarDic(int CodEmpresa)
        {
            Dictionary<long, ProdPreco> PrecoDicionario = new Dictionary<long, ProdPreco>();
            DbHelper helper = new DbHelper();
            IDataReader reader = helper.GetDataReader(DbHelper.CriarComando("SELECT CodEmpresa,CodProduto,PrecoFabrica,PrecoCusto,PrecoVenda,PrecoMaximo,PrecoVenda2,PrecoVenda3,PrecoVenda4,PerCom FROM ProdPreco  Where  CodEmpresa =" + CodEmpresa + ""));
            while (reader.Read() == true)
            {
                // Columns are read by position in the SELECT order (0 = CodEmpresa, 1 =
                // CodProduto, 2 = PrecoFabrica and so on), so reordering the SELECT changes which
                // field each value lands in. Convert.ToDecimal throws on a DBNull price.
                PrecoDicionario.Add(Convert.ToInt64(reader[1]), new ProdPreco()
                {
                    CodEmpresa = Convert.ToInt32(reader[0]),
                    CodProduto = Convert.ToInt32(reader[1]),
                    PrecoFabrica = Convert.ToDecimal(reader[2]).ToFloat(),
                    PrecoCusto = Convert.ToDecimal(reader[3]).ToFloat(),
                    PrecoVenda = Convert.ToDecimal(reader[4]).ToFloat(),
                    PrecoMaximo = Convert.ToDecimal(reader[5]).ToFloat(),
                    PrecoVenda2 = Convert.ToDecimal(reader[6]).ToFloat(),
                    PrecoVenda3 = Convert.ToDecimal(reader[7]).ToFloat(),
                    PrecoVenda4 = Convert.ToDecimal(reader[8]).ToFloat(),

                });

            }
            return PrecoDicionario;
        }

        public static void Delete(long codProduto)
        {
            StringBuilder comando = new StringBuilder();
            comando.Append("Delete From ProdPreco ");
            comando.Append("where CodProduto = @1 ");

            IDbCommand cmd = DAL.ObjectCommand();
            cmd.CommandText = comando.ToString();
            cmd.Parameters.Add(DAL.ObjectParameter("@1", codProduto));
            DAL.ExecuteNonQuery(cmd);
        }

        /// <summary>
        /// Adds one history record for a single field of a grid row. The row must have both the
        /// column named by campoAlterar and a matching "&lt;campo&gt;Antigo" column; for
        /// "PrecoVenda" it reads PrecoVenda as the new value and PrecoVendaAntigo as the old one,
        /// both formatted with two decimals. The date goes through a dd/MM/yyyy string so that
        /// DataAlt carries no time of day, and the time is kept separately in HoraAlt.
        /// </summary>
        private static void GeraHistoricoAltPrecos(List<AlteracoesProd> lstHistAltPreco, DataRowView row, string campoAlterar, int numLanc, string UsrAlt = "ADM", int CodZonaAlt = -1)
        {
            lstHistAltPreco.Add(new AlteracoesProd()
            {
                CodEmpresa = Geral.Geral.NumeroLoja,
                CodProduto = row["CodProduto"].ToInt32(),
                DataAlt = DateTime.Now.ToString("dd/MM/yyyy").ToDateTime(),
                DescCampo = campoAlterar,
                HoraAlt = DateTime.Now.ToString("HH:mm:ss"),
                NumLanc = numLanc,
                NumNF = numLanc.ToString(),
                Status = "F",
                UsuarioAlt = UsrAlt,
                ValorAntigo = row[campoAlterar + "Antigo"].ToDecimal().ToString("F2"),
                ValorNovo = row[campoAlterar].ToDecimal().ToString("F2"),
                CodZona = CodZonaAlt
            });
        }

        public static List<ProdPreco> GetItensGrupoPreco(int CodEmpresa, int CodGrupoPreco)
        {
            // Any failure, including a query error, ends in the catch and returns an empty list,
            // so callers cannot tell an error from a group with no products.
            try
            {
                StringBuilder comando = new StringBuilder();
                List<ProdPreco> lstProdGrupoPreco = new List<ProdPreco>();
                comando.Append("SELECT DISTINCT PP.CodProduto,PP.DescricaoProduto, PP.CodGrupoPreco,PPR.PrecoVenda,PPR.PrecoCusto,PPR.PrecoFabrica ");
                comando.Append(" From DETNEW..Produto PP ");
                comando.Append("INNER JOIN soldarenNEW..ProdPreco PPR ");
                comando.Append("ON PPR.CodProduto = PP.CodProduto ");
                comando.Append(" AND PPR.CodEmpresa =" + CodEmpresa + " ");
                comando.Append("WHERE PP.CodGrupoPreco IN(" + CodGrupoPreco + ") ");

                IDbCommand cmd = DAL.ObjectCommand();
                cmd.CommandText = comando.ToString();
                IDataReader resultado = DAL.GetDataReader(cmd);
                while (resultado.Read())
                {
                    // CodEmpresa is filled from the third column, which is PP.CodGrupoPreco, so in
                    // these objects it holds the price group code. GravarAlteracaoPrecosMargens
                    // groups siblings by comparing CodEmpresa for this reason.
                    lstProdGrupoPreco.Add(new ProdPreco()
                    {
                        CodProduto = Convert.ToInt32(resultado.GetValue(0)),
                        DescricaoProduto = Convert.ToString(resultado.GetValue(1)),
                        CodEmpresa = Convert.ToInt32(resultado.GetValue(2)),
                        PrecoVenda = Convert.ToSingle(resultado.GetValue(3)),
                        PrecoCusto = Convert.ToSingle(resultado.GetValue(4)),
                        PrecoFabrica = Convert.ToSingle(resultado.GetValue(5))
                    });
                }

                return lstProdGrupoPreco;
            }
            catch
            {
                return new List<ProdPreco>();
            }
        }


        public static void GravaPrecoPorGrupoPreco()
        {
        }

        /// <summary>
        /// Writes edited prices for many products at once. One UPDATE statement is built per page
        /// of 300 rows, and the pages run in order afterwards.
        /// </summary>
        public static void GravarAlteracaoPrecos(List<ProdutoAlteraPreco> lstDataView, int codZona, bool AltDataProm = false)
        {
            // The zone's store list is fetched before codZona is normalised. It is only used when
            // temzona stays true.
            bool temzona = ZonaPreco.TemZonas();
            string empresas = ZonaPreco.BuscaEmpZona(codZona).ToStringIn();

            // Any codZona of zero or below becomes -1, and -1 turns the zone filter off. The
            // UPDATE then reaches every store whose rows satisfy the joins.
            if (codZona <= 0)
                codZona = -1;
            if (codZona == -1)
                temzona = false;

            List<string> lstcmd = new List<string>();


            // Pages are numbered from 1 to indice, and each PaginacaoLista call returns one slice
            // of at most 300 rows.
            int indice = lstDataView.NumeroPaginaLista(300);
            for (int i = 1; i <= indice; i++)
            {
                List<ProdutoAlteraPreco> row = lstDataView.PaginacaoLista(300, i);
                int cont = 0;

                StringBuilder cmd = new StringBuilder();

                #region UPDATE COMANDO
                cmd.Append("UPDATE PP SET ");
                cmd.Append("PP.PrecoCusto = Tmp.PrecoCusto, ");
                cmd.Append("PP.PrecoFabrica = Tmp.PrecoFabrica, ");
                cmd.Append("PP.PrecoMaximo = Tmp.PrecoMaximo, ");

                //Trecho de código com o overprice aplicado
                cmd.Append("PP.PrecoVenda  = CASE WHEN Tmp.PrecoVenda  * PD.Overprice > Tmp.PrecoMaximo THEN Tmp.PrecoMaximo ELSE Tmp.PrecoVenda  * PD.Overprice END, ");
                // Each sale price is the incoming value times the store's Overprice, capped at the
                // incoming PrecoMaximo. For example 10.00 × 1.20 = 12.00 is above a maximum of
                // 11.00, so 11.00 is stored; with a maximum of 15.00 the value 12.00 is stored.
                cmd.Append("PP.PrecoVenda2 = CASE WHEN Tmp.PrecoVenda2 * PD.Overprice > Tmp.PrecoMaximo THEN Tmp.PrecoMaximo ELSE Tmp.PrecoVenda2 * PD.Overprice END, ");
                cmd.Append("PP.PrecoVenda3 = CASE WHEN Tmp.PrecoVenda3 * PD.Overprice > Tmp.PrecoMaximo THEN Tmp.PrecoMaximo ELSE Tmp.PrecoVenda3 * PD.Overprice END, ");
                cmd.Append("PP.PrecoVenda4 = CASE WHEN Tmp.PrecoVenda4 * PD.Overprice > Tmp.PrecoMaximo THEN Tmp.PrecoMaximo ELSE Tmp.PrecoVenda4 * PD.Overprice END, ");
                // The delimiter price is capped at the incoming PrecoVenda before overprice. For
                // example 9.00 × 1.20 = 10.80 against a PrecoVenda of 10.00 stores 10.00.
                cmd.Append("PP.PrecoDelimitador = CASE WHEN Tmp.PrecoDelimitador * PD.Overprice > Tmp.PrecoVenda THEN Tmp.PrecoVenda ELSE Tmp.PrecoDelimitador * PD.Overprice END, ");
                //OBS: O campo PrecoVenda foi a base para a criação da cláusula CASE.

                cmd.Append("PP.PrecoPromocao = Tmp.PrecoPromocao, ");
                cmd.Append("PP.PerCom = Tmp.PerCom ");
                // The promotion date column is added to SET, to each VALUES tuple and to the Tmp
                // column list only when AltDataProm is true. All three places must change together
                // or the column counts stop matching.
                if (AltDataProm)
                    cmd.Append(", PP.DataValPromocao = Tmp.DataValPromocao ");

                cmd.Append("FROM soldarenNEW..ProdPreco PP ");
                cmd.Append("JOIN ( ");
                cmd.Append("VALUES ");
                int cont2 = 0;
                #endregion

                foreach (var linha in row)
                {
                    cont++;
                    cont2++;

                    // Tuples are separated by commas, and the last tuple of the page is followed
                    // by a space, so the VALUES list closes without a trailing comma.
                    string sep = (cont < row.Count) ? "," : " ";

                    cmd.Append("(");

                    // The value order in each tuple must match the Tmp column list written after
                    // the loop: product, cost, factory, sale, maximum, promotion, sale 2, sale 3,
                    // commission, sale 4, delimiter.
                    cmd.Append(linha.CodProduto.ToString() + ",");

                    cmd.Append(linha.PrecoCusto.ToDecimal().ToString(Function.NumberFormat) + ",");
                    cmd.Append(linha.PrecoFabrica.ToDecimal().ToString(Function.NumberFormat) + ",");
                    cmd.Append(linha.PrecoVenda.ToDecimal().ToString(Function.NumberFormat) + ",");
                    cmd.Append(linha.PrecoMaximo.ToDecimal().ToString(Function.NumberFormat) + ",");
                    cmd.Append(linha.PrecoPromocao.ToDecimal().ToString(Function.NumberFormat) + ",");
                    cmd.Append(linha.PrecoVenda2.ToDecimal().ToString(Function.NumberFormat) + ",");
                    cmd.Append(linha.PrecoVenda3.ToDecimal().ToString(Function.NumberFormat) + ",");
                    cmd.Append(linha.PerCom.ToDecimal().ToString(Function.NumberFormat) + ",");
                    cmd.Append(linha.PrecoVenda4.ToDecimal().ToString(Function.NumberFormat) + ",");
                    cmd.Append(linha.PrecoDelimitador.ToDecimal().ToString(Function.NumberFormat) + "");
                    // The date is written as a quoted 'yyyyMMdd HH:mm:ss' literal built with the
                    // invariant culture, so the current culture cannot change the text.
                    if (AltDataProm)
                        cmd.Append("," + (string.IsNullOrEmpty(linha.DataValPromocao.ToString()) ? "NULL" : "'" + linha.DataValPromocao.ToString("yyyyMMdd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) + "'"));

                    cmd.Append(")" + sep);
                }

                cmd.Append(") Tmp (CodProduto,PrecoCusto,PrecoFabrica,PrecoVenda,PrecoMaximo,PrecoPromocao,PrecoVenda2,PrecoVenda3,PerCom,PrecoVenda4, PrecoDelimitador" + (AltDataProm ? ",DataValPromocao" : string.Empty) + ") ");
                // The join uses only CodProduto, so a tuple updates that product's row in every
                // store that passes the remaining joins and the optional zone filter.
                cmd.Append(" ON PP.CodProduto = Tmp.CodProduto ");
                cmd.Append("INNER JOIN ProdPrecificacaoSoldaren PD ON PD.CodEmpresa = PP.CodEmpresa ");
                // A row is updated only if its store has a pricing row and the product's ProdLoja
                // entry points at that same pricing code, because PD.Overprice comes from that
                // row.
                cmd.Append("INNER JOIN ProdLoja PL ON PD.CodEmpresa = PL.CodEmpresa AND PD.CodPrecificacao = PL.CodPrecificacao AND PL.CodProduto = PP.CodProduto AND PL.CodEmpresa = PP.CodEmpresa");

                if (temzona)
                    cmd.Append(" WHERE PP.CodEmpresa in(" + empresas + ") ");
                lstcmd.Add(cmd.ToString());
            }

            // Each page runs as its own command on a new DbHelper. If one fails, the pages that
            // ran before it have already been sent.
            try
            {
                foreach (var row in lstcmd)
                {
                    DbHelper helper = new DbHelper();
                    helper.ExecuteNonQuery(DbHelper.CriarComando(row, 120, CommandType.Text));
                }
            }
            catch (Exception ex)
            {
                // Callers receive a plain Exception with the original message and the original's
                // inner exception, not the original exception type.
                throw new Exception(ex.Message, ex.InnerException);
            }
        }

        /// <summary>
        /// Applies field-by-field edits, one UPDATE per AlteracoesProd, grouped into batches of up
        /// to 300 statements joined by semicolons. Each edit targets one column of one product in
        /// one store.
        /// </summary>
        public static void AlterarPrecoProduto(List<AlteracoesProd> prAlteracao)
        {
            if (prAlteracao.Count > 0)
            {
                List<string> lstCommTN = new List<string>();
                int indice = prAlteracao.NumeroPaginaLista(300);
                for (int i = 1; i <= indice; i++)
                {
                    StringBuilder cmd = new StringBuilder();
                    List<AlteracoesProd> row = prAlteracao.PaginacaoLista(300, i);
                    int key = 0;
                    int keyForeach = 0;
                    foreach (AlteracoesProd item in row)
                    {
                        key++;
                        keyForeach++;

                        if (item.ValorNovo.IsNumeric())
                        {
                            if (Math.Abs(Convert.ToDouble(item.ValorNovo) - Convert.ToDouble(item.ValorAntigo)) == 0)
                            {
                                continue;
                            }
                        }


                        // The column name goes inside brackets with any ']' doubled, and the value
                        // goes inside quotes with any single quote doubled. Numeric values pass
                        // through LimpaPrecoSql first. The result has the form UPDATE ... set
                        // [PrecoVenda] = '<value>' WHERE CodProduto = 7 and CodEmpresa = 3;
                        cmd.Append(string.Format("UPDATE DETNEW..ProdPreco set [{0}] = '{1}' WHERE CodProduto = {2} and CodEmpresa = {3};",
                                       item.DescCampo?.Replace("]", "]]"), (item.ValorNovo.IsNumeric() ? item.ValorNovo.LimpaPrecoSql() : item.ValorNovo)?.Replace("'", "''"), item.CodProduto, item.CodEmpresa));
                    }
                    // A page where every item was skipped adds no command.
                    if (cmd.Length > 0)
                        lstCommTN.Add(cmd.ToString());
                }
                try
                {
                    foreach (var row in lstCommTN)
                    {
                        DbHelper helper = new DbHelper();
                        helper.ExecuteNonQuery(DbHelper.CriarComando(row, 120, CommandType.Text));
                    }
                }
                catch (Exception ex)
                {
                    
                    throw new Exception(ex.Message, ex.InnerException);
                }
            }
        }
       
        /// <summary>
        /// Saves grid edits of prices and margins. It builds paged overprice UPDATEs like
        /// GravarAlteracaoPrecos, adds MarkupFixo, copies each edit to the other products in the
        /// same price group, and records history. The history is written before the UPDATEs run, so
        /// its old values come from the database as it was before this call.
        /// </summary>
        public static void GravarAlteracaoPrecosMargens(List<DataRowView> lstDataView, List<ProdPreco> lstProdGrupoPreco, String UsrAlt, int codZona = -1, bool entradaMargem = false, int codEmpresa = 0)
        {
            List<IDbCommand> lstCmd = new List<IDbCommand>();
            List<AlteracoesProd> histAlteracoes = new List<AlteracoesProd>();
            // One launch number is taken for the whole call and shared by every history record
            // built from the grid rows.
            int NumLanc = AlteracoesProd.ProxLanc();
            int indice = lstDataView.NumeroPaginaLista(300);

            bool temzona = ZonaPreco.TemZonas();
            List<int> empresas = new List<int>();

            // Zero or below means no zone and no store filter. A positive zone limits both the
            // UPDATE and the history to that zone's stores.
            if (codZona <= 0)
                codZona = -1;
            if (codZona == -1)
                temzona = false;
            else
                empresas = ZonaPreco.BuscaEmpZona(codZona);

            // When the call comes from a margin entry for a specific store, that store's zone
            // replaces the codZona argument. If the store has no positive zone, the values from
            // the previous step stay in force.
            if (entradaMargem && codEmpresa > 0)
            {
                codZona = ZonaPreco.BuscaCodigoZonaEmpresa(codEmpresa);
                if (codZona > 0)
                {
                    temzona = true;
                    empresas = ZonaPreco.BuscaEmpZona(codZona);
                }
            }

            for (int i = 1; i <= indice; i++)
            {
                List<DataRowView> row = lstDataView.PaginacaoLista(300, i);
                int cont = 0;
                string sep = "";

                #region UPDATE COMANDO
                StringBuilder cmd = new StringBuilder();
                cmd.Append("UPDATE PP SET ");
                cmd.Append("PP.PrecoCusto = Tmp.PrecoCusto, ");
                cmd.Append("PP.PrecoFabrica = Tmp.PrecoFabrica, ");
                cmd.Append("PP.PrecoMaximo = Tmp.PrecoMaximo, ");
                cmd.Append("PP.MarkupFixo = Tmp.MarkupFixo, ");
                cmd.Append("PP.PerCom = Tmp.PerCom, ");

                //Trecho de código com o overprice aplicado
                cmd.Append("PP.PrecoVenda  = CASE WHEN Tmp.PrecoVenda  * PD.Overprice > Tmp.PrecoMaximo THEN Tmp.PrecoMaximo ELSE Tmp.PrecoVenda  * PD.Overprice END, ");
                cmd.Append("PP.PrecoVenda2 = CASE WHEN Tmp.PrecoVenda2 * PD.Overprice > Tmp.PrecoMaximo THEN Tmp.PrecoMaximo ELSE Tmp.PrecoVenda2 * PD.Overprice END, ");
                cmd.Append("PP.PrecoVenda3 = CASE WHEN Tmp.PrecoVenda3 * PD.Overprice > Tmp.PrecoMaximo THEN Tmp.PrecoMaximo ELSE Tmp.PrecoVenda3 * PD.Overprice END, ");
                cmd.Append("PP.PrecoVenda4 = CASE WHEN Tmp.PrecoVenda4 * PD.Overprice > Tmp.PrecoMaximo THEN Tmp.PrecoMaximo ELSE Tmp.PrecoVenda4 * PD.Overprice END, ");
                cmd.Append("PP.PrecoDelimitador = CASE WHEN Tmp.PrecoDelimitador * PD.Overprice > Tmp.PrecoVenda THEN Tmp.PrecoVenda ELSE Tmp.PrecoDelimitador * PD.Overprice END, ");
                //OBS: O campo PrecoVenda foi a base para a criação da cláusula CASE.

                cmd.Append("PP.PrecoPromocao = Tmp.PrecoPromocao ");

                cmd.Append("FROM soldarenNEW..ProdPreco PP ");
                cmd.Append("JOIN ( ");
                cmd.Append("VALUES ");
                int cont2 = 0;
                #endregion

                foreach (DataRowView row2 in row)
                {
                    cont++;
                    cont2++;

                    // sep is also read in the group loop below, to work out how sibling tuples
                    // join onto the list.
                    sep = (cont < row.Count) ? "," : " ";

                    decimal PrecoMaximo = row2["PrecoMaximo"].ToDecimal();
                    decimal PrecoVenda = row2["PrecoVenda"].ToDecimal();
                    decimal PrecoFabrica = row2["PrecoFabrica"].ToDecimal();
                    decimal PrecoCusto = row2["PrecoCusto"].ToDecimal();
                    decimal PrecoVenda2 = row2["PrecoVenda2"].ToDecimal();
                    decimal PrecoVenda3 = row2["PrecoVenda3"].ToDecimal();
                    decimal PrecoVenda4 = row2["PrecoVenda4"].ToDecimal();
                    decimal PrecoDelimitador = row2["PrecoDelimitador"].ToDecimal();
                    // Values are read once per grid row and reused for the row's own tuple and for
                    // every sibling tuple in its price group.
                    decimal MarkupFixo = row2["MarkupFixo"].ToDecimal();

                    cmd.Append("(");
                    // Twelve values per tuple, in the same order as the Tmp column list written
                    // after the loop; MarkupFixo sits before PrecoDelimitador.
                    cmd.Append(row2["CodProduto"]?.ToString() + ",");
                    cmd.Append(PrecoCusto.ToString(Function.NumberFormat) + ",");
                    cmd.Append(PrecoFabrica.ToString(Function.NumberFormat) + ",");
                    cmd.Append(PrecoVenda.ToString(Function.NumberFormat) + ",");
                    cmd.Append(PrecoMaximo.ToString(Function.NumberFormat) + ",");
                    cmd.Append(row2["PrecoPromocao"].ToDecimal().ToString(Function.NumberFormat) + ",");
                    cmd.Append(PrecoVenda2.ToString(Function.NumberFormat) + ",");
                    cmd.Append(PrecoVenda3.ToString(Function.NumberFormat) + ",");
                    cmd.Append(row2["PerCom"].ToDecimal().ToString(Function.NumberFormat) + ",");
                    cmd.Append(PrecoVenda4.ToString(Function.NumberFormat) + ",");
                    cmd.Append(MarkupFixo.ToString(Function.NumberFormat) + ",");
                    cmd.Append(PrecoDelimitador.ToDecimal().ToString(Function.NumberFormat));
                    cmd.Append(")" + sep);

                    // lstProdGrupoPreco holds products with their price group code in CodEmpresa,
                    // as returned by GetItensGrupoPreco. A product that is not in the list gets no
                    // sibling tuples.
                    int indexGrupo = lstProdGrupoPreco.FindIndex(b => b.CodProduto == Convert.ToInt32(row2["CodProduto"]));
                    if (indexGrupo >= 0)
                    {
                        //Pega a lista de produtos daquele grupo
                        int CodGrupo = lstProdGrupoPreco[indexGrupo].CodEmpresa;
                        // All products of the same group; the edited product itself is skipped in
                        // the loop, so each sibling gets exactly one extra tuple per grid row.
                        var lstProd = lstProdGrupoPreco.FindAll(b => b.CodEmpresa == CodGrupo);

                        foreach (ProdPreco item in lstProd)
                        {
                            if (item.CodProduto == Convert.ToInt32(row2["CodProduto"]))
                                continue;
                            // Commas stay valid whichever row is last. When the grid row ended the
                            // page (sep is a space), each sibling tuple starts with a comma and
                            // ends with a space: "(A) ,(B) ,(C) ". Otherwise each tuple simply
                            // ends with a comma.
                            cmd.Append(((sep == " " ? "," : string.Empty) + "("));
                            cmd.Append(item.CodProduto.ToString() + ",");
                            cmd.Append(PrecoCusto.ToString(Function.NumberFormat) + ",");
                            cmd.Append(PrecoFabrica.ToString(Function.NumberFormat) + ",");
                            cmd.Append(PrecoVenda.ToString(Function.NumberFormat) + ",");
                            cmd.Append(PrecoMaximo.ToString(Function.NumberFormat) + ",");
                            cmd.Append(row2["PrecoPromocao"].ToDecimal().ToString(Function.NumberFormat) + ",");
                            // Siblings take sale prices 2–4 from the grid's suggested columns
                            // (Venda2Sugerido and so on), while cost, factory, sale, maximum,
                            // promotion, commission, markup and delimiter are copied from the
                            // edited row.
                            cmd.Append(row2["Venda2Sugerido"].ToDecimal().ToString(Function.NumberFormat) + ",");
                            cmd.Append(row2["Venda3Sugerido"].ToDecimal().ToString(Function.NumberFormat) + ",");
                            cmd.Append(row2["PerCom"].ToDecimal().ToString(Function.NumberFormat) + ",");
                            cmd.Append(row2["Venda4Sugerido"].ToDecimal().ToString(Function.NumberFormat) + ",");
                            cmd.Append(MarkupFixo.ToString(Function.NumberFormat) + ",");
                            cmd.Append(PrecoDelimitador.ToString(Function.NumberFormat));
                            cmd.Append(")" + sep);

                            // Sibling history compares the sibling's values in lstProdGrupoPreco
                            // with the new values. When that list comes from GetItensGrupoPreco,
                            // only PrecoVenda, PrecoCusto and PrecoFabrica are loaded, so the
                            // other fields compare against 0 and are logged whenever the new value
                            // is positive.
                            if (codZona == -1)
                            {
                                // PrecoVenda is always logged for a sibling. The other fields are
                                // logged only when the new value is positive and differs, and
                                // PrecoMaximo also has to be above the new PrecoVenda.
                                histAlteracoes.Add(AlteracoesProd.RetornaClasse(0, item.CodProduto, "PrecoVenda", 1, "0", item.PrecoVenda.ToString("0.00"), PrecoVenda.ToString("0.00"), UsrAlt, codZona));
                                if (PrecoFabrica > 0 && (decimal)item.PrecoFabrica != PrecoFabrica)
                                    histAlteracoes.Add(AlteracoesProd.RetornaClasse(0, item.CodProduto, "PrecoFabrica", 1, "0", item.PrecoFabrica.ToString("0.00"), PrecoFabrica.ToString("0.00"), UsrAlt, codZona));
                                if (PrecoCusto > 0 && (decimal)item.PrecoCusto != PrecoCusto)
                                    histAlteracoes.Add(AlteracoesProd.RetornaClasse(0, item.CodProduto, "PrecoCusto", 1, "0", item.PrecoCusto.ToString("0.00"), PrecoCusto.ToString("0.00"), UsrAlt, codZona));
                                if (PrecoMaximo > 0 && (decimal)item.PrecoMaximo != PrecoMaximo && PrecoMaximo > PrecoVenda)
                                    histAlteracoes.Add(AlteracoesProd.RetornaClasse(0, item.CodProduto, "PrecoMaximo", 1, "0", item.PrecoMaximo.ToString("0.00"), PrecoMaximo.ToString("0.00"), UsrAlt, codZona));
                                if (PrecoVenda2 > 0 && (decimal)item.PrecoVenda2 != PrecoVenda2)
                                    histAlteracoes.Add(AlteracoesProd.RetornaClasse(0, item.CodProduto, "PrecoVenda2", 1, "0", item.PrecoVenda2.ToString("0.00"), PrecoVenda2.ToString("0.00"), UsrAlt, codZona));
                                if (PrecoVenda3 > 0 && (decimal)item.PrecoVenda3 != PrecoVenda3)
                                    histAlteracoes.Add(AlteracoesProd.RetornaClasse(0, item.CodProduto, "PrecoVenda3", 1, "0", item.PrecoVenda3.ToString("0.00"), PrecoVenda3.ToString("0.00"), UsrAlt, codZona));
                                if (PrecoVenda4 > 0 && (decimal)item.PrecoVenda4 != PrecoVenda4)
                                    histAlteracoes.Add(AlteracoesProd.RetornaClasse(0, item.CodProduto, "PrecoVenda4", 1, "0", item.PrecoVenda4.ToString("0.00"), PrecoVenda4.ToString("0.00"), UsrAlt, codZona));
                                if (PrecoDelimitador > 0 && (decimal)item.PrecoDelimitador != PrecoDelimitador)
                                    histAlteracoes.Add(AlteracoesProd.RetornaClasse(0, item.CodProduto, "PrecoDelimitador", 1, "0", item.PrecoDelimitador.ToString("0.00"), PrecoDelimitador.ToString("0.00"), UsrAlt, codZona));
                                if (MarkupFixo > 0 && (decimal)item.MarkupFixo != MarkupFixo)
                                    histAlteracoes.Add(AlteracoesProd.RetornaClasse(0, item.CodProduto, "MarkupFixo", 1, "0", item.MarkupFixo.ToString("0.00"), MarkupFixo.ToString("0.00"), UsrAlt, codZona));
                            }
                            else
                            {
                                //Gravar alteração para a zona de preco
                                //Todas as empresas
                                foreach (int empresa in empresas)
                                {
                                    // With a zone, the same checks run once per store of the zone,
                                    // and the store code goes in the last argument where the
                                    // no-zone branch passes codZona.
                                    histAlteracoes.Add(AlteracoesProd.RetornaClasse(0, item.CodProduto, "PrecoVenda", 1, "0", item.PrecoVenda.ToString("0.00"), PrecoVenda.ToString("0.00"), UsrAlt, empresa));
                                    if (PrecoFabrica > 0 && (decimal)item.PrecoFabrica != PrecoFabrica)
                                        histAlteracoes.Add(AlteracoesProd.RetornaClasse(0, item.CodProduto, "PrecoFabrica", 1, "0", item.PrecoFabrica.ToString("0.00"), PrecoFabrica.ToString("0.00"), UsrAlt, empresa));
                                    if (PrecoCusto > 0 && (decimal)item.PrecoCusto != PrecoCusto)
                                        histAlteracoes.Add(AlteracoesProd.RetornaClasse(0, item.CodProduto, "PrecoCusto", 1, "0", item.PrecoCusto.ToString("0.00"), PrecoCusto.ToString("0.00"), UsrAlt, empresa));
                                    if (PrecoMaximo > 0 && (decimal)item.PrecoMaximo != PrecoMaximo && PrecoMaximo > PrecoVenda)
                                        histAlteracoes.Add(AlteracoesProd.RetornaClasse(0, item.CodProduto, "PrecoMaximo", 1, "0", item.PrecoMaximo.ToString("0.00"), PrecoMaximo.ToString("0.00"), UsrAlt, empresa));
                                    if (PrecoVenda2 > 0 && (decimal)item.PrecoVenda2 != PrecoVenda2)
                                        histAlteracoes.Add(AlteracoesProd.RetornaClasse(0, item.CodProduto, "PrecoVenda2", 1, "0", item.PrecoVenda2.ToString("0.00"), PrecoVenda2.ToString("0.00"), UsrAlt, empresa));
                                    if (PrecoVenda3 > 0 && (decimal)item.PrecoVenda3 != PrecoVenda3)
                                        histAlteracoes.Add(AlteracoesProd.RetornaClasse(0, item.CodProduto, "PrecoVenda3", 1, "0", item.PrecoVenda3.ToString("0.00"), PrecoVenda3.ToString("0.00"), UsrAlt, empresa));
                                    if (PrecoVenda4 > 0 && (decimal)item.PrecoVenda4 != PrecoVenda4)
                                        histAlteracoes.Add(AlteracoesProd.RetornaClasse(0, item.CodProduto, "PrecoVenda4", 1, "0", item.PrecoVenda4.ToString("0.00"), PrecoVenda4.ToString("0.00"), UsrAlt, empresa));
                                    if (PrecoDelimitador > 0 && (decimal)item.PrecoDelimitador != PrecoDelimitador)
                                        histAlteracoes.Add(AlteracoesProd.RetornaClasse(0, item.CodProduto, "PrecoDelimitador", 1, "0", item.PrecoDelimitador.ToString("0.00"), PrecoDelimitador.ToString("0.00"), UsrAlt, empresa));
                                    if (MarkupFixo > 0 && (decimal)item.MarkupFixo != MarkupFixo)
                                        histAlteracoes.Add(AlteracoesProd.RetornaClasse(0, item.CodProduto, "MarkupFixo", 1, "0", item.MarkupFixo.ToString("0.00"), MarkupFixo.ToString("0.00"), UsrAlt, empresa));

                                }
                            }
                        }
                    }


                    //Criar o Hist de Alteração
                    if (codZona == -1)
                    {
                        // The edited row's own history compares each field with its "Antigo"
                        // column and logs only the fields that changed, through
                        // GeraHistoricoAltPrecos.
                        if (row2["PrecoMaximo"].ToDecimal() != row2["PrecoMaximoAntigo"].ToDecimal())
                            GeraHistoricoAltPrecos(histAlteracoes, row2, "PrecoMaximo", NumLanc, UsrAlt, codZona);
                        if (row2["PrecoVenda"].ToDecimal() != row2["PrecoVendaAntigo"].ToDecimal())
                            GeraHistoricoAltPrecos(histAlteracoes, row2, "PrecoVenda", NumLanc, UsrAlt, codZona);
                        if (row2["PrecoPromocao"].ToDecimal() != row2["PrecoPromocaoAntigo"].ToDecimal())
                            GeraHistoricoAltPrecos(histAlteracoes, row2, "PrecoPromocao", NumLanc, UsrAlt, codZona);
                        if (row2["PrecoFabrica"].ToDecimal() != row2["PrecoFabricaAntigo"].ToDecimal())
                            GeraHistoricoAltPrecos(histAlteracoes, row2, "PrecoFabrica", NumLanc, UsrAlt, codZona);
                        if (row2["PrecoCusto"].ToDecimal() != row2["PrecoCustoAntigo"].ToDecimal())
                            GeraHistoricoAltPrecos(histAlteracoes, row2, "PrecoCusto", NumLanc, UsrAlt, codZona);
                        if (row2["PrecoVenda2"].ToDecimal() != row2["PrecoVenda2Antigo"].ToDecimal())
                            GeraHistoricoAltPrecos(histAlteracoes, row2, "PrecoVenda2", NumLanc, UsrAlt, codZona);
                        if (row2["PrecoVenda3"].ToDecimal() != row2["PrecoVenda3Antigo"].ToDecimal())
                            GeraHistoricoAltPrecos(histAlteracoes, row2, "PrecoVenda3", NumLanc, UsrAlt, codZona);
                        if (row2["PrecoVenda4"].ToDecimal() != row2["PrecoVenda4Antigo"].ToDecimal())
                            GeraHistoricoAltPrecos(histAlteracoes, row2, "PrecoVenda4", NumLanc, UsrAlt, codZona);
                        if (row2["PrecoDelimitador"].ToDecimal() != row2["PrecoDelimitadorAntigo"].ToDecimal())
                            GeraHistoricoAltPrecos(histAlteracoes, row2, "PrecoDelimitador", NumLanc, UsrAlt, codZona);
                        if (row2["MarkupFixo"].ToDecimal() != row2["MarkupFixoAntigo"].ToDecimal())
                            GeraHistoricoAltPrecos(histAlteracoes, row2, "MarkupFixo", NumLanc, UsrAlt, codZona);
                    }
                    else
                    {

                        // One set of records is produced per store in the zone.
                        // GeraHistoricoAltPrecos always sets CodEmpresa to the local store number,
                        // so the copies differ by the code passed as CodZonaAlt.
                        foreach (int empresa in empresas)
                        {
                            if (row2["PrecoMaximo"].ToDecimal() != row2["PrecoMaximoAntigo"].ToDecimal())
                                GeraHistoricoAltPrecos(histAlteracoes, row2, "PrecoMaximo", NumLanc, UsrAlt, codZona);
                            if (row2["PrecoVenda"].ToDecimal() != row2["PrecoVendaAntigo"].ToDecimal())
                                GeraHistoricoAltPrecos(histAlteracoes, row2, "PrecoVenda", NumLanc, UsrAlt, empresa);
                            if (row2["PrecoPromocao"].ToDecimal() != row2["PrecoPromocaoAntigo"].ToDecimal())
                                GeraHistoricoAltPrecos(histAlteracoes, row2, "PrecoPromocao", NumLanc, UsrAlt, empresa);
                            if (row2["PrecoFabrica"].ToDecimal() != row2["PrecoFabricaAntigo"].ToDecimal())
                                GeraHistoricoAltPrecos(histAlteracoes, row2, "PrecoFabrica", NumLanc, UsrAlt, empresa);
                            if (row2["PrecoCusto"].ToDecimal() != row2["PrecoCustoAntigo"].ToDecimal())
                                GeraHistoricoAltPrecos(histAlteracoes, row2, "PrecoCusto", NumLanc, UsrAlt, empresa);
                            if (row2["PrecoVenda2"].ToDecimal() != row2["PrecoVenda2Antigo"].ToDecimal())
                                GeraHistoricoAltPrecos(histAlteracoes, row2, "PrecoVenda2", NumLanc, UsrAlt, empresa);
                            if (row2["PrecoVenda3"].ToDecimal() != row2["PrecoVenda3Antigo"].ToDecimal())
                                GeraHistoricoAltPrecos(histAlteracoes, row2, "PrecoVenda3", NumLanc, UsrAlt, empresa);
                            if (row2["PrecoVenda4"].ToDecimal() != row2["PrecoVenda4Antigo"].ToDecimal())
                                GeraHistoricoAltPrecos(histAlteracoes, row2, "PrecoVenda4", NumLanc, UsrAlt, empresa);
                            if (row2["PrecoDelimitador"].ToDecimal() != row2["PrecoDelimitadorAntigo"].ToDecimal())
                                GeraHistoricoAltPrecos(histAlteracoes, row2, "PrecoDelimitador", NumLanc, UsrAlt, empresa);
                            if (row2["MarkupFixo"].ToDecimal() != row2["MarkupFixoAntigo"].ToDecimal())
                                GeraHistoricoAltPrecos(histAlteracoes, row2, "MarkupFixo", NumLanc, UsrAlt, codZona);

                        }
                    }
                }
                // This column list defines the meaning of each tuple position above. It must stay
                // in step with both the tuple building and the SET clause.
                cmd.Append(") Tmp (CodProduto, PrecoCusto, PrecoFabrica, PrecoVenda, PrecoMaximo, PrecoPromocao, PrecoVenda2, PrecoVenda3, percom, PrecoVenda4, MarkupFixo, PrecoDelimitador )");

                cmd.Append(" ON PP.CodProduto = Tmp.CodProduto ");
                cmd.Append("INNER JOIN soldarenNEW..ProdPrecificacaoSoldaren PD ON PD.CodEmpresa = PP.CodEmpresa ");
                cmd.Append("INNER JOIN soldarenNEW..ProdLoja PL ON PD.CodEmpresa = PL.CodEmpresa AND PD.CodPrecificacao = PL.CodPrecificacao AND PL.CodProduto = PP.CodProduto AND PL.CodEmpresa = PP.CodEmpresa");

                // The zone filter uses the same empresas list as the history, so updates and
                // history cover the same stores.
                if (temzona)
                    cmd.Append(" WHERE PP.CodEmpresa in(" + empresas.ToStringIn() + ")");

                //Prepara a execução no banco
                lstCmd.Add(DbHelper.CriarComando(cmd.ToString(), 120, CommandType.Text));
            }

            // Builds a comma-separated list of every edited product code across all pages, for the
            // query that loads current prices.
            StringBuilder codproduto = new StringBuilder();
            foreach (var row in lstDataView)
            {
                codproduto.Append(row["CodProduto"].ToString());
                codproduto.Append(", ");
            }
            // Removes the comma of the final ", " pair and leaves a trailing space, which
            // SomenteListaNumerica keeps. lstDataView must be non-empty here, otherwise there is
            // nothing to remove and Remove throws.
            codproduto = codproduto.Remove(codproduto.Length - 2, 1);




            #region BUSCA  NOVO HIST  


            // Without a zone, history is expanded over every store in EmpresaNf; with a zone, over
            // that zone's stores only.
            List<int> lstEmpresaProduto = codZona <= 0 ? EmpresaNf.Buscar().Select(x => x.CodEmpresa).ToList() : ZonaPreco.BuscaEmpZona(codZona);


            //Lista de empresas que foram atualizaos nas bordinats
            string listaEmpresa = String.Empty;
            foreach (int empresaProce in lstEmpresaProduto)
            {
                listaEmpresa += empresaProce.ToString() + ",";
            }

            // Drops the trailing comma, so the store list must contain at least one store for
            // Substring to work.
            listaEmpresa = listaEmpresa.Substring(0, listaEmpresa.Length - 1);
            //Verifica na lista de historico monde existe um produto que não houve mudanças 
            var codprodutoStr = codproduto.ToString();
            // Loads the current prices for all edited products in those stores. Because the UPDATE
            // commands have not run yet, these are the values from before the change.
            List<ProdPreco> lstPrecosAtAnt = ListarPrecosProdutos(codproduto.ToString(), listaEmpresa);
            List<AlteracoesProd> histhist = new List<AlteracoesProd>();
            // Each collected record becomes one record per store that actually has a price row for
            // the product. Stores without one are skipped, and Distinct removes duplicates
            // according to AlteracoesProd's own equality.
            foreach (AlteracoesProd item in histAlteracoes.Distinct())
            {
                foreach (int empresa in lstEmpresaProduto)
                {

                    ProdPreco produtoPreco = lstPrecosAtAnt.FirstOrDefault(i => i.CodProduto == item.CodProduto && i.CodEmpresa == empresa);
                    if (produtoPreco == null)
                        continue;
                    //Não existe um preco com esse produto nessa loja
                    AlteracoesProd newAltPreco = item.Clone();
                    newAltPreco.CodZona = codZona;
                    produtoPreco.CodZonaPreco = codZona;
                    // The old value is read by reflection from the ProdPreco property named in
                    // DescCampo. If no such property exists, the null-conditional chain makes
                    // ValorAntigo null instead of throwing.
                    newAltPreco.ValorAntigo = produtoPreco.GetType().GetProperty(item.DescCampo)?.GetValue(produtoPreco, null).ToString();
                    newAltPreco.CodEmpresa = empresa;



                    histhist.Add(newAltPreco);


                }

            }


            // The history is written first, and the price UPDATE commands run only after it.
            if (histhist.Count > 0)
            {
                DbHelper dbHelper = new DbHelper();
                dbHelper.ExecuteNonQueryLista(histhist);
            }


            #endregion

            // All paged UPDATE commands are handed over together as one list to
            // ExecuteNonQueryListaComandos.
            DbHelper helper = new DbHelper();
            helper.ExecuteNonQueryListaComandos(lstCmd);

        }

        /// <summary>
        /// Runs prepared commands through DAL.ExecuteListCommand with false as its second argument;
        /// the commands are built by the caller.
        /// </summary>
        public static void GravarCadastro(List<IDbCommand> lstCmd)
        {
            DAL.ExecuteListCommand(lstCmd, false);
        }

        /// <summary>
        /// Finds the product's most recent entry invoice across all stores, ordered by emission
        /// date, and returns the unit commercial value net of discount along with that date. For
        /// example a unit value of 10.00 with a discount of 1.50 returns 8.50.
        /// </summary>
        public static String2D UltPrecoEntrada(long codProduto)
        {
            DataTable dados = DAL.GetDataTable(CommandSql.Select(string.Format(
                "select top 1 " +
                "(ni.ValorUnitComer - ni.ValorDesconto) as ValorUnitComer," +
                "cast(n.DataEmissao as date) as ultEntrada " +
                "from DETNEW..NfEntradaItens ni " +
                "inner join DETNEW..NfEntradaCab n on n.ChaveNFE = ni.ChaveNFE " +
                "and n.CodEmpresa = ni.CodEmpresa " +
                "where CodProduto = {0} " +
                "order by n.DataEmissao desc", codProduto)));

            // The product code is formatted into the query. Only the first row is used because of
            // TOP 1 and the descending date order.
            if (dados.Rows.Count > 0)
            {
                return new String2D()
                {
                    Chave = codProduto,
                    Valor1 = dados.Rows[0]["ValorUnitComer"],
                    Valor2 = dados.Rows[0]["ultEntrada"]
                };
            }
            else
            {
                // With no entry invoice, the value is the text "0,00" and the date is the current
                // moment. Valor1 therefore holds a string here but the database value in the other
                // branch.
                return new String2D()
                {
                    Chave = codProduto,
                    Valor1 = "0,00",
                    Valor2 = DateTime.Now
                };
            }
        }

        /// <summary>
        /// Average unit purchase cost (TotalItem / Quantidade) over entry items whose header
        /// DataLanc falls in the last three months of server time, cast to two decimals. For
        /// example items of 100.00 for 10 units and 60.00 for 4 units average (10.00 + 15.00) / 2 =
        /// 12.50.
        /// </summary>
        public static decimal MediaCompraUltTrezMeses(long codProduto, int codEmpresa)
        {
            DbHelper helper = new DbHelper();

            // A codEmpresa of 0 or above restricts the average to that store, and a negative value
            // averages across all stores. Grouping by product returns at most one row.
            var dt = helper.GetDataTable(DbHelper.CriarComando(
              string.Format(@"select i.codproduto, CAST(AVG(TotalItem/i.Quantidade) as decimal(18,2)) 
                                                                        from DETNEW..NfEntradaItens i
                                                                        inner join DETNEW..NfEntradaCab cab on cab.NumLanc = i.NumLanc and cab.CodEmpresa = i.CodEmpresa and cab.ChaveNFE = i.ChaveNFE
                                                                        where i.CodProduto = {0}  {1} and cab.DataLanc between  DATEADD(MONTH, -3, GETDATE()) AND GETDATE()
                                                                        group by CodProduto ", codProduto, codEmpresa >= 0 ? string.Format("AND i.CodEmpresa = {0}", codEmpresa) : string.Empty)
            , 120, CommandType.Text), false);

            // No matching purchases in the period returns 0, not an error.
            if (dt.Rows.Count <= 0)
            {
                return 0;
            }
            else
            {
                // Column 1 holds the average; column 0 is the product code.
                return dt.Rows[0][1]?.ToDecimal() ?? 0;
            }

        }
    }
}
