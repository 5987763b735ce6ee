/*
 * Reads and updates per-company, per-lot stock quantities held in ProdEstoque. Some readers join
 * Produto, and some add rows from the SNGPC and soldaren databases. Lookups return either one
 * object, a list or a dictionary keyed by product. Most readers swallow database errors and return
 * an empty result instead of throwing. AlterarEstoque is the only method that writes, building an
 * UPDATE whose new Quantidade depends on the change type.
 */
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Config;
using EvveTia.Classes.Geral;
using DalviZa.Db;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;

namespace EvveTia.Classes.Produtos
{
    [DataBase(NOME = "DETNEW..")]
    public class ProdEstoque
    {
        public ProdEstoque()
        {
            DataFabricacao = null;
            DataValidade = null;
        }

        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodEmpresa { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public long CodProduto { get; set; }
        public string Lote { get; set; }
        public int Quantidade { get; set; }
        public int QuantLocFisica { get; set; }

        /// <summary>
        /// Fields marked NAO_MAPEADA are filled only by BuscarServ and BuscarDistribuidorServ,
        /// which set them by hand from query columns.
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public string NomeEmpresa { get; set; }
        [Coluna(NAO_MAPEADA = true)]
        public int QuantEstVenc { get; set; }
        [Coluna(NAO_MAPEADA = true)]
        public DateTime? DataFabricacao { get; set; }
        public DateTime? DataValidade { get; set; }

        /// <summary>
        /// The sign of quantidade is dropped first, so the change type alone sets the direction: -5
        /// with SUBTRACAO and 5 with SUBTRACAO both produce "Quantidade - 5". With a non-empty
        /// Lote, only that lot is updated, compared in upper case. With an empty or null Lote,
        /// every lot of the product at that company is updated.
        /// </summary>
        public static void AlterarEstoque(int codLoja, long codProduto, int quantidade, eTipoAlteracaoEstoque alteracaoEstoque, string Lote = "")
        {
            var textCampo = string.Empty;
            if (quantidade.ToString().Contains("-"))
            {
                quantidade *= -1;
            }          
            switch (alteracaoEstoque)
            {
                case eTipoAlteracaoEstoque.ADICAO:
                    textCampo += string.Format(" (Quantidade + {0}) ", quantidade);
                    break;
                case eTipoAlteracaoEstoque.SUBTRACAO:
                    textCampo += string.Format(" (Quantidade - {0}) ", quantidade);
                    break;
                case eTipoAlteracaoEstoque.SUBSTITUICAO:
                    // SUBSTITUICAO sets the stored value to the absolute quantity, ignoring the
                    // current stock.
                    textCampo += string.Format(" ({0}) ", quantidade);
                    break;
                default:
                    // An undefined enum value throws before any database work, so nothing is
                    // updated.
                    throw new ArgumentOutOfRangeException("alteracaoEstoque", alteracaoEstoque, null);
            }

            var dbHelper = new DalviZa.Db.DbHelper();
            dbHelper.ExecuteNonQuery(DalviZa.Db.DbHelper.CriarComando(string.Format(
                    "Update DETNEW..ProdEstoque set Quantidade = {0} WHERE CodProduto = {1} AND CodEmpresa = {2} {3};",
                    textCampo, codProduto, codLoja, Lote?.Length > 0 ? " AND Lote = '" + Lote.TrataStringSql().ToUpper() + "'" : string.Empty), 120, CommandType.Text), eTipoReplicacao.REPLIC_REALIZADA
                        , null, true);


        }

        /// <summary>
        /// With Adm true, it sums only ProdEstoque. With Adm false, it restricts to products with
        /// MedControlado 'N' and appends SNGPC..Prod_Estoque totals with UNION ALL, so up to two
        /// rows can come back. Only the first row read is used, and QuantLocFisica is not copied.
        /// </summary>
        public static ProdEstoque Buscar(long CodProduto, int CodEmpresa, bool Adm)
        {
            var prodEstoque = new ProdEstoque();
            StringBuilder sql = new StringBuilder();
            if (Adm)
                sql.Append("select CodEmpresa,ProdEstoque.CodProduto,SUM(Quantidade) as Quantidade,SUM(QuantLocFisica) as QuantLocFisica from DETNEW..ProdEstoque inner join DETNEW..Produto on Produto.CodProduto = ProdEstoque.CodProduto  where ProdEstoque.CodEmpresa =" + CodEmpresa.ToString() + " AND ProdEstoque.CodProduto =" + CodProduto.ToString() + "  group by CodEmpresa,ProdEstoque.CodProduto   ");
            else
                sql.Append("select CodEmpresa,ProdEstoque.CodProduto,SUM(Quantidade) as Quantidade,SUM(QuantLocFisica) as QuantLocFisica from DETNEW..ProdEstoque inner join DETNEW..Produto on Produto.CodProduto = ProdEstoque.CodProduto  where Produto.MedControlado ='N' and ProdEstoque.CodEmpresa =" + CodEmpresa.ToString() + " AND ProdEstoque.CodProduto =" + CodProduto.ToString() + "  group by CodEmpresa,ProdEstoque.CodProduto  UNION ALL  select Loja_Est,CodProd_Est,SUM(Quantidade_Est),0 from SNGPC..Prod_Estoque where loja_est=" + CodEmpresa.ToString() + " AND CodProd_est =" + CodProduto.ToString() + " group by Loja_Est,CodProd_Est ");
            try
            {
                IDbCommand cmd = DAL.ObjectCommand();
                cmd.CommandText = sql.ToString();
                cmd.CommandTimeout = 60;
                cmd.Connection = DAL.ActiveConnection();
                // CloseConnection closes the connection from DAL.ActiveConnection when the reader
                // is disposed at the end of the using block.
                using (IDataReader reader = cmd.ExecuteReader(CommandBehavior.CloseConnection))

                if (reader != null)
                {
                    if (reader.Read())
                    {
                        prodEstoque = new ProdEstoque
                        {
                            CodEmpresa = Convert.ToInt32(reader.GetValue(0)),
                            CodProduto = Convert.ToInt64(reader.GetValue(1)),
                            Quantidade = Convert.ToInt32(reader.GetValue(2))
                        };
                    }
                }
            }
            catch { }
            // When there is no row or an exception is caught, this is the default instance, with
            // zero company, product and quantity.
            return prodEstoque;

        }

        /// <summary>
        /// Same single-row read as the overload above, restricted to one lot passed as a parameter.
        /// A null lot becomes an empty string, and Adm plays no part in the query.
        /// </summary>
        public static ProdEstoque Buscar(long CodProduto, int CodEmpresa, bool Adm, string Lotes)
        {
            var prodEstoque = new ProdEstoque();
            IDbCommand cmd = DbHelper.CriarComando("select CodEmpresa,ProdEstoque.CodProduto,SUM(Quantidade) as Quantidade,SUM(QuantLocFisica) as QuantLocFisica from DETNEW..ProdEstoque inner join DETNEW..Produto on Produto.CodProduto = ProdEstoque.CodProduto where ProdEstoque.CodEmpresa =" + CodEmpresa.ToString() + " AND ProdEstoque.CodProduto =" + CodProduto.ToString() + " and ProdEstoque.Lote = @Lote   group by CodEmpresa,ProdEstoque.CodProduto,ProdEstoque.Lote ", 120, CommandType.Text);
            cmd.AddParametros("@Lote", Lotes ?? string.Empty);
            try
            {
                using (IDataReader reader = new DbHelper().GetDataReader(cmd, false))

                if (reader != null)
                {
                    if (reader.Read())
                    {
                        prodEstoque = new ProdEstoque
                        {
                            CodEmpresa = Convert.ToInt32(reader.GetValue(0)),
                            CodProduto = Convert.ToInt64(reader.GetValue(1)),
                            Quantidade = Convert.ToInt32(reader.GetValue(2))
                        };
                    }
                }
            }
            catch { }
            return prodEstoque;

        }
        /// <summary>
        /// Returns one object per ProdEstoque row, so each lot stays separate with its raw
        /// Quantidade. Adm is not used, QuantLocFisica is selected but not copied, and errors yield
        /// whatever rows were read before the failure.
        /// </summary>
        public static List<ProdEstoque> BuscarLotes(long CodProduto, int CodEmpresa, bool Adm)
        {
            var prodEstoque = new List<ProdEstoque>();
            IDbCommand cmd = DbHelper.CriarComando("select CodEmpresa,ProdEstoque.CodProduto,lote,Quantidade as Quantidade,QuantLocFisica as QuantLocFisica from DETNEW..ProdEstoque inner join DETNEW..Produto on Produto.CodProduto = ProdEstoque.CodProduto  where ProdEstoque.CodEmpresa =" + CodEmpresa.ToString() + " AND ProdEstoque.CodProduto =" + CodProduto.ToString(), 120, CommandType.Text);
            try
            {
                using (IDataReader reader = new DbHelper().GetDataReader(cmd, false))

                if (reader != null)
                {
                    while (reader.Read())
                    {                        
                        prodEstoque.Add(new ProdEstoque
                        {
                            CodEmpresa = Convert.ToInt32(reader.GetValue(0)),
                            CodProduto = Convert.ToInt64(reader.GetValue(1)),
                            Lote = Convert.ToString(reader.GetValue(2)),
                            Quantidade = Convert.ToInt32(reader.GetValue(3))
                        });
                    }
                }
            }
            catch { }
            return prodEstoque;

        }

        public static List<ProdEstoque> Buscar(long CodProduto, bool ExibLote)
        {
            // Covers all companies at once. Under UNION ALL, the SNGPC rows take the first
            // SELECT's column names, which lets the name-based reads below map them too, with
            // QuantLocFisica fixed at 0.
            IDbCommand cmd = DbHelper.CriarComando("select CodEmpresa,ProdEstoque.CodProduto,SUM(Quantidade) as Quantidade,SUM(QuantLocFisica) as QuantLocFisica from DETNEW..ProdEstoque inner join DETNEW..Produto on Produto.CodProduto = ProdEstoque.CodProduto  where Produto.MedControlado ='N' and ProdEstoque.CodProduto =" + CodProduto.ToString() + "  group by CodEmpresa,ProdEstoque.CodProduto  UNION ALL  select Loja_Est,CodProd_Est,SUM(Quantidade_Est),0 from SNGPC..Prod_Estoque where CodProd_est =" + CodProduto.ToString() + " group by Loja_Est,CodProd_Est ", 120, CommandType.Text);
            var query = new DbHelper().GetDataTable(cmd, false);
            // A null table gives an empty list, so callers can iterate without a null check.
            if (query == null) return new List<ProdEstoque>();
            return query.Rows.Cast<DataRow>().Select(row => new ProdEstoque
            {
                CodEmpresa = row["CodEmpresa"].ToInt32(),
                Quantidade = row["Quantidade"].ToInt32(),
                QuantLocFisica = row["QuantLocFisica"].ToInt32(),
                CodProduto = row["CodProduto"].ToInt64()
            }).ToList();
        }

        /// <summary>
        /// Uses DAL.GetDataTableServ and adds, per company, the ProdProxVencimento QuantAtual
        /// total, or 0 through COALESCE. The final LINQ sort replaces the SQL ORDER BY: companies 3
        /// (QuantEstVenc 0), 1 (5) and 2 (0) come out as 2, 3, 1.
        /// </summary>
        public static List<ProdEstoque> BuscarServ(long CodProduto)
        {
            List<ProdEstoque> tabelaPreco = new List<ProdEstoque>();
            var query = DAL.GetDataTableServ(CommandSql.Select(@"SELECT ProdEstoque.CodEmpresa,NomeFant as NomeEmp,CodProduto,SUM(Quantidade) as Quantidade,COALESCE((SELECT SUM(QuantAtual) FROM DETNEW..ProdProxVencimento WHERE CodEmpresa = ProdEstoque.CodEmpresa And CodProduto = ProdEstoque.CodProduto),0) as QuantEstVenc FROM DETNEW..ProdEstoque INNER JOIN DETNEW..EMPRESANF ON EMPRESANF.CodEmpresa = ProdEstoque.CodEmpresa  Where  CodProduto =" + CodProduto.ToString() + " group by ProdEstoque.CodEmpresa,NomeFant,CodProduto ORDER BY ProdEstoque.CodEmpresa"));
            if (query != null)
            {
                for (int i = 0; i < query.Rows.Count; i++)
                    tabelaPreco.Add(new ProdEstoque { CodEmpresa = Convert.ToInt32(query.Rows[i].ItemArray.GetValue(0)), CodProduto = Convert.ToInt64(query.Rows[i].ItemArray.GetValue(2)), Quantidade = Convert.ToInt32(query.Rows[i].ItemArray.GetValue(3)), NomeEmpresa = Convert.ToString(query.Rows[i].ItemArray.GetValue(1)), QuantEstVenc = Convert.ToInt32(query.Rows[i].ItemArray.GetValue(4)) });
            }
            return tabelaPreco.OrderBy(b => b.QuantEstVenc).ThenBy(b => b.CodEmpresa).ToList();
        }
        public static List<ProdEstoque> BuscarDistribuidorServ(long CodProduto)
        {
            List<ProdEstoque> tabelaPreco = new List<ProdEstoque>();
            // The "0-#" format puts a literal hyphen before the last digit, so product 12345 is
            // sent as "1234-5". The hyphen is removed again when CodProduto is read back.
            var query = DAL.GetDataTableServ(CommandSql.Select(@"select Codigo_Dpe,Nome_Dpe,CodProduto_rit,Estoque_Idi from soldaren..pe_rankitens left join soldaren..pe_itensdist on coddist_rit = coddist_idi and codproduto_idi = codproddist_rit inner join SOLDAREN..DistribuidoresPe on Codigo_Dpe = Coddist_rit  where codproduto_rit = '" + $"{CodProduto:0-#}" + "' order by posicao_rit"));
            if (query != null)
            {
                // Every row gets the same CodEmpresa (Geral.Geral.NumeroLoja) and QuantEstVenc 0,
                // so the stable OrderBy below keeps the SQL posicao_rit order.
                for (int i = 0; i < query.Rows.Count; i++)
                    tabelaPreco.Add(new ProdEstoque { CodEmpresa = Geral.Geral.NumeroLoja, CodProduto = Convert.ToInt64(Convert.ToString(query.Rows[i].ItemArray.GetValue(2)).Replace("-", "")), Quantidade = Convert.ToInt32(query.Rows[i].ItemArray.GetValue(3)), NomeEmpresa = Convert.ToString(query.Rows[i].ItemArray.GetValue(1)), QuantEstVenc = 0 });
            }
            return tabelaPreco.OrderBy(b => b.QuantEstVenc).ThenBy(b => b.CodEmpresa).ToList();
        }

        /// <summary>
        /// Keys the result by CodProduto. GROUP BY guarantees one row per product for the given
        /// company, so Add never meets a duplicate key. COALESCE keeps a null QuantLocFisica from
        /// reaching Convert.ToInt32 as DBNull.
        /// </summary>
        public static Dictionary<long, ProdEstoque> BuscarDic(int CodEmpresa)
        {
            Dictionary<long, ProdEstoque> prodEstoque = new Dictionary<long, ProdEstoque>();
            IDbCommand cmd = DbHelper.CriarComando("SELECT CodEmpresa,CodProduto,SUM(Quantidade) as Quantidade,SUM(COALESCE(QuantLocFisica,0)) as QuantLocFisica FROM ProdEstoque Where  CodEmpresa = @CodEmpresa GROUP BY CodEmpresa,CodProduto", 120, CommandType.Text);
            cmd.AddParametros("@CodEmpresa", CodEmpresa);
            var dr = new DbHelper().GetDataReader(cmd, false);
            while (dr.Read())
                prodEstoque.Add(Convert.ToInt64(dr[1]), new ProdEstoque
                {
                    CodEmpresa = Convert.ToInt32(dr[0]),
                    CodProduto = Convert.ToInt32(dr[1]),
                    Quantidade = Convert.ToInt32(dr[2]),
                    QuantLocFisica = Convert.ToInt32(dr[3])
                });
            return prodEstoque;
        }

        /// <summary>
        /// Returns one object per lot row through GetListaObjetos, which maps the selected columns,
        /// including Lote, by name.
        /// </summary>
        public static List<ProdEstoque> Buscar(int codProduto)
        {
            var sql = new StringBuilder();
            sql.Append("SELECT CodEmpresa,CodProduto, ");
            sql.Append("Lote,Quantidade,QuantLocFisica ");
            sql.Append("FROM DETNEW..ProdEstoque ");
            sql.Append("Where CodProduto = @1 ");

            var cmd = DbHelper.CriarComando(sql.ToString(), 120, CommandType.Text);
            cmd.AddParametros("@1", codProduto);

            var dbHelper = new DbHelper();
            return dbHelper.GetListaObjetos<ProdEstoque>(cmd);
        }

        /// <summary>
        /// Isnull makes the sum 0 when no row matches rather than DBNull. The lot filter and its
        /// parameter are added only for a non-empty lote, and a null lote throws at lote.Length.
        /// </summary>
        public static int Estoque(long codProduto, int codEmpresa, string lote = "")
        {
            var sql = new StringBuilder();
            sql.Append("Select Isnull(Sum(Quantidade),0) From DETNEW..ProdEstoque where CodProduto = @codProduto And CodEmpresa = @codEmpresa ");
            if (lote.Length > 0) sql.Append("And Lote = @lote");

            var cmd = DbHelper.CriarComando(sql.ToString(), 120, CommandType.Text);
            cmd.AddParametros("@codProduto", codProduto);
            cmd.AddParametros("@codEmpresa", codEmpresa);
            if (lote.Length > 0)
                cmd.AddParametros("@lote", lote);

            var dbHelper = new DbHelper();
            return Convert.ToInt32(dbHelper.ExecuteScalar(cmd, false));
        }

        /// <summary>
        /// True when at least one row has this product, company and lot, all sent as parameters.
        /// </summary>
        public static bool ValidarLote(int codProduto, int codEmpresa, string lote)
        {
            var sql = new StringBuilder();
            sql.Append("Select Count(*) From DETNEW..ProdEstoque  where CodProduto = @codProduto  And CodEmpresa = @codEmpresa And Lote = @lote");

            var cmd = DbHelper.CriarComando(sql.ToString(), 120, CommandType.Text);
            cmd.Parameters.Add(DAL.ObjectParameter("@codProduto", codProduto));
            cmd.Parameters.Add(DAL.ObjectParameter("@codEmpresa", codEmpresa));
            cmd.Parameters.Add(DAL.ObjectParameter("@lote", lote));
            var dbHelper = new DbHelper();
            return Convert.ToInt32(dbHelper.ExecuteScalar(cmd, false)) > 0;
        }
    }
}
