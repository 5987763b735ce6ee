/*
 * Reads and writes per-company product rows of ProdLoja, keyed by CodEmpresa plus CodProduto.
 * Several lookups hand a field list built from a blank instance to Gerenciador along with key
 * names and values. Others write SQL by hand and map columns by position. The class also updates
 * Status for many products in one statement and reads price-update permissions joined from
 * ProdPrecificacaoSoldaren. Coluna attributes mark the key columns and the properties that have no
 * column.
 */
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Config;
using DalviZa.Db;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;

namespace EvveTia.Classes.Produtos
{

    [DataBase(NOME = "DETNEW..")]
    public class ProdLoja
    {
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodEmpresa { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodProduto { get; set; }
        public int CodComissao { get; set; }
        public string Classe { get; set; }
        public float Demanda { get; set; } = 0;
        public string CodSecao { get; set; }
        public int CodPrecificacao { get; set; } = 0;


        public DateTime DataUltEntrada { get; set; }
        public DateTime DataUltSaida { get; set; }
        public string Status { get; set; }
        /// <summary>
        /// Produto, Texto, RazaoSocial and EMPRESA are marked not mapped. Of these, only
        /// RazaoSocial is filled here, by the join in Buscar(long).
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public Produto Produto { get; set; }
        [Coluna(NAO_MAPEADA = true)]
        public string Texto { get; set; }
        [Coluna(NAO_MAPEADA = true)]
        public string RazaoSocial { get; set; } = string.Empty;
        [Coluna(NAO_MAPEADA = true)]
        public string EMPRESA => $"{CodEmpresa} | {this.RazaoSocial}";
        public bool DemandaFixa { get; set; }

        #region Static

        public static List<ProdLoja> Buscar()
        {

            // Returns every ProdLoja row of all companies, with no filter.
            return Gerenciador.ListT<ProdLoja>(CommandSql.SelectObjectToFieldsSql(new ProdLoja()));
        }

        public static List<ProdLoja> Buscar(long codProduto)
        {
            StringBuilder sql = new StringBuilder();
            // The LEFT JOIN keeps product rows that have no EmpresaNf match, and those rows read
            // RazaoSocial from a NULL column. A call with an int argument binds to Buscar(int
            // codEmpresa) instead, so pass a long to search by product.
            sql.Append("Select PL.CodEmpresa, EMP.RazaoSocial, CodProduto,CodComissao, Classe, Demanda, CodSecao, CodPrecificacao, DataUltEntrada, DataUltSaida, Status,  DemandaFixa From ProdLoja pl " +
                        "LEFT JOIN EmpresaNf EMP ON EMP.CodEmpresa = PL.CodEmpresa " +
                        " Where CodProduto = @1 ");
            IDbCommand cmd = DAL.ObjectCommand();
            cmd.CommandText = sql.ToString();
            cmd.Parameters.Add(DAL.ObjectParameter("@1", codProduto));
            return Gerenciador.ListT<ProdLoja>(cmd);
        }

        /// <summary>
        /// Builds a map of one company's rows keyed by CodProduto. Dictionary.Add throws when a
        /// CodProduto appears twice. DemandaFixa is not selected and stays false.
        /// </summary>
        public static Dictionary<long,ProdLoja> BuscarDic(int CodEmpresa)
        {
            StringBuilder sql = new StringBuilder();
            sql.Append("Select CodEmpresa,CodProduto,CodComissao, "); 
            sql.Append("Classe,Demanda,CodSecao,CodPrecificacao, "); 
            sql.Append("DataUltEntrada,DataUltSaida,Status ");
            sql.Append("From ProdLoja ");
            sql.Append("Where CodEmpresa =  " + CodEmpresa);
            Dictionary<long,ProdLoja> dc =new Dictionary<long, ProdLoja>();
            StringBuilder Texto = new StringBuilder();
            using (IDataReader dr = DAL.GetDataReader(CommandSql.Select(sql.ToString())))
            while (dr.Read())
            {
                // Columns are read by position, matching the order of the select above. Demanda is
                // read as decimal and then turned into float, and a NULL in a numeric or date
                // column makes its Convert call throw.
                dc.Add(Convert.ToInt64(dr[1]),new ProdLoja()
                {
                    CodEmpresa = Convert.ToInt32(dr[0]),
                    CodProduto = Convert.ToInt32(dr[1]),
                    CodComissao = Convert.ToInt32(dr[2]),
                    Classe = Convert.ToString(dr[3]),
                    Demanda = Convert.ToDecimal(dr[4]).ToFloat(),
                    CodSecao = Convert.ToString(dr[5]),
                    CodPrecificacao = Convert.ToInt32(dr[6]),
                    DataUltEntrada = Convert.ToDateTime(dr[7]),
                    DataUltSaida = Convert.ToDateTime(dr[8]),
                    Status = Convert.ToString(dr[9])
                });
            }
            return dc;

        }
        /// <summary>
        /// Returns the rows of the given codEmpresa.
        /// </summary>
        public static List<ProdLoja> Buscar(int codEmpresa)
        {
            // The key column name and its value are passed side by side in the same order;
            // Buscar(int, long) below passes two names, separated by a comma, with two values.
            var where = new StringBuilder("CodEmpresa");
            var param = new List<object>() { codEmpresa };
            return Gerenciador.ListT<ProdLoja>(CommandSql.SelectObjectToFieldsSql(new ProdLoja()), where, param);
        }

        public static void GravarCadastro(List<IDbCommand> lstCmd)
        {
            // Runs the caller's prepared commands through DAL.ExecuteListCommand with false as its
            // second argument; this method builds none of them itself.
            DAL.ExecuteListCommand(lstCmd, false);
        }

        /// <summary>
        /// Deletes the product's rows for every company at once, since only CodProduto is filtered.
        /// </summary>
        public static void Delete(long codProduto)
        {
            StringBuilder sql = new StringBuilder();
            sql.Append("Delete From ProdLoja ");
            sql.Append("where CodProduto = @1 ");
            IDbCommand cmd = DAL.ObjectCommand();
            cmd.CommandText = sql.ToString();
            cmd.Parameters.Add(DAL.ObjectParameter("@1", codProduto));
            DAL.ExecuteNonQuery(cmd);
        }
        /// <summary>
        /// Returns the row of the given codEmpresa and CodProduto, or null when none exists.
        /// </summary>
        public static ProdLoja Buscar(int codEmpresa, long CodProduto)
        {
            var where = new StringBuilder("CodEmpresa,CodProduto");
            var param = new List<object>() { codEmpresa, CodProduto };
            return Gerenciador.Find<ProdLoja>(CommandSql.SelectObjectToFieldsSql(new ProdLoja()), where, param);
        }
        public static int CountPrecificacao(int codPrecificacao)
        {
            StringBuilder sql = new StringBuilder();
            sql.Append("Select Count(*) From ProdLoja ");
            sql.Append("Where CodPrecificacao = @codPrecificacao ");
            IDbCommand cmd = DAL.ObjectCommand();
            cmd.CommandText = sql.ToString();
            cmd.Parameters.Add(DAL.ObjectParameter("@codPrecificacao", codPrecificacao));
            // A null scalar becomes 0 before conversion.
            return Convert.ToInt32(DAL.ExecuteScalar(cmd) ?? 0);
        }
        /// <summary>
        /// Bloqueia ou desbloqueia a lista Produto passada por parâmetro
        /// </summary>
        /// <param name="lstCodProduto">Produtos a serem bloqueados ou desbloqueados</param>
        /// <param name="status">'B' (Bloqueado) ou 'A' (Ativo)</param>       
        public static void BloquearDesbloquearProd(List<long> lstCodProduto, string status)
        {
            // Builds one UPDATE that joins ProdLoja to a VALUES table with one
            // (CodProduto,'status') pair per product. For [10,20] and "B", this gives "Values
            // (10,'B'),(20,'B') ) Tmp (CodProduto,Status)". Every company row of those products
            // gets the status. With an empty list, no pair follows Values.
            string saParam = string.Empty;
            int cont = 0;
            StringBuilder sql = new StringBuilder();
            sql.Append("Update PL Set ");
            sql.Append("PL.Status = Tmp.Status ");
            sql.Append("From ProdLoja PL ");
            sql.Append("Join ( ");
            sql.Append("Values ");
            foreach (long codPedido in lstCodProduto)
            {
                cont += 1;
                // A comma follows every pair but the last, which gets a space.
                saParam = cont < lstCodProduto.Count ? "," : " "; //quer dizer que ainda tem parametro
                sql.Append("(");
                sql.Append(codPedido + ",");
                // Quotes in status are doubled, and a null status becomes the empty literal ''
                // because concatenating null adds nothing.
                sql.Append("'" + status?.Replace("'", "''") + "'");
                sql.Append(")" + saParam);
            }
            sql.Append(") Tmp (CodProduto,Status) ");
            sql.Append("On PL.CodProduto = Tmp.CodProduto ");
            DbHelper db = new DbHelper();
            db.ExecuteNonQuery(DbHelper.CriarComando(sql.ToString(), 120, CommandType.Text), eTipoReplicacao.NAO_ENVIAR, null, true);
        }

        public static List<Retorno5Chaves> PermiteAtualizarPrecosMaximoFabrica(int codEmpresa, List<long> lProd)
        {
            // Builds "1, 2, 3, " and then strips the trailing ", " to leave "1, 2, 3" for the IN
            // list. An empty lProd leaves an empty string, and Remove then throws
            // ArgumentOutOfRangeException.
            string delimitado = lProd.Aggregate("", (current, l) => current + string.Format("{0}, ", l));
            string lstProdutos = delimitado.Remove(delimitado.Length - 2, 2);

        StringBuilder sql = new StringBuilder();

            // The inner join returns only products whose CodPrecificacao has a
            // ProdPrecificacaoSoldaren row for the same company.
            sql.Append($"select pl.CodProduto," +
                       $"pl.CodPrecificacao, " +
                       $"ppcd.PermiteAtualizarPrecoFabrica," +
                       $"ppcd.PermiteAtualizarPrecoMaximo " +
                       $"from DETNEW..ProdPrecificacaoSoldaren ppcd " +
                       $"inner join DETNEW..ProdLoja pl on pl.CodEmpresa = ppcd.CodEmpresa and pl.CodPrecificacao = ppcd.CodPrecificacao " +
                       $"where ppcd.CodEmpresa = {codEmpresa} and pl.CodProduto in ({lstProdutos}) ");

            List<Retorno5Chaves> lRetorno = new List<Retorno5Chaves>();

            using (var dr = DAL.GetDataReader(CommandSql.Select(sql.ToString())))
            while (dr.Read())
            {
                // Generic fields carry the result: Index is CodProduto, Descricao1 is
                // CodPrecificacao, Valor1 is PermiteAtualizarPrecoFabrica and Valor2 is
                // PermiteAtualizarPrecoMaximo.
                lRetorno.Add(
                    new Retorno5Chaves
                    {
                        Index = Convert.ToInt64(dr[0]),
                        Descricao1 = Convert.ToInt32(dr[1]),
                        Valor1 = Convert.ToBoolean(dr[2]),
                        Valor2 = Convert.ToBoolean(dr[3]),
                    }); ;
            }

            return lRetorno;
        }


        #endregion

    }
}
