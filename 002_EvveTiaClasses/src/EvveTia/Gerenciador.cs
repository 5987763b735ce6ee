using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Data;
using EvveTia.Classes.AcessoDados;
using System.Reflection;
using System.IO;
using System.Drawing;

namespace EvveTia
{
    /// <summary>
    /// Objetivo: classes destinadas a selecionar, validar, inserir, alterar e excluir registros de tabelas onde o nome das 
    //            colunas da tabela são nomadas igual ao nome das propriedades da classe que vai transportar os dados
    /// </summary>
    public class Gerenciador
    {
        /// <summary>
        /// Objetivo: Gerênciador que insere registros no Banco de dados
        /// </summary>
        public static int Insert<T>(T objectType)
        {
            int intRetorno = (int)DAL.ExecuteNonQuery(CommandSql.Insert(objectType));
            return intRetorno;
        }

        public static int InsertAll<T>(T objectType)
        {
            // The command is sent to every store database via Geral.NumeroLoja. The return value
            // is whatever count DAL reports for that fan-out.
            int intRetorno = (int)DAL.ExecuteNonQueryAll(Geral.NumeroLoja,CommandSql.Insert(objectType));
            return intRetorno;   
        }

        public static int InsertSERV<T>(T objectType)
        {
            // On the central, this call does nothing and returns 0, so no rows are reported as
            // affected.
            if (Geral.ExecultandoNaCentral) return 0;

            int intRetorno = (int)DAL.ExecuteNonQuerySRServ(CommandSql.Insert(objectType));
            return intRetorno;
        }

        public static int InsertSR<T>(T objectType)
        {
            int intRetorno = (int)DAL.ExecuteNonQuerySR(CommandSql.Insert(objectType));
            return intRetorno;
        }

        /// <summary>
        /// Objetivo: Gerênciador que altera registros no Banco de dados
        /// </summary>
        public static int Update<T>(T objectType)
        {
            int intRetorno = (int)DAL.ExecuteNonQuery(CommandSql.Update(objectType));
            return intRetorno;
        }

        public static int UpdateAll<T>(T objectType)
        {
            int intRetorno = (int)DAL.ExecuteNonQueryAll(Geral.NumeroLoja, CommandSql.Update(objectType));
            return intRetorno;
        }

        public static int UpdateSR<T>(T objectType)
        {
            int intRetorno = (int)DAL.ExecuteNonQuerySR(CommandSql.Update(objectType));
            return intRetorno;
        }

        /// <summary>
        /// Objetivo: Gerênciador que deleta registros no Banco de dados
        /// </summary>
        public static int Delete<T>(T objectType)
        {
            int intRetorno = (int)DAL.ExecuteNonQuery(CommandSql.Delete(objectType));
            return intRetorno;
        }

        public static int DeleteAll<T>(T objectType)
        {
            int intRetorno = (int)DAL.ExecuteNonQueryAll(Geral.NumeroLoja, CommandSql.Delete(objectType));
            return intRetorno;
        }

        public static int DeleteSERV<T>(T objectType)
        {

            // As in InsertSERV, on the central this returns 0 without running the delete.
            if (Geral.ExecultandoNaCentral) return 0;

            int intRetorno = (int)DAL.ExecuteNonQuerySRServ(CommandSql.Delete(objectType));
            return intRetorno;
        }

        public static int DeleteSR<T>(T objectType)
        {
            int intRetorno = (int)DAL.ExecuteNonQuerySR(CommandSql.Delete(objectType));
            return intRetorno;
        }

        /// <summary>
        /// Objetivo: Verifica se existro registros que apontam para outra tabela
        /// </summary>
        public static bool ExistsForeignKey<T>(T objectType)
        {
            // A null scalar is treated as 0.
            int intRetorno = Convert.ToInt32(DAL.ExecuteScalar(CommandSql.ExistsForeignKey(objectType)) ?? 0);
            return (intRetorno > 0 ? true : false);
          
        }

        /// <summary>
        /// Objetivo: Retorna o Valor maximo de um campo digitado na tabela passada
        /// </summary>
        public static object MaxValue<T>(T objectType, string field)
        {
            object obj = DAL.ExecuteScalar(CommandSql.MaxValue(objectType, field));

            // obj is dereferenced here, so a null scalar throws. An all-NULL column, which comes
            // back as DBNull, is returned as the int 0 instead of the column's own type.
            if (obj.GetType() == typeof(DBNull))
            { obj = 0; }

            return obj;           
        }

        /// <summary>
        /// Camada Entity
        /// ListT
        /// </summary>
        /// <returns>lstT</returns>
        /// 
        public static List<T> ListT<T>(StringBuilder strSqlSelect, StringBuilder strSqlWhere = null, List<object> parameters = null)
        {
            IDbCommand cmd = DAL.ObjectCommand();

            List<T> lstT = new List<T>();

            StringBuilder strSqlQuery = new StringBuilder();

            strSqlQuery.Append(strSqlSelect);

            if (strSqlWhere != null)
            {
                // strSqlWhere is a comma-separated list of column names, and parameters must hold
                // one value per name in the same order. For example "Loja,Codigo" with {1, 42}
                // builds "Where Loja=@Loja And Codigo=@Codigo" and binds 1 and 42. If parameters
                // has fewer items than the list, parameters[i] throws.
                List<string> whereParam = strSqlWhere.ToString().Split(',').ToList();
                string and = " ";

                strSqlQuery.Append(" Where ");
                for (int i = 0; i < whereParam.ToList().Count; i++)
                {
                    and = (i < whereParam.ToList().Count - 1) ? " And " : " ";
                    strSqlQuery.Append(whereParam[i] + "=@" + whereParam[i] + and);
                    cmd.Parameters.Add(DAL.ObjectParameter("@" + whereParam[i], parameters[i]));
                }
            }

            cmd.CommandText = strSqlQuery.ToString();

            using (IDataReader dataReader = DAL.GetDataReader(cmd))
            {
                if (dataReader != null)
                {
                    while (dataReader.Read())
                    {
                        // T needs a public parameterless constructor, because
                        // Activator.CreateInstance is used to build one object per row.
                        T retorno = (T)Activator.CreateInstance(typeof(T));

                        for (int i = 0; i < dataReader.FieldCount; i++)
                        {
                            PropertyInfo info = typeof(T).GetProperty(dataReader.GetName(i));
                            // Each column name in the result must match a property name on T.
                            // GetProperty returns null for an unmatched column, and SetValue then
                            // throws. DBNull becomes null, and decimal columns are converted to
                            // float, so the matching properties must be float or float?.
                            info.SetValue(retorno, (dataReader[i] == DBNull.Value) ? null : (dataReader.GetFieldType(i) == typeof(decimal) ? Convert.ToSingle(dataReader[i]) : dataReader[i]), null);
                        }
                        lstT.Add(retorno);
                    }
                }
            }
            cmd.Dispose();
            // A full collection is forced after every query, which adds a pause on each call.
            GC.Collect();
            return lstT;
        }
       
        public static List<T> ListTServ<T>(StringBuilder strSqlSelect, StringBuilder strSqlWhere = null, List<object> parameters = null)
        {
        
       
            IDbCommand cmd = DAL.ObjectCommand();

            List<T> lstT = new List<T>();

            StringBuilder strSqlQuery = new StringBuilder();

            strSqlQuery.Append(strSqlSelect);

            if (strSqlWhere != null)
            {
                List<string> whereParam = strSqlWhere.ToString().Split(',').ToList();
                string and = " ";

                strSqlQuery.Append(" Where ");
                for (int i = 0; i < whereParam.ToList().Count; i++)
                {
                    and = (i < whereParam.ToList().Count - 1) ? " And " : " ";
                    strSqlQuery.Append(whereParam[i] + "=@" + whereParam[i] + and);
                    cmd.Parameters.Add(DAL.ObjectParameter("@" + whereParam[i], parameters[i]));
                }
            }

            cmd.CommandText = strSqlQuery.ToString();

            // Unlike ListT, this version reads from a DataTable filled through the Serv
            // connection, so it walks Rows and Columns instead of a live reader.
            using (DataTable dataReader = DAL.GetDataReaderServ(cmd))
            {
                if (dataReader != null) 
                {
                    for (int i = 0; i < dataReader.Rows.Count; i++)
                    {
                        T retorno = (T)Activator.CreateInstance(typeof(T));

                        for (int j = 0; j < dataReader.Columns.Count; j++)
                        {
                            PropertyInfo info = typeof(T).GetProperty(dataReader.Columns[j].ColumnName);
                            // The mapping rules are the same as in ListT: DBNull becomes null,
                            // decimal becomes float, and each column must match a property name.
                            info.SetValue(retorno, (dataReader.Rows[i].ItemArray.GetValue(j) == DBNull.Value) ? null : (dataReader.Columns[j].DataType == typeof(decimal) ? Convert.ToSingle(dataReader.Rows[i].ItemArray.GetValue(j)) : dataReader.Rows[i].ItemArray.GetValue(j)), null);
                        }
                        lstT.Add(retorno);
                    }
                }
            }
            cmd.Dispose();
            GC.Collect();

            return lstT;
        }

        public static List<T> ListT<T>(IDbCommand command)
        {
            List<T> lstT = new List<T>();
            using (IDataReader dataReader = DAL.GetDataReader(command))
            {
                if (dataReader != null)
                {
                    while (dataReader.Read())
                    {
                        T retorno = (T)Activator.CreateInstance(typeof(T));

                        for (int i = 0; i < dataReader.FieldCount; i++)
                        {
                            // Here a column with no matching property, or a value that cannot be
                            // assigned, is skipped silently. The object is still added with that
                            // property left at its default.
                            try
                            {
                                string teste = dataReader.GetName(i);
                                PropertyInfo info = typeof(T).GetProperty(dataReader.GetName(i));
                                info.SetValue(retorno, (dataReader[i] == DBNull.Value) ? null : (dataReader.GetFieldType(i) == typeof(decimal) ? Convert.ToSingle(dataReader[i]) : dataReader[i]), null);
                            }
                            catch (Exception)
                            {
                            }
                        }
                        lstT.Add(retorno);
                    }
                }
            }
            command.Dispose();
            GC.Collect();
            return lstT;
        }

        /// <summary>
        /// Camada Entity
        /// Find
        /// </summary>
        /// <returns>T</returns>
        /// 
        public static T Find<T>(StringBuilder strSqlSelect, StringBuilder strSqlWhere = null, List<object> parameters = null)
        {
            //Command do Sql
            IDbCommand cmd = DAL.ObjectCommand();
            //Lista de T's que ira voltar todos os resultados
            List<T> lstT = new List<T>();
            //Objeto retorno igual a T
            T retorno = (T)Activator.CreateInstance(typeof(T));
            //Inicia StringBuilder que montará a SQL
            StringBuilder strSqlQuery = new StringBuilder();
            //Concatena o Select passado no metodo
            strSqlQuery.Append(strSqlSelect);
            //verifica se há parametros de where
            if (strSqlWhere != null)
            {
                //quebra lista de parametros do where, essa lista vem sempre separada por virgula.
                List<string> whereParam = strSqlWhere.ToString().Split(',').ToList();
                string and = " ";
                //concatena o Where na SQL
                strSqlQuery.Append(" Where ");
                //um laço de Adição dos parametros de cada vez para aumentar a
                //segurança.
                for (int i = 0; i < whereParam.ToList().Count; i++)
                {
                    //checagem para verificar se é o ultimo parametro do where
                    //se for não coloca and apos o parametro
                    and = (i < whereParam.ToList().Count - 1) ? " And " : " ";
                    //concatena os parametros na SQL
                    strSqlQuery.Append(whereParam[i] + "=@" + whereParam[i] + and);
                    //adiciona os parametros no commando sql
                    cmd.Parameters.Add(DAL.ObjectParameter("@" + whereParam[i], parameters[i]));
                }
            }
            //coloca a sql no command necessario a consulta
            cmd.CommandText = strSqlQuery.ToString();
            using (IDataReader dataReader = DAL.GetDataReader(cmd))
            {
                if (dataReader != null)
                {
                    while (dataReader.Read())
                    {
                        for (int i = 0; i < dataReader.FieldCount; i++)
                        {
                            string GetName = dataReader.GetName(i);
                            object obj = dataReader[i];
                            PropertyInfo info = typeof(T).GetProperty(dataReader.GetName(i));
                            info.SetValue(retorno, (dataReader[i] == DBNull.Value) ? null : (dataReader.GetFieldType(i) == typeof(decimal) ? Convert.ToSingle(dataReader[i]) : dataReader[i]), null);
                        }
                        lstT.Add(retorno);
                    }
                }
            }
            cmd.Dispose();

            // When no row is found the result is default(T), which is null for classes. Callers
            // must check for null.
            if (lstT.Count > 0) return lstT[0];
            return default(T);
        }

        /// <summary>
        /// Camada Entity
        /// Find
        /// </summary>
        /// <returns>T</returns>
        /// 
        public static T Find<T>(IDbCommand cmd)
        {
            //Lista de T's que ira voltar todos os resultados
            List<T> lstT = new List<T>();
            //Objeto retorno igual a T
            T retorno = (T)Activator.CreateInstance(typeof(T));

            using (IDataReader dataReader = DAL.GetDataReader(cmd))
            {
                if (dataReader != null)
                {
                    while (dataReader.Read())
                    {
                        for (int i = 0; i < dataReader.FieldCount; i++)
                        {
                            PropertyInfo info = typeof(T).GetProperty(dataReader.GetName(i));
                            info.SetValue(retorno, (dataReader[i] == DBNull.Value) ? null : (dataReader.GetFieldType(i) == typeof(decimal) ? Convert.ToSingle(dataReader[i]) : dataReader[i]), null);
                        }
                        lstT.Add(retorno);
                    }
                }
            }
            cmd.Dispose();
            GC.Collect();

            if (lstT.Count > 0) return lstT[0];
            return default(T);
        }

        /// <summary>
        /// Camada Entity
        /// ListObjectCommand
        /// Lista O comando a ser realizado para cada objeto
        /// </summary>
        /// <returns>T</returns> 
        public static List<IDbCommand> ListObjectCommand<T>(List<T> lstT, int commandType)
        {

            List<IDbCommand> returnCommand = new List<IDbCommand>();
            //etapa de adicionar os parametros, essa etapa é segura, 
            //pois é usado apenas os paramentros presentes no Objeto que o usuario enviou.
            foreach (T value in lstT)
            {

                // Null items are skipped, so the returned list can be shorter than lstT.
                if (value == null) continue;

                //inicia check de tipo de comando emcima do forech dos objetos
                //para não ter viagens desnecessarias ao forech

                //caso for add;
                if (commandType == 1)
                {
                    returnCommand.Add(CommandSql.Insert(value));
                }
                //caso for update;
                else if (commandType == 2)
                {
                    returnCommand.Add(CommandSql.Update(value));
                }
                //caso for delete;
                else if (commandType == 3)
                {
                    returnCommand.Add(CommandSql.Delete(value));
                }
            }

            return returnCommand;
        }

        /// <summary>
        /// Monta o comando com a chave e o valor passados como parametros
        /// </summary>
        private static IDbCommand ComandoChave(string sql, string Chave, string Valor)
        {
            IDbCommand cmd = CommandSql.Select(sql);
            // A null key is bound as an empty string, so the query matches rows whose key is empty
            // rather than failing.
            cmd.Parameters.Add(DAL.ObjectParameter("@Chave", Chave ?? ""));
            // @Valor is bound only when the SQL uses it, so SELECT and DELETE carry just @Chave.
            if (sql.Contains("@Valor"))
            {
                cmd.Parameters.Add(DAL.ObjectParameter("@Valor", Valor ?? ""));
            }
            return cmd;
        }

        /// <summary>
        /// Metodo que busca o valor da chave passada na tabela ConfigGeral
        /// </summary>
        public static string BuscaConfigGeral(string Chave)
        {
            // COALESCE turns a NULL value into ''. A missing key yields a null scalar, which
            // Convert.ToString also turns into "". Callers therefore cannot tell a missing key
            // from an empty value.
            return Convert.ToString(DAL.ExecuteScalar(ComandoChave("SELECT COALESCE(Valor_Cfg ,'')FROM SoldarenNEW..ConfigGeral WHERE Chave_Cfg =@Chave", Chave, null)));
        }

        /// <summary>
        /// Metodo que busca todas as chaves e valores da tabela ConfigGeral
        /// </summary>
        public static Dictionary<string,string> BuscaConfigGeral()
        {
            Dictionary<string, string> retorno = new Dictionary<string, string>();
            using (IDataReader SQLDATA = DAL.GetDataReader(CommandSql.Select("select chave_Cfg,Valor_Cfg from detnew..configgeral where chave_Cfg not like'W_PerfComp_%'")))
            {
            // The reader is disposed when this block ends.
            while (SQLDATA.Read())
            {
                // Duplicate keys keep the first value read. Keys starting with W_PerfComp_ are
                // excluded by the query.
                if (!retorno.ContainsKey(Convert.ToString(SQLDATA.GetValue(0))))
                {
                    retorno.Add(Convert.ToString(SQLDATA.GetValue(0)), Convert.ToString(SQLDATA.GetValue(1)));
                }
            }
            }
            return retorno;
        }

        /// <summary>
        /// Metodo que busca o valor da chave passada na tabela ConfigIMG
        /// </summary>
        public static Image BuscaImagem(string Chave)
        {
            try
            {
                // A missing key, a NULL image or bytes that are not a valid image all throw. The
                // catch turns every one of these cases into a null return.
                byte[] SQLDATA = (byte[])DAL.ExecuteScalar(
                        ComandoChave("SELECT Imagem FROM SoldarenNEW..ConfigIMG WHERE Chave =@Chave", Chave, null));

                MemoryStream ms = new MemoryStream(SQLDATA);

                return Image.FromStream(ms);
                
            }
            catch
            { }
            return null;
        }
        
        public static string BuscaConfigGeralSERV(string Chave)
        {
            return Convert.ToString(DAL.ExecuteScalarServ(ComandoChave("SELECT COALESCE(Valor_Cfg ,'')FROM SoldarenNEW..ConfigGeral WHERE Chave_Cfg =@Chave", Chave, null)));
        }  

        /// <summary>
        /// Objetivo: remove valor do id passado
        /// </summary>
        public static string RemoveConfigGeral(string Chave)
        {
            return Convert.ToString(DAL.ExecuteScalar(ComandoChave("DELETE FROM SoldarenNEW..ConfigGeral WHERE Chave_Cfg =@Chave", Chave, null)));
        }

        public static DateTime GetDataHoraSQL()
        {
            return Convert.ToDateTime(DAL.ExecuteScalar(CommandSql.Select("SELECT GETDATE()")));
        }

        /// <summary>
        /// Objetivo: grava valor da chave
        /// </summary>
        public static void GravarConfigGeralRe(int CodEmpresa, string Chave, string Valor)
        {
            object valor_antigo = DAL.ExecuteScalar(ComandoChave("SELECT Valor_Cfg FROM SoldarenNEW..ConfigGeral WHERE Chave_Cfg =@Chave", Chave, null));

            // Only a missing key takes the INSERT path; an existing key is updated even when its
            // stored value is empty.
            if (valor_antigo == null)
            {
                // Both writes go to the company given by CodEmpresa, but the existence check above
                // reads through the default ExecuteScalar connection.
                DAL.ExecuteNonQuery(CodEmpresa, ComandoChave("INSERT INTO SoldarenNEW..ConfigGeral(Chave_cfg,Valor_Cfg) VALUES(@Chave,@Valor)", Chave, Valor));
            }
            else
            {
                // Note that the INSERT targets SoldarenNEW while the UPDATE targets DETNEW. Both
                // database names must stay aligned with the deployment.
                DAL.ExecuteNonQuery(CodEmpresa, ComandoChave("UPDATE DETNEW..ConfigGeral SET Valor_cfg =@Valor WHERE Chave_cfg =@Chave", Chave, Valor));
            }
        }

        /// <summary>
        /// Objetivo: grava valor da chave
        /// </summary>
        public static void GravarConfigGeral(string Chave, string Valor)
        {
            object valor_antigo = DAL.ExecuteScalar(ComandoChave("SELECT Valor_Cfg FROM SoldarenNEW..ConfigGeral WHERE Chave_Cfg =@Chave", Chave, null));

            if (valor_antigo == null)
            {
                // The lookup uses ExecuteScalar, but the write goes through ExecuteNonQuerySR.
                DAL.ExecuteNonQuerySR(ComandoChave("INSERT INTO SoldarenNEW..ConfigGeral(Chave_cfg,Valor_Cfg) VALUES(@Chave,@Valor)", Chave, Valor));
            }
            else
            {
                DAL.ExecuteNonQuerySR(ComandoChave("UPDATE DETNEW..ConfigGeral SET Valor_cfg =@Valor WHERE Chave_cfg =@Chave", Chave, Valor));
            }
        }
        /// <summary>
        /// Objetivo: grava valor da chave de imagem
        /// </summary>
        public static void GravarConfigImg(string Chave, Image Valor)
        {
            try
            {
                // Prefixing "0" keeps Convert.ToInt32 from failing on a null scalar: null becomes
                // "0", and a count of 5 becomes "05", which is still 5.
                Int32 qtd = Convert.ToInt32( "0"+ DAL.ExecuteScalar(ComandoChave("SELECT Count(*) FROM SoldarenNEW..ConfigIMG WHERE Chave =@Chave", Chave, null)));
                string sql = "";

                MemoryStream bitm = new MemoryStream();

                // The image is always stored as JPEG whatever its source format, so transparency
                // and lossless detail are not kept.
                Valor.Save(bitm, System.Drawing.Imaging.ImageFormat.Jpeg);
                
                byte[] valorImagem = bitm.ToArray();

                if (qtd <= 0)
                {
                    sql = "INSERT INTO SoldarenNEW..ConfigIMG(Chave,Imagem) VALUES(@Chave, @IMG )";
                }
                else
                {
                    sql = "UPDATE SoldarenNEW..ConfigIMG SET Imagem = @IMG WHERE Chave =@Chave";
                }
                IDbCommand cmd = DAL.ObjectCommand();
                cmd.CommandText = sql;//o comando recebe o comando sql com os parametros
                cmd.Parameters.Add(DAL.ObjectParameter("@Chave", Chave ?? ""));
                cmd.Parameters.Add(DAL.ObjectParameter("@IMG", valorImagem, SqlDbType.Image));//adiciona os parametros selecionados
                DAL.ExecuteNonQuery(cmd);
            }
            catch
            { throw; }
        }

        public static void GravarConfigGeralALL(string Chave, string Valor)
        {
            object valor_antigo = DAL.ExecuteScalar(ComandoChave("SELECT Valor_Cfg FROM SoldarenNEW..ConfigGeral WHERE Chave_Cfg =@Chave", Chave, null));

            if (valor_antigo == null)
            {
                // The check runs only against the local database, while the write is sent to all
                // stores. A store that lacks the key still receives an UPDATE when the local value
                // exists.
                DAL.ExecuteNonQueryAll(Geral.NumeroLoja, ComandoChave("INSERT INTO SoldarenNEW..ConfigGeral(Chave_cfg,Valor_Cfg) VALUES(@Chave,@Valor)", Chave, Valor));
            }
            else
            {
                DAL.ExecuteNonQueryAll(Geral.NumeroLoja, ComandoChave("UPDATE DETNEW..ConfigGeral SET Valor_cfg =@Valor WHERE Chave_cfg =@Chave", Chave, Valor));
            }
        }

        public static void GravarConfigGeralSERV(string Chave, string Valor)
        {
            // Both the check and the write use the Serv connections, so this method works entirely
            // against that server.
            string valor_antigo = Convert.ToString(DAL.ExecuteScalarServ(ComandoChave("SELECT Valor_Cfg FROM SoldarenNEW..ConfigGeral WHERE Chave_Cfg =@Chave", Chave, null)));

            if (string.IsNullOrEmpty(valor_antigo))
            {
                DAL.ExecuteNonQuerySRServ(ComandoChave("INSERT INTO SoldarenNEW..ConfigGeral(Chave_cfg,Valor_Cfg) VALUES(@Chave,@Valor)", Chave, Valor));
            }
            else
            {
                DAL.ExecuteNonQuerySRServ(ComandoChave("UPDATE DETNEW..ConfigGeral SET Valor_cfg =@Valor WHERE Chave_cfg =@Chave", Chave, Valor));
            }
        }

        /// <summary>
        /// Objetivo: busca o valor da chave passada
        /// </summary>
        public static string BuscaConfigXML(string Chave)
        {
            return Convert.ToString(DAL.ExecuteScalar(ComandoChave("SELECT COALESCE(XML_cxml ,'')FROM SoldarenNEW..ConfigXML WHERE Chave_cxml =@Chave", Chave, null)));
        }

        /// <summary>
        /// Objetivo: remove valor do id passado
        /// </summary>
        public static string RemoveConfigXML(string Chave)
        {
            return Convert.ToString(DAL.ExecuteScalar(ComandoChave("DELETE FROM SoldarenNEW..ConfigXML WHERE Chave_cxml =@Chave", Chave, null)));
        }


        public static void GravarConfigXML(string Chave, string Valor)
        {
            object valor_antigo = DAL.ExecuteScalar(ComandoChave("SELECT XML_cxml FROM SoldarenNEW..ConfigXML WHERE Chave_cxml =@Chave", Chave, null));

            if (valor_antigo == null)
            {
                DAL.ExecuteNonQuery(ComandoChave("INSERT INTO SoldarenNEW..ConfigXML(Chave_cxml,XML_cxml) VALUES(@Chave,@Valor)", Chave, Valor));
            }
            else
            {
                // This UPDATE names no database, so it runs against whatever database the
                // connection is currently using.
                DAL.ExecuteNonQuery(ComandoChave("UPDATE ConfigXML SET XML_cxml =@Valor WHERE Chave_cxml =@Chave", Chave, Valor));
            }
        }
        /// <summary>
        /// Gerenciador para selecionar uma tabela sem where
        /// </summary>
        public static List<T> SelectTable<T>()
        {
           
            // A throwaway instance is created only so CommandSql can derive the column list from
            // T's properties.
            T objectType = (T)Activator.CreateInstance(typeof(T));
            // With a null where clause, parameters are never read, so passing null for them is
            // allowed.
            return ListT<T>(CommandSql.SelectObjectToFieldsSql(objectType), null, null);
        }

        /// <summary>
        /// Método destinado a manipular o comando de insert em blocos.
        /// </summary>
        /// <returns>Retorna o comando a ser manipulado no ADO.NET</returns>
        /// <param name="lstT">Lista com os registros que serão inseridos.</param>
        public static IDbCommand InsertBlockCommand<T>(List<T> lstT)
        {
            return CommandSql.CreateBlockInsertCommand<T>(lstT);
        }

        /// <summary>
        /// Método destinado a executar o comando de insert em blocos.
        /// </summary>
        /// <param name="lstT">Lista com os registros que serão inseridos.</param>
        public static void ExecuteBlockCommand<T>(List<T> lstT)
        {
            // The whole list is sent as one block insert command on the default connection.
            DAL.ExecuteNonQuery(CommandSql.CreateBlockInsertCommand<T>(lstT));
        }

        /// <summary>
        /// Método destinado a executar o comando de insert em blocos.
        /// </summary>
        /// <param name="lstT">Lista com os registros que serão inseridos.</param>
        public static void ExecuteBlockCommandSR<T>(List<T> lstT)
        {
            DAL.ExecuteNonQuerySR(CommandSql.CreateBlockInsertCommand<T>(lstT));
        }
    }
}
