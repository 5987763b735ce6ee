/*
 * Reads and writes rows of the Enumeradores table in DETNEW, where Numero groups the entries of
 * one list and CodEnum identifies an entry within it. The reads return lists of this class built
 * by DbHelper. MaxCodEnum proposes the next code for a list, and Gravar replaces a single entry by
 * deleting it and inserting it again.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using EvveTia.Classes.Config;
using DalviZa.Db;

namespace EvveTia.Classes.Geral
{
    [DataBase(NOME = "DETNEW..")]
    public class Enumeradores
    {
        public int Numero { get; set; }
        public string DescrEnum { get; set; }
        public string CodEnum { get; set; }
        public string Descricao { get; set; }

        public static List<Enumeradores> Buscar(int numero)
        {
            var cmdSql = new StringBuilder();
            cmdSql.Append("Select Numero,DescrEnum,CodEnum,Descricao From  Enumeradores  Where Numero = @1 ");

            var cmd = Classes.AcessoDados.DAL.ObjectCommand();
            cmd.CommandText = cmdSql.ToString();
            cmd.Parameters.Add(Classes.AcessoDados.DAL.ObjectParameter("@1", numero));

            // Returns every entry whose Numero matches; this overload passes the number as a
            // parameter.
            var lista = new DbHelper().GetListaObjetos<Enumeradores>(cmd);

            return lista;
        }

        public static List<Enumeradores> BuscarTiposReceitas(string numeros)
        {
            var codigos = new List<string>();
            // Splits the text on commas and keeps only the parts that parse as integers, each
            // rewritten from its parsed value. For example, " 3, x,4" becomes "3,4", so only
            // digits and commas reach the In list.
            foreach (var parte in (numeros ?? string.Empty).Split(','))
            {
                int valor;
                if (int.TryParse(parte.Trim(), out valor))
                    codigos.Add(valor.ToString());
            }

            var cmdSql = new StringBuilder();
            cmdSql.Append("Select Numero,DescrEnum,CodEnum,Descricao From  Enumeradores  Where Numero in (" + string.Join(",", codigos) + ") ");

            var cmd = Classes.AcessoDados.DAL.ObjectCommand();
            cmd.CommandText = cmdSql.ToString();

            var lista = new DbHelper().GetListaObjetos<Enumeradores>(cmd);

            // Filters in memory after the query and keeps only rows whose DescrEnum equals
            // RECEITAS exactly, with matching case.
            var listaNova = lista.Where(o => o.DescrEnum == "RECEITAS").ToList();

            return listaNova;
        }

        public static int MaxCodEnum(int Numero)
        {
            // Numero is concatenated into the SQL text, and the scalar result is converted to a
            // string before it is tested.
            var Valor = System.Convert.ToString(new DbHelper().ExecuteScalar(DbHelper.CriarComando("SELECT MAX(CodEnum) FROM DETNEW..Enumeradores where Numero =" + Numero , 120, CommandType.Text), false));
            // A maximum that passes IsNumeric gives the next code, so "7" returns 8. Otherwise,
            // including when the list has no rows, the method returns 0.
            if(Valor.IsNumeric())
            {
                return Convert.ToInt32(Valor) + 1;
            }
            return 0;
        }


        /// <summary>
        /// Deletes any row with the same Numero and CodEnum before inserting, so saving an existing
        /// entry overwrites it and saving a new one adds it. Null text fields are stored as empty
        /// strings, and each command runs separately with ATUALIZAR replication.
        /// </summary>
        public static void Gravar(Enumeradores Enu)
        {
            var cmdDelete = DbHelper.CriarComando("DELETE FROM DETNEW..Enumeradores WHERE Numero = @Numero AND CodEnum = @CodEnum", 120, CommandType.Text);
            cmdDelete.AddParametros("@Numero", Enu.Numero);
            cmdDelete.AddParametros("@CodEnum", Enu.CodEnum ?? string.Empty);
            new DbHelper().ExecuteNonQuery(cmdDelete, eTipoReplicacao.ATUALIZAR, null, true);

            var cmdInsert = DbHelper.CriarComando("INSERT INTO DETNEW..Enumeradores(Numero,DescrEnum,CodEnum,Descricao) VALUES(@Numero,@DescrEnum,@CodEnum,@Descricao)", 120, CommandType.Text);
            cmdInsert.AddParametros("@Numero", Enu.Numero);
            cmdInsert.AddParametros("@DescrEnum", Enu.DescrEnum ?? string.Empty);
            cmdInsert.AddParametros("@CodEnum", Enu.CodEnum ?? string.Empty);
            cmdInsert.AddParametros("@Descricao", Enu.Descricao ?? string.Empty);
            new DbHelper().ExecuteNonQuery(cmdInsert, eTipoReplicacao.ATUALIZAR, null, true);
        }
    }
}
