/*
 * Builds ADO.NET commands from an object's column list, as returned by GetFields: each Coluna
 * gives a column name (NOME), a value (VALOR) and flags for key and unmapped columns. The table
 * name is the prefix from GetDatabaseName<T>() followed by the runtime type name, and values
 * travel as parameters named "@" plus the column name. Each command is returned with its text and
 * parameters set but is not run here. Two separate methods build AlteracoesProd records, one per
 * value that differs between an old and a new version of an object.
 */
using EvveTia.Classes.Config;
using EvveTia.Classes.Produtos;
using DalviZa.Db;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Reflection;
using System.Text;

namespace EvveTia.Classes.AcessoDados
{
    public class CommandSql
    {
        /// <summary>
        /// Compares every public instance property by reflection and returns an empty list if
        /// either object is null. Values are boxed, so != is a reference test and Equals settles
        /// real equality. If both values are null the property is skipped. If only one is null it
        /// is reported. Values become strings with the invariant culture, so a decimal 1.5 is
        /// stored as "1.5".
        /// </summary>
        public static List<AlteracoesProd> CompararObjetos<T>(T antigo, T novo, long codProduto, string usuario, int codEmpresa = 0) where T : class
        {
            List<AlteracoesProd> lAlt = new List<AlteracoesProd>();

            if (antigo == null || novo == null) return lAlt;

            var type = typeof(T);

            lAlt.AddRange(type.GetProperties(BindingFlags.Public | BindingFlags.Instance)
                .Select(pi => new { pi, antigoValor = type.GetProperty(pi.Name)?.GetValue(antigo, null) })
                .Select(a => new { a, novoValor = type.GetProperty(a.pi.Name)?.GetValue(novo, null) })
                .Where(a => (a.a.antigoValor != a.novoValor && (a.a.antigoValor == null || (!a.a.antigoValor.Equals(a.novoValor)))))
                .Select(a => new AlteracoesProd()
                {
                    CodEmpresa = codEmpresa,
                    CodProduto = codProduto,
                    DataAlt = DateTime.Now,
                    DescCampo = a.a.pi.Name,
                    Status = "F",
                    ValorAntigo = Convert.ToString(a.a.antigoValor, System.Globalization.CultureInfo.InvariantCulture),
                    HoraAlt = DateTime.Now.ToString("HH:mm:ss"),
                    ValorNovo = Convert.ToString(a.novoValor, System.Globalization.CultureInfo.InvariantCulture),
                    UsuarioAlt = usuario
                }));

            return lAlt;
        }

        /// <summary>
        /// Works on GetFields columns instead of properties, matching obj2's columns to obj1's by
        /// NOME. A column is skipped when obj2 lacks it or obj1's value is null. A null value on
        /// obj2 becomes an empty string through Convert.ToString, so it shows as a change to "".
        /// The text comparison ignores case, so "abc" against "ABC" is not reported. CodEmpresa is
        /// always 0 here.
        /// </summary>
        public static List<AlteracoesProd> Compare<T>(T obj1, T obj2, long CodProduto, string UsrApr = "")
        {
            var fields1 = obj1.GetFields().OrderBy(f => f.NOME).ToList();

            var fields2 = obj2.GetFields().ToList();

            return fields1.Select(field1 => new { field1, field2 = fields2.Find(i => i.NOME == field1.NOME) })
                .Where(a => (a.field2 != null && a.field1.VALOR != null)).Select(a => new { a, valor1 = Convert.ToString(a.field1.VALOR, System.Globalization.CultureInfo.InvariantCulture) })
                .Select(a => new { a, valor2 = Convert.ToString(a.a.field2.VALOR, System.Globalization.CultureInfo.InvariantCulture) })
                .Where(a => a.a.valor1.Equals(a.valor2, StringComparison.InvariantCultureIgnoreCase) == false)
                .Select(a => new AlteracoesProd()
                {
                    CodEmpresa = 0,
                    CodProduto = CodProduto,
                    DataAlt = DateTime.Now,
                    DescCampo = a.a.a.field1.NOME,
                    Status = "F",
                    ValorAntigo = a.a.valor1,
                    HoraAlt = DateTime.Now.ToString("HH:mm:ss"),
                    ValorNovo = a.valor2,
                    UsuarioAlt = UsrApr
                }).ToList();

        }

        public static IDbCommand Insert<T>(T objectType)
        {
            StringBuilder SqlCommand = new StringBuilder();
            StringBuilder SqlParameter = new StringBuilder();
            IDbCommand comm = Classes.AcessoDados.DAL.ObjectCommand();
            int Count = 0;
            var lstFields = objectType.GetFields();
            SqlCommand.Append("Insert Into " + DataBaseExtensoes.GetDatabaseName<T>() + objectType.GetType().Name + "(");
            SqlParameter.Append("Values(");

            foreach (Coluna field in lstFields.OrderBy(l => l.NOME).ToList())
            {
                Count++;
                // The closing parenthesis is chosen by position among all fields, null ones
                // included, so it is appended only when the alphabetically last field has a value.
                char c = Count < lstFields.Count ? ',' : ')';
                if (field.VALOR != null)
                {
                    SqlCommand.Append(field.NOME + c);
                    SqlParameter.Append("@" + field.NOME + c);
                    comm.Parameters.Add(Classes.AcessoDados.DAL.ObjectParameter("@" + field.NOME, field.VALOR));
                }
            }
            // A missing ')' means the last field was null and the text still ends in a comma,
            // which is replaced by ')'.
            if (!SqlCommand.ToString().Contains(")"))
            {
                SqlCommand.Remove(SqlCommand.Length - 1, 1).Append(")");
                SqlParameter.Remove(SqlParameter.Length - 1, 1).Append(")");
            }
            comm.CommandText = SqlCommand + SqlParameter.ToString();

            return comm;
        }

        public static IDbCommand Update<T>(T objectType)
        {

            StringBuilder SqlCommand = new StringBuilder();
            StringBuilder Sql2 = new StringBuilder();
            StringBuilder Sql3 = new StringBuilder();
            IDbCommand comm = Classes.AcessoDados.DAL.ObjectCommand();
            byte Count = 0;
            var lstFields = objectType.GetFields();

            SqlCommand.Append("Update " + DataBaseExtensoes.GetDatabaseName<T>() + objectType.GetType().Name + " Set ");
            Sql3.Append("Where ");

            foreach (var field in lstFields.Where(l => l.CHAVE_PRIMARIA).ToList())
            {
                Count++;
                // The count of key columns is taken again on every pass; " And " joins keys and
                // the last key gets a single space.
                var c = Count < lstFields.Where(l => l.CHAVE_PRIMARIA).ToList().Count ? " And " : " ";
                Sql3.Append(field.NOME + " = @" + field.NOME + c);
                comm.Parameters.Add(Classes.AcessoDados.DAL.ObjectParameter("@" + field.NOME, field.VALOR));
            }

            Count = 0;
            foreach (Coluna field in lstFields.Where(l => !l.CHAVE_PRIMARIA && !l.NAO_MAPEADA).ToList())
            {
                Count++;
                if (field.VALOR != null)
                {
                    // As in Insert, the position counts skipped null columns too, so a trailing
                    // comma is left when the last mapped column is null; the check after the loop
                    // blanks it.
                    char c = Count < lstFields.Where(l => !l.CHAVE_PRIMARIA && !l.NAO_MAPEADA).ToList().Count ? ',' : ' ';
                    Sql2.Append(field.NOME + "=@" + field.NOME + c);
                    comm.Parameters.Add(Classes.AcessoDados.DAL.ObjectParameter("@" + field.NOME, field.VALOR == null ? DBNull.Value : field.VALOR));
                }
            }
            if (Sql2[Sql2.Length - 1] == ',')
            {
                Sql2[Sql2.Length - 1] = ' ';
            }
            comm.CommandText = SqlCommand + Sql2.ToString() + Sql3;

            return comm;
        }

        /// <summary>
        /// Deletes the row matched by every key column, each bound as a parameter with its current
        /// value.
        /// </summary>
        public static IDbCommand Delete<T>(T objectType)
        {
            StringBuilder SqlCommand = new StringBuilder();
            StringBuilder SqlWhere = new StringBuilder();
            IDbCommand comm = Classes.AcessoDados.DAL.ObjectCommand();
            Byte Count = 0;
            var lstFields = objectType.GetFields();
            SqlCommand.Append("Delete From  " + DataBaseExtensoes.GetDatabaseName<T>() + objectType.GetType().Name);
            SqlWhere.Append(" Where ");

            foreach (var field in lstFields.Where(l => l.CHAVE_PRIMARIA).ToList())
            {
                Count++;
                var c = Count < lstFields.Where(l => l.CHAVE_PRIMARIA).ToList().Count ? " And " : " ";
                SqlWhere.Append(field.NOME + " = @" + field.NOME + c);
                comm.Parameters.Add(Classes.AcessoDados.DAL.ObjectParameter("@" + field.NOME, field.VALOR));
            }
            comm.CommandText = SqlCommand + SqlWhere.ToString();

            return comm;
        }
        
        
        /// <summary>
        /// Produces "Select Count(*)" over the rows whose key columns equal the object's key
        /// values; the caller reads the count from the result.
        /// </summary>
        public static IDbCommand ExistsForeignKey<T>(T objectType)
        {
            StringBuilder SqlCommand = new StringBuilder();
            StringBuilder SqlWhere = new StringBuilder();
            IDbCommand comm = Classes.AcessoDados.DAL.ObjectCommand();

            var lstFields = objectType.GetFields();
            Byte Count = 0;
            SqlCommand.Append("Select Count(*) From  " + DataBaseExtensoes.GetDatabaseName<T>() + objectType.GetType().Name);
            SqlWhere.Append(" Where ");

            foreach (var field in lstFields.Where(l => l.CHAVE_PRIMARIA).ToList())
            {
                Count++;
                var c = Count < lstFields.Where(l => l.CHAVE_PRIMARIA).ToList().Count ? " And " : " ";
                SqlWhere.Append(field.NOME + " = @" + field.NOME + c);
                comm.Parameters.Add(Classes.AcessoDados.DAL.ObjectParameter("@" + field.NOME, field.VALOR));
            }
            comm.CommandText = SqlCommand + SqlWhere.ToString();

            return comm;
        }

        /// <summary>
        /// The column name is placed into the text as given, and no parameters are added.
        /// </summary>
        public static IDbCommand MaxValue<T>(T objectType, string field)
        {
            StringBuilder Sql = new StringBuilder();
            IDbCommand comm = Classes.AcessoDados.DAL.ObjectCommand();
            Sql.Append("Select ");
            Sql.Append("Max(" + field + ") ");
            Sql.Append("From " + DataBaseExtensoes.GetDatabaseName<T>() + objectType.GetType().Name + " ");
            comm.CommandText = Sql.ToString();
            return comm;
        }

        /// <summary>
        /// Selects the maximum of the Field named by the first entry of GetListOperatorSql(),
        /// restricted to rows that match the object's key values; that list must have at least one
        /// entry.
        /// </summary>
        public static IDbCommand SqlExistsValue<T>(T objectType)
        {
            StringBuilder Sql = new StringBuilder();
            StringBuilder Sql1 = new StringBuilder();
            IDbCommand comm = DAL.ObjectCommand();
            var lstFields = objectType.GetFields();

            int index = 0;
            Sql.Append("Select ");
            Sql.Append("Max(" + objectType.GetListOperatorSql()[0].Field + ") ");
            Sql.Append("From " + DataBaseExtensoes.GetDatabaseName<T>() + objectType.GetType().Name + " ");
            Sql1.Append("Where ");

            foreach (var field in lstFields.Where(l => l.CHAVE_PRIMARIA).ToList())
            {
                index++;
                var c = index < lstFields.Where(l => l.CHAVE_PRIMARIA).ToList().Count ? " And " : " ";
                Sql1.Append(field.NOME + " = @" + field.NOME + c);
                comm.Parameters.Add(Classes.AcessoDados.DAL.ObjectParameter("@" + field.NOME, field.VALOR));
            }
            comm.CommandText = Sql.Append(Sql1).ToString();

            return comm;
        }

        /// <summary>
        /// Wraps ready-made SQL text in a command with no parameters.
        /// </summary>
        public static IDbCommand InsertSemReplic(string Sql)
        {
            IDbCommand SqlGerado = Classes.AcessoDados.DAL.ObjectCommand();
            SqlGerado.CommandText = Sql;
            return SqlGerado;
        }

        /// <summary>
        /// Same as InsertSemReplic: the given text becomes the command text and no parameters are
        /// added.
        /// </summary>
        public static IDbCommand Select(string CommandText)
        {
            IDbCommand SqlGerado = Classes.AcessoDados.DAL.ObjectCommand();
            SqlGerado.CommandText = CommandText;
            return SqlGerado;
        }

        /// <summary>
        /// Column names are qualified with the bare type name, while the From clause uses the
        /// prefixed name. Fields A and B of type Produto give "Select Produto.A,Produto.B  From
        /// &lt;prefix&gt;Produto". The builder is returned rather than a string, so callers can
        /// append more clauses to it.
        /// </summary>
        public static StringBuilder SelectObjectToFieldsSql<T>(T objectType)
        {
            StringBuilder SqlCommand = new StringBuilder();
            Byte Count = 0;
            var lstFields = objectType.GetFields();
            SqlCommand.Append("Select ");
            foreach (var field in lstFields)
            {
                Count++;
                char c = Count < lstFields.Count ? ',' : ' ';
                SqlCommand.Append(objectType.GetType().Name + "." + field.NOME + c);
            }
            SqlCommand.Append(" From ").Append(DataBaseExtensoes.GetDatabaseName<T>() + objectType.GetType().Name);

            return SqlCommand;
        }

        /// <summary>
        /// Builds a single multi-row Insert. The column list comes from the first item, and lstT[0]
        /// throws on an empty list. Each row's values come from that item's own GetFields in the
        /// same order, and null values are bound rather than skipped.
        /// </summary>
        public static IDbCommand CreateBlockInsertCommand<T>(List<T> lstT)
        {
            IDbCommand command = DAL.ObjectCommand();
            StringBuilder SqlGerado = new StringBuilder();
            T tProp = lstT[0];
            int indexLst1 = 0;
            int indexLst = 0;
            int indexProp = 0;
            List<Coluna> lstFields = new List<Coluna>();

            SqlGerado.Append("Insert Into " + DataBaseExtensoes.GetDatabaseName<T>() + lstT[0].GetType().Name + "(");
            lstFields = tProp.GetFields();
            indexLst = lstFields.Count;
            foreach (var field in lstFields)
            {
                indexProp = indexProp + 1;
                // Unlike the single-row Insert, every column is listed, so the closing ')' always
                // follows the last name.
                char c = indexProp < lstFields.Count ? ',' : ')';
                SqlGerado.Append(field.NOME + c);
            }
            SqlGerado.Append("Values");
            foreach (var item in lstT)
            {
                indexLst1 = indexLst1 + 1;
                SqlGerado.Append("(");
                indexProp = 0;
                lstFields = item.GetFields();
                foreach (var propInfo in lstFields)
                {
                    indexProp = indexProp + 1;
                    // The separator is judged against the first item's column count; the last
                    // value gets a space, and the row's ')' is appended after the loop.
                    char c = indexProp < indexLst ? ',' : ' ';
                    // Parameter names pair row and column positions, both counted from 1, so the
                    // second row's third value is @p2_3.
                    string nomeParam = "@p" + indexLst1 + "_" + indexProp;
                    object valor = propInfo.VALOR;
                    // DateTime values keep only their date part, so 2:30 PM on any day is stored
                    // as midnight of that day.
                    if (valor is DateTime)
                    {
                        valor = ((DateTime)valor).Date;
                    }
                    SqlGerado.Append(nomeParam + c);
                    command.Parameters.Add(DAL.ObjectParameter(nomeParam, valor));
                }
                // Rows are separated by "),", and only the final row closes with a bare ")".
                SqlGerado.Append(indexLst1 < lstT.Count ? ")," : ")");
            }
            command.CommandText = SqlGerado.ToString();
            return command;
        }
    }
}
