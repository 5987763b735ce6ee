/*
 * Maps a product revision record with a key of company and product and three dates, and lets
 * callers read or delete its rows by product code through parameterized commands.
 */
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Config;
using DalviZa.Db;
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;

namespace EvveTia.Classes.Produtos
{
    [DataBase(NOME = "DETNEW..")]
    public class ProdRevisoes
    {
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodEmpresa { get; set; }

        [Coluna(CHAVE_PRIMARIA = true)]
        public long CodProduto { get; set; }

        /// <summary>
        /// All three dates default to the moment the instance is built.
        /// </summary>
        public DateTime DataCadProd { get; set; } = DateTime.Now;

        public DateTime DataRevisao { get; set; } = DateTime.Now;

        public DateTime DataRecontagem { get; set; } = DateTime.Now;

        public static List<ProdRevisoes> Buscar(long codProduto)
        {
            StringBuilder sql = new StringBuilder();
            // The column list comes from CommandSql applied to a new instance, and the product
            // code is bound as parameter @1.
            sql.Append(CommandSql.SelectObjectToFieldsSql(new ProdRevisoes()));
            sql.Append(" Where CodProduto = @1 ");
            IDbCommand cmd = DAL.ObjectCommand();
            cmd.CommandText = sql.ToString();
            cmd.Parameters.Add(DAL.ObjectParameter("@1", codProduto));

            return Gerenciador.ListT<ProdRevisoes>(cmd);
        }

        /// <summary>
        /// Removes the rows of every company for that product code.
        /// </summary>
        public static void Deletar(long codProduto)
        {
            StringBuilder sql = new StringBuilder();
            sql.Append("DELETE FROM DETNEW..PRODREVISOES ");
            sql.Append(" Where CodProduto = @1 ");
            IDbCommand cmd = DAL.ObjectCommand();
            cmd.CommandText = sql.ToString();
            cmd.Parameters.Add(DAL.ObjectParameter("@1", codProduto));
            DAL.ExecuteNonQuery(cmd);
        }
    }
}
