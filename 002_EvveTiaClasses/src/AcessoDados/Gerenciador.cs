/*
 * Runs SQL against the database and maps the results onto entity objects. SQL comes either from
 * CommandSql or from text passed in, and is executed through DAL or DbHelper. The read helpers
 * share one pattern: they append an optional WHERE clause built from comma-separated column names,
 * pair those names by position with a parameter list, then copy each result column into the public
 * property of T that has the same name. The write helpers for the permission and configuration
 * tables replace a key by deleting its rows and then inserting, so the two steps must stay in that
 * order. Methods ending in SERV go through the DAL ...Serv entry points.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Windows.Forms;
using EvveTia.Classes.Config;
using EvveTia.Classes.Geral;
using DalviZa.Db;
using DalviZa.Util;
using Newtonsoft.Json;
using MaximusModel.Entidades;
using System.IO;

namespace EvveTia.Classes.AcessoDados
{
    public class Gerenciador
    {
        /// <summary>
        /// When Geral.Geral.ExecultandoNaCentral is true, nothing is executed and 0 is returned.
        /// Otherwise the result is whatever DAL.ExecuteNonQuerySRServ reports for the generated
        /// INSERT.
        /// </summary>
        public static int InsertSERV<T>(T objectType)
        {
            if (Geral.Geral.ExecultandoNaCentral)
                return 0;
            int result = (int)DAL.ExecuteNonQuerySRServ(CommandSql.Insert(objectType));
            return result;
        }
        /// <summary>
        /// Mirrors InsertSERV: it returns 0 without touching the database when ExecultandoNaCentral
        /// is set, and otherwise runs the DELETE that CommandSql builds for the object.
        /// </summary>
        public static int DeleteSERV<T>(T objectType)
        {
            if (Geral.Geral.ExecultandoNaCentral)
                return 0;
            int result = (int)DAL.ExecuteNonQuerySRServ(CommandSql.Delete(objectType));
            return result;
        }

        /// <summary>
        /// Returns true only when the count that CommandSql.ExistsForeignKey builds for the object
        /// is above zero.
        /// </summary>
        public static bool ExistsForeignKey<T>(T objectType)
        {
            // A null scalar counts as zero.
            int qtd = Convert.ToInt32(DAL.ExecuteScalar(CommandSql.ExistsForeignKey<T>(objectType))??0);
            return qtd > 0;
        }
        /// <summary>
        /// A DBNull result, as MAX gives on an empty table, is turned into 0. Any other value is
        /// returned as the provider gave it, so callers must convert the boxed type themselves.
        /// </summary>
        public static Object MaxValue<T>(T objectType, string field)
        {
            var result = DAL.ExecuteScalar(CommandSql.MaxValue(objectType, field));
            if (result.GetType() == typeof(System.DBNull))
            {
                result = 0;
            }
            return result;
        }
        /// <summary>
        /// T needs a public parameterless constructor for Activator.CreateInstance. strSqlWhere
        /// holds column names separated by commas, and parameters must have at least as many
        /// entries, in the same order. If parameters is shorter, the index lookup throws.
        /// </summary>
        public static List<T> ListT<T>(StringBuilder strSqlSelect, StringBuilder strSqlWhere = null, List<Object> parameters = null)
        {
            IDbCommand cmd = DAL.ObjectCommand();
            List<T> lst = new List<T>();
            StringBuilder strSql = new StringBuilder();
            strSql.Append(strSqlSelect);
            if (strSqlWhere != null)
            {
                // Example: "Codigo,Nome" with parameters [5, "x"] appends " Where Codigo=@Codigo
                // And Nome=@Nome " and adds @Codigo=5 and @Nome="x".
                List<string> listWhere = strSqlWhere.ToString().Split(',').ToList();

                strSql.Append(" Where ");

                for (int i = 0; i < listWhere.ToList().Count; i++)
                {
                    // " And " joins the conditions; the last one gets a trailing space instead.
                    string and = (i < (listWhere.ToList().Count - 1)) ? " And " : " ";
                    strSql.Append(listWhere[i] + "=@" + listWhere[i] + and);
                    cmd.Parameters.Add(DAL.ObjectParameter("@" + listWhere[i], parameters[i]));
                }
            }

            cmd.CommandText = strSql.ToString();

            using (IDataReader dr = DAL.GetDataReader(cmd))
            {
                while (dr.Read())
                {
                    
                    // Each row gets a fresh instance, so the list items do not share state.
                    T t = (T)Activator.CreateInstance(typeof(T));

                    for (int i = 0; i < dr.FieldCount; i++)
                    {
                        // Columns are matched by exact name through GetProperty. A column with no
                        // matching public property is skipped silently, and a property with no
                        // column keeps its constructor value.
                        PropertyInfo propertyInfo = typeof(T).GetProperty(dr.GetName(i));
                        if (propertyInfo != null)
                            propertyInfo.SetValue(t, dr.GetDataReaderColumnValues(i, propertyInfo));
                        
                    }

                    lst.Add(t);
                }
            }


            cmd.Dispose();
            GC.Collect();

            return lst;
        }

        /// <summary>
        /// Converts a DataTable cell to the property's type by checking the type's Name. DBNull
        /// becomes null. Types not listed fall through and return the raw cell, and that includes
        /// nullable properties, whose Name is "Nullable`1".
        /// </summary>
        private static object GetDataTableColumnValues(DataRow row, DataColumn column, PropertyInfo propertyInfo)
        {
            if (row[column.ColumnName] == System.DBNull.Value)
                return null;
            if (propertyInfo.PropertyType.Name == "Decimal")
                return row[column.ColumnName].ToDecimal();
            if (propertyInfo.PropertyType.Name.IN("Float", "Single"))
                return row[column.ColumnName].ToFloat();
            if (propertyInfo.PropertyType.Name == "Int32")
                return row[column.ColumnName].ToInt32();
            if (propertyInfo.PropertyType.Name == "Int64")
                return row[column.ColumnName].ToInt64();
            if (propertyInfo.PropertyType.Name == "Double")
                return row[column.ColumnName].ToDouble();
            if (propertyInfo.PropertyType.Name == "String")
                return row[column.ColumnName].ToString();

            return row[column.ColumnName];
        }

        /// <summary>
        /// Same WHERE-building and parameter rules as ListT, but the rows come as a DataTable from
        /// DAL.GetDataReaderServ and are converted with GetDataTableColumnValues instead of the
        /// reader extension.
        /// </summary>
        public static List<T> ListTServ<T>(StringBuilder strSqlSelect, StringBuilder strSqlWhere = null, List<Object> parameters = null)
        {
            IDbCommand cmd = DAL.ObjectCommand();
            List<T> lst = new List<T>();
            StringBuilder strSql = new StringBuilder();
            strSql.Append(strSqlSelect);
            if (strSqlWhere != null)
            {
                List<string> listWhere = strSqlWhere.ToString().Split(',').ToList();

                strSql.Append(" Where ");

                for (int i = 0; i < listWhere.ToList().Count; i++)
                {
                    string and = (i < (listWhere.ToList().Count - 1)) ? " And " : " ";
                    strSql.Append(listWhere[i] + "=@" + listWhere[i] + and);
                    cmd.Parameters.Add(DAL.ObjectParameter("@" + listWhere[i], parameters[i]));
                }
            }

            cmd.CommandText = strSql.ToString();

            using (DataTable dr = DAL.GetDataReaderServ(cmd))
            {
                // A null table yields an empty list instead of an exception.
                if (dr != null)
                {
                    foreach (DataRow row in dr.Rows)
                    {
                        T t = (T)Activator.CreateInstance(typeof(T));

                        foreach (DataColumn column in row.Table.Columns)
                        {
                            PropertyInfo propertyInfo = typeof(T).GetProperty(column.ColumnName);
                            if (propertyInfo != null)
                                propertyInfo.SetValue(t, GetDataTableColumnValues(row, column, propertyInfo));
                        }

                        lst.Add(t);
                    }
                }
            }
            cmd.Dispose();
            GC.Collect();

            return lst;
        }
        /// <summary>
        /// Runs a command the caller has already prepared, through a new DbHelper. It returns an
        /// empty list when the reader is null. The command is disposed here, so the caller must not
        /// reuse it afterwards.
        /// </summary>
        public static List<T> ListT<T>(IDbCommand command)
        {
            List<T> lst = new List<T>();

            using (IDataReader dr = new DbHelper().GetDataReader(command, false))
            {
                if (dr != null)
                {
                    while (dr.Read())
                    {
                        T t = (T)Activator.CreateInstance(typeof(T));
                        for (int i = 0; i < dr.FieldCount; i++)
                        {
                            // The catch covers both the property lookup and the conversion. A
                            // column that fails leaves that property at its default, and the rest
                            // of the row still loads.
                            try
                            {
                                PropertyInfo propertyInfo = typeof(T).GetProperty(dr.GetName(i));
                                if (propertyInfo != null)
                                    propertyInfo.SetValue(t, dr.GetDataReaderColumnValues(i, propertyInfo));
                            }
                            catch { }
                        }

                        lst.Add(t);
                    }
                }
            }

            command.Dispose();
            GC.Collect();

            return lst;
        }

        /// <summary>
        /// Uses the same WHERE and parameter rules as ListT. It returns default(T), which is null
        /// for reference types, when no row comes back, and otherwise the first element of the
        /// list.
        /// </summary>
        public static T Find<T>(StringBuilder strSqlSelect, StringBuilder strSqlWhere = null, List<Object> parameters = null)
        {
            IDbCommand cmd = DAL.ObjectCommand();
            List<T> lst = new List<T>();
            // The instance is created before the query runs, and the column loop fills it for each
            // row read.
            T t = (T)Activator.CreateInstance(typeof(T));
            StringBuilder strSql = new StringBuilder();
            strSql.Append(strSqlSelect);
            if (strSqlWhere != null)
            {
                List<string> listWhere = strSqlWhere.ToString().Split(',').ToList();
                strSql.Append(" Where ");

                for (int i = 0; i < listWhere.ToList().Count; i++)
                {
                    string and = (i < (listWhere.ToList().Count - 1)) ? " And " : " ";
                    strSql.Append(listWhere[i] + "=@" + listWhere[i] + and);
                    cmd.Parameters.Add(DAL.ObjectParameter("@" + listWhere[i], parameters[i]));
                }
            }

            cmd.CommandText = strSql.ToString();

            using (IDataReader dr = DAL.GetDataReader(cmd))
            {
                if (dr != null)
                {
                    while (dr.Read())
                    {
                        for (int i = 0; i < dr.FieldCount; i++)
                        {
                            PropertyInfo propertyInfo = typeof(T).GetProperty(dr.GetName(i));
                            if (propertyInfo != null)
                                propertyInfo.SetValue(t, dr.GetDataReaderColumnValues(i, propertyInfo));
                        }

                        lst.Add(t);
                    }
                }
            }
            cmd.Dispose();

            if (lst.Count <= 0)
                return default(T);
            else
                return lst[0];
        }

        /// <summary>
        /// Runs a caller-built command through DAL.GetDataReader. It returns default(T) when no row
        /// is read. Unlike the overload above, it does not check the reader for null before calling
        /// Read.
        /// </summary>
        public static T Find<T>(IDbCommand cmd)
        {
            List<T> lst = new List<T>();
            T t = (T)Activator.CreateInstance(typeof(T));

            using (IDataReader dr = DAL.GetDataReader(cmd))
            {
                while (dr.Read())
                {
                    for (int i = 0; i < dr.FieldCount; i++)
                    {
                        PropertyInfo propertyInfo = typeof(T).GetProperty(dr.GetName(i));
                        if (propertyInfo != null)
                            propertyInfo.SetValue(t, dr.GetDataReaderColumnValues(i, propertyInfo));
                    }

                    lst.Add(t);
                }
            }
            cmd.Dispose();
            GC.Collect();

            if (lst.Count > 0)
                return lst[0];
            else
                return default(T);
        }

        /// <summary>
        /// commandType picks the statement for each item: 1 gives INSERT, 2 gives UPDATE and 3
        /// gives DELETE. Any other value returns an empty list. Null items are skipped and order is
        /// kept, so [a, null, b] with type 2 gives two UPDATE commands, for a and then b.
        /// </summary>
        public static List<IDbCommand> ListObjectCommand<T>(List<T> lstT, int commandType)
        {
            List<IDbCommand> lst = new List<IDbCommand>();
            foreach (T objType in lstT)
            {
                if (objType == null) { continue; }
                if (commandType == 1)
                {
                    lst.Add(CommandSql.Insert(objType));
                }
                else if (commandType == 2)
                {
                    lst.Add(CommandSql.Update(objType));
                }
                else if (commandType == 3)
                {
                    lst.Add(CommandSql.Delete(objType));
                }
            }

            return lst;
        }

        /// <summary>
        /// Any failure returns null. That includes a missing key, where the cast result is null and
        /// the MemoryStream constructor throws, as well as unreadable image bytes.
        /// </summary>
        public static System.Drawing.Image BuscaImagem(string Chave)
        {
            try
            {
                IDbCommand cmd = CommandSql.Select(
                    "SELECT Imagem FROM SoldarenNEW..ConfigIMG WHERE Chave = @Chave");
                cmd.Parameters.Add(DAL.ObjectParameter("@Chave", Chave ?? ""));
                var result = (byte[])DAL.ExecuteScalar(cmd);
                // Image.FromStream needs its stream to stay open for the whole life of the image,
                // so the stream is not disposed here.
                MemoryStream ms = new MemoryStream(result);
                return System.Drawing.Image.FromStream(ms);
            }
            catch { return null; }
        }

        /// <summary>
        /// Removes the row for a screen and function pair in ConfigPermissao. It returns the
        /// affected-row result from DbHelper.ExecuteNonQuery as a string. Null arguments are sent
        /// as empty strings.
        /// </summary>
        public static string DeletaPermissaoBalcaoCaixa(string tela, string funcao)
        {
            DbHelper db = new DbHelper();
            var cmd = DbHelper.CriarComando("DELETE FROM soldarenNEW..[ConfigPermissao] WHERE ConfigPermissao.Tela = @Tela and ConfigPermissao.Funcao = @Funcao", 120, CommandType.Text);
            cmd.Parameters.Add(DAL.ObjectParameter("@Tela", tela ?? ""));
            cmd.Parameters.Add(DAL.ObjectParameter("@Funcao", funcao ?? ""));
            return System.Convert.ToString(db.ExecuteNonQuery(cmd,
                eTipoReplicacao.Nao, null, true));
        }

        /// <summary>
        /// The delete runs first so that repeated calls leave one row per screen and function pair
        /// instead of adding duplicates. departamento is stored in the Nivel column.
        /// </summary>
        public static string InserirPermissaoBalcaoCaixa(string tela, string funcao, string departamento = "A")
        {
            DeletaPermissaoBalcaoCaixa(tela, funcao);
            DbHelper db = new DbHelper();
            var cmd = DbHelper.CriarComando("INSERT INTO soldarenNEW..[ConfigPermissao] ([Tela],[Funcao],[Nivel]) VALUES (@Tela, @Funcao, @Nivel)", 120, CommandType.Text);
            cmd.Parameters.Add(DAL.ObjectParameter("@Tela", tela ?? ""));
            cmd.Parameters.Add(DAL.ObjectParameter("@Funcao", funcao ?? ""));
            cmd.Parameters.Add(DAL.ObjectParameter("@Nivel", departamento ?? ""));
            return System.Convert.ToString(db.ExecuteNonQuery(cmd,
                eTipoReplicacao.Nao, null, true));
        }

        /// <summary>
        /// The DELETE is built with CommandSql.Select and run through ExecuteScalar. The string
        /// returned is whatever that scalar call yields, not a row count.
        /// </summary>
        public static string DeletaPermissaoADM(string funcao, string departamento)
        {
            IDbCommand cmd = CommandSql.Select("DELETE FROM DETNEW..[ConfigPermADM] WHERE Funcao = @Funcao and Departamento = @Departamento");
            cmd.Parameters.Add(DAL.ObjectParameter("@Funcao", funcao ?? ""));
            cmd.Parameters.Add(DAL.ObjectParameter("@Departamento", departamento ?? ""));
            return Convert.ToString(DAL.ExecuteScalar(cmd));
        }

        /// <summary>
        /// Deletes any matching function and department row first, then inserts, so the pair is
        /// stored once.
        /// </summary>
        public static string InserirPermissaoADM(string funcao, string departamento)
        {
            DeletaPermissaoADM(funcao, departamento);
            IDbCommand cmd = CommandSql.Select("INSERT INTO DETNEW..[ConfigPermADM] ([Funcao] ,[Departamento]) VALUES (@Funcao, @Departamento)");
            cmd.Parameters.Add(DAL.ObjectParameter("@Funcao", funcao ?? ""));
            cmd.Parameters.Add(DAL.ObjectParameter("@Departamento", departamento ?? ""));
            return Convert.ToString(DAL.ExecuteScalar(cmd));
        }

        /// <summary>
        /// COALESCE turns a NULL Valor_Cfg into an empty string before conversion. Convert.ToString
        /// also gives an empty string for a null result.
        /// </summary>
        public static string BuscaConfigGeralSERV(string Chave)
        {
            IDbCommand cmd = CommandSql.Select("SELECT COALESCE(Valor_Cfg ,'')FROM SoldarenNEW..ConfigGeral WHERE Chave_Cfg = @Chave");
            cmd.Parameters.Add(DAL.ObjectParameter("@Chave", Chave ?? ""));
            return Convert.ToString(DAL.ExecuteScalarServ(cmd));
        }

        /// <summary>
        /// The time comes from the database server's clock via GETDATE(), not from the local
        /// machine.
        /// </summary>
        public static DateTime GetDataHoraSQL()
        {
            return Convert.ToDateTime( DAL.ExecuteScalar(CommandSql.Select("SELECT GETDATE()")));
        }

        /// <summary>
        /// Replaces the value for a key. It deletes every row with that key and then inserts one.
        /// Both commands go through DbHelper with eTipoReplicacao.Repl, targeting only the single
        /// company code passed in.
        /// </summary>
        public static void GravarConfigGeralRe(int CodEmpresa,string Chave, string Valor)
        {
            DbHelper db = new DbHelper();
            var cmdDelete = DbHelper.CriarComando("DELETE FROM SoldarenNEW..ConfigGeral WHERE Chave_Cfg = @Chave", 120, CommandType.Text);
            cmdDelete.Parameters.Add(DAL.ObjectParameter("@Chave", Chave ?? ""));
            db.ExecuteNonQuery(cmdDelete, eTipoReplicacao.Repl, new int[]{CodEmpresa}, true);
            var cmdInsert = DbHelper.CriarComando("INSERT INTO SoldarenNEW..ConfigGeral(Chave_cfg,Valor_Cfg) VALUES(@Chave, @Valor)", 120, CommandType.Text);
            cmdInsert.Parameters.Add(DAL.ObjectParameter("@Chave", Chave ?? ""));
            cmdInsert.Parameters.Add(DAL.ObjectParameter("@Valor", Valor ?? ""));
            db.ExecuteNonQuery(cmdInsert, eTipoReplicacao.Repl, new int[] { CodEmpresa }, true);
        }

        /// <summary>
        /// Stores the image as JPEG whatever its source format was. All exceptions are swallowed,
        /// so a null image or a database error fails silently.
        /// </summary>
        public static void GravarConfigImg(string Chave, System.Drawing.Image Valor)
        {
            try
            {
                IDbCommand cmdCount = CommandSql.Select(
                    "SELECT Count(*) FROM SoldarenNEW..ConfigIMG WHERE Chave = @Chave");
                cmdCount.Parameters.Add(DAL.ObjectParameter("@Chave", Chave ?? ""));
                // Prefixing "0" lets an empty or null scalar parse as 0. A count of 3, for
                // example, becomes "03" and then 3.
                int retorno = System.Convert.ToInt32("0" + DAL.ExecuteScalar(cmdCount));
                string comandoSQL = "";

                using (MemoryStream memoryStream = new MemoryStream())
                {
                    Valor.Save(memoryStream, System.Drawing.Imaging.ImageFormat.Jpeg);
                    byte[] mImageByteStream = memoryStream.ToArray();

                    // A count of zero means the key is new and needs an INSERT. Otherwise the
                    // existing row's Imagem is updated in place.
                    if (retorno <= 0)
                    {
                        comandoSQL = "INSERT INTO SoldarenNEW..ConfigIMG(Chave,Imagem) VALUES(@Chave, @IMG )";

                    }
                    else
                    {
                        comandoSQL = "UPDATE SoldarenNEW..ConfigIMG SET Imagem = @IMG WHERE Chave = @Chave";
                    }



                    IDbCommand cmd = DAL.ObjectCommand();
                    cmd.CommandText = comandoSQL;
                    cmd.Parameters.Add(DAL.ObjectParameter("@Chave", Chave ?? ""));
                    // The bytes are sent with SqlDbType.Image so the provider treats them as
                    // binary data rather than inferring a type.
                    cmd.Parameters.Add(DAL.ObjectParameter("@IMG", mImageByteStream, SqlDbType.Image));
                    DAL.ExecuteNonQuery(cmd);
                }
            }
            catch { }
        }


        /// <summary>
        /// Same delete-then-insert replacement as GravarConfigGeralRe, but with
        /// eTipoReplicacao.Manual and no company list.
        /// </summary>
        public static void GravarConfigGeralALL(string Chave, string Valor)
        {
            DbHelper db = new DbHelper();
            var cmdDelete = DbHelper.CriarComando("DELETE FROM SoldarenNEW..ConfigGeral WHERE Chave_Cfg = @Chave", 120, CommandType.Text);
            cmdDelete.Parameters.Add(DAL.ObjectParameter("@Chave", Chave ?? ""));
            db.ExecuteNonQuery(cmdDelete, eTipoReplicacao.Manual, null, true);
            var cmdInsert = DbHelper.CriarComando("INSERT INTO SoldarenNEW..ConfigGeral(Chave_cfg,Valor_Cfg) VALUES(@Chave, @Valor)", 120, CommandType.Text);
            cmdInsert.Parameters.Add(DAL.ObjectParameter("@Chave", Chave ?? ""));
            cmdInsert.Parameters.Add(DAL.ObjectParameter("@Valor", Valor ?? ""));
            db.ExecuteNonQuery(cmdInsert, eTipoReplicacao.Manual, null, true);
        }

        /// <summary>
        /// Same delete-then-insert replacement through DAL.ExecuteNonQuerySRServ, with the
        /// statements built by CommandSql.Select.
        /// </summary>
        public static void GravarConfigGeralSERV(string Chave, string Valor)
        {
            IDbCommand cmdDelete = CommandSql.Select("DELETE FROM SoldarenNEW..ConfigGeral WHERE Chave_Cfg = @Chave");
            cmdDelete.Parameters.Add(DAL.ObjectParameter("@Chave", Chave ?? ""));
            DAL.ExecuteNonQuerySRServ(cmdDelete);
            IDbCommand cmdInsert = CommandSql.Select("INSERT INTO SoldarenNEW..ConfigGeral(Chave_cfg,Valor_Cfg) VALUES(@Chave, @Valor)");
            cmdInsert.Parameters.Add(DAL.ObjectParameter("@Chave", Chave ?? ""));
            cmdInsert.Parameters.Add(DAL.ObjectParameter("@Valor", Valor ?? ""));
            DAL.ExecuteNonQuerySRServ(cmdInsert);
        }



        /// <summary>
        /// Loads every row, since there is no WHERE clause. The column list comes from a blank
        /// instance of T.
        /// </summary>
        public static List<T> SelectTable<T>()
        {
            T ObjectType = (T)Activator.CreateInstance(typeof(T));
            return ListT<T>(CommandSql.SelectObjectToFieldsSql(ObjectType), null, null);
        }

        /// <summary>
        /// Builds the block INSERT for the whole list but does not run it, leaving execution to the
        /// caller.
        /// </summary>
        public static IDbCommand InsertBlockCommand<T>(List<T> lstT)
        {
            return CommandSql.CreateBlockInsertCommand<T>(lstT);
        }

        /// <summary>
        /// Builds the same block INSERT as InsertBlockCommand and runs it at once through
        /// DAL.ExecuteNonQuery.
        /// </summary>
        public static void ExecuteBlockCommand<T>(List<T> lstT)
        {
            DAL.ExecuteNonQuery(CommandSql.CreateBlockInsertCommand<T>(lstT));
        }
    }
}
