/*
 * Maps ProdPbm rows, each pairing a product code with a NomePbm, and offers listing, lookup by
 * product and deletion by product. The two reads build an IDbCommand and pass it to Gerenciador,
 * which turns the result into ProdPbm objects. Delete goes through DataBaseHelper with a bound
 * parameter instead.
 */
using System.Collections.Generic;
using System.Data;
using DalviZa.Db;
using System.Text;
using EvveTia.Classes.AcessoDados;
using DalviZa.Mensagens;

namespace EvveTia.Classes.Produtos
{
    [DataBase(NOME = "DETNEW..")]
    public class ProdPbm
    {

        [Coluna(CHAVE_PRIMARIA = true)]
        public long CodProduto { get; set; }

        public string NomePbm { get; set; }


        public static List<ProdPbm> Buscar()
        {
            StringBuilder SbSql = new StringBuilder();
            SbSql.Append("Select CodProduto,NomePbm ");
            SbSql.Append("From ProdPbm ");
            IDbCommand Cmd = DAL.ObjectCommand();
            Cmd.CommandText = SbSql.ToString();
            return Gerenciador.ListT<ProdPbm>(Cmd);
        }

        public static ProdPbm Find(long codProduto)
        {
            StringBuilder SbSql = new StringBuilder();
            SbSql.Append("Select CodProduto,NomePbm ");
            SbSql.Append("From ProdPbm ");
            SbSql.Append("Where CodProduto = @1 ");
            IDbCommand Cmd = DAL.ObjectCommand();
            Cmd.CommandText = SbSql.ToString();
            // The product code is bound as parameter @1 rather than written into the SQL text.
            Cmd.Parameters.Add(DAL.ObjectParameter("@1", codProduto));
            return Gerenciador.Find<ProdPbm>(Cmd);
        }

        public static void Delete(long codProduto)
        {
            DataBaseHelper _dbHelper = new DataBaseHelper();
            // Clears any parameters on the new helper before @1 is added, so the delete carries
            // exactly one parameter.
            _dbHelper.LimparParametros();
            StringBuilder _sb = new StringBuilder();
            _sb.Append("Delete From ProdPbm where CodProduto = @1 ");
            _dbHelper.AddParametros("@1", codProduto);
            _dbHelper.ExecuteNonQuery(_sb, eTipoReplicacao.INSERT, null, true, CommandType.Text);
        }
    }
}
