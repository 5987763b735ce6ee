/*
 * Neighborhoods of the DETNEW database, keyed by city code plus neighborhood code. Reads return
 * either a raw DataTable or typed lists built through Gerenciador. ProxCodigo proposes a new code,
 * and AlteraEmpresa moves a neighborhood to another company.
 */
using EvveTia.Classes.AcessoDados;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Text;

namespace EvveTia.Classes.Geral
{
    [DalviZa.Db.DataBase(NOME = "DETNEW..")]
    public class Bairros
    {
        [DalviZa.Db.Coluna(CHAVE_PRIMARIA = true)]
        public int CodCidade { get; set; }

        [DalviZa.Db.Coluna(CHAVE_PRIMARIA = true)]
        public int CodBairro { get; set; }
        public string Nome { get; set; }
        public string UF { get; set; }
        public int CodEmpresa { get; set; }


        public DataTable ListarBairros(string UF, int CodCidade)
        {
            // A null UF becomes empty text and each single quote is doubled, so D'Oeste is sent as
            // D''Oeste; rows come back sorted by name.
            return DAL.GetDataTable(CommandSql.Select("SELECT CodCidade,CodBairro,Nome FROM Bairros Where UF='" + (UF ?? string.Empty).Replace("'", "''") + "' and CodCidade=" + CodCidade.ToString() + " order by Nome"));
        }

        public static Int32 ProxCodigo()
        {
            // The maximum is taken over the whole table, not per city: if city 5 tops out at 10
            // and city 7 at 3, every city gets 11.
            return Convert.ToInt32(DAL.ExecuteScalar(CommandSql.Select("SELECT COALESCE(MAX(CodBairro),0)+1 from DETNEW..Bairros ")));
        }

        public static List<Bairros> Buscar()
        {
            StringBuilder sql = new StringBuilder();
            sql.Append("Select CodCidade,CodBairro,Nome,CodEmpresa,UF ");
            sql.Append("From DETNEW..Bairros ");
            IDbCommand cmdbairros = DAL.ObjectCommand();
            cmdbairros.CommandText = sql.ToString();
            return Gerenciador.ListT<Bairros>(cmdbairros);
        }

        public static Bairros Buscar(int CodCidade, int CodBairro)
        {
            StringBuilder sql = new StringBuilder();
            sql.Append("Select CodCidade,CodBairro,Nome,CodEmpresa,UF ");
            sql.Append("From DETNEW..Bairros ");
            // Both key parts are needed because the key is composite.
            sql.Append("Where CodCidade =" + CodCidade + " AND CodBairro =" + CodBairro);
            IDbCommand cmdbairros = DAL.ObjectCommand();
            cmdbairros.CommandText = sql.ToString();
            return Gerenciador.Find<Bairros>(cmdbairros);
        }

        public static void AlteraEmpresa(Bairros Br, int CodEmpresa)
        {
            // Only the two key fields of Br are read; its other properties are ignored.
            DAL.ExecuteNonQuery(CommandSql.Select("UPDATE DETNEW..Bairros set CodEmpresa =" + CodEmpresa + " WHERE CodCidade =" + Br.CodCidade + " AND CodBairro =" + Br.CodBairro));
        }
    }
}
