/*
 * Records error messages in the LogErros table of the local SQLite store. GravarLogErros stamps a
 * message with the current date and time and passes it to Insert, which runs a parameterised
 * INSERT through PersistenciaDbLocal on a fresh connection.
 */
using EvveTia.Classes.Config;
using System;
using System.Data;
using System.Data.SqlClient;
using System.Text;

namespace Max.Desktop.Dados
{
    public class LogErros
    {
        public long Id { get; set; }
        public DateTime Data { get; set; }
        public string Hora { get; set; }
        public string Documento { get; set; }
        public string Texto { get; set; }

        /// <summary>
        /// Id is left out of the INSERT because the table declares it AUTOINCREMENT, so SQLite
        /// assigns it.
        /// </summary>
        public static void Insert(LogErros logErros)
        {
            StringBuilder sql = new StringBuilder();
            sql.Append("Insert Into LogErros ");
            sql.Append("(Data,Hora,Documento,Texto)");
            sql.Append("Values(@Data,@Hora,@Documento,@Texto) ");

            IDbCommand objectCommand = PersistenciaDbLocal.ObjectCommand(sql.ToString());
            objectCommand.Parameters.Add(PersistenciaDbLocal.ObjectParameter("@Data", logErros.Data));
            objectCommand.Parameters.Add(PersistenciaDbLocal.ObjectParameter("@Hora", logErros.Hora));
            objectCommand.Parameters.Add(PersistenciaDbLocal.ObjectParameter("@Documento", logErros.Documento));
            objectCommand.Parameters.Add(PersistenciaDbLocal.ObjectParameter("@Texto", logErros.Texto));
            PersistenciaDbLocal.ExecuteNonQuery(objectCommand);
        }

        /// <summary>
        /// Database errors are already caught and shown in a message box by
        /// PersistenciaDbLocal.ExecuteNonQuery; this empty catch keeps any other exception from
        /// reaching the caller.
        /// </summary>
        public static void GravarLogErros(string documento, string msgErros)
        {
            try
            {
                // Data takes the day/month/year text through the ToDateTime extension, and Hora
                // keeps the clock time as text, so 2:05:09 pm is stored as 14:05:09.
                var logErros = new LogErros
                {
                    Data = System.DateTime.Now.ToString("dd/MM/yyyy").ToDateTime(),
                    Documento = documento,
                    Hora = System.DateTime.Now.ToString("HH:mm:ss"),
                    Texto = msgErros,
                };
                LogErros.Insert(logErros);
            }
            catch { }
        }
    }
}
