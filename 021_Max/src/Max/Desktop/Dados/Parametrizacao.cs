/*
 * Keeps the store's settings in the Parametrizacao table of the local SQLite file and maps them to
 * and from this object. Reading copies the first row onto a new instance, and writing uses
 * parameterised commands; each call goes through PersistenciaDbLocal, which opens and closes its
 * own connection. No statement here filters by key, so the table works as a single settings row:
 * reads ignore any extra rows, while the delete and the NSU update touch all of them.
 */
using System.Windows.Forms;

namespace Max.Desktop.Dados
{
    public class Parametrizacao
    {
        public int NumeroLoja { get; set; }
        public string CnpjEmpresa { get; set; }
        public string UltimoNsuRetSefaz { get; set; }
        public string TipoAmbiente { get; set; }
        public string UF { get; set; }
        public int IntervaloImportacao { get; set; }
        public string StringConexaoLoja { get; set; }
        public string Replicacao { get; set; }
        public byte[] CertDig { get; set; }
        public string SenhaCertDig { get; set; }   

        /// <summary>
        /// Returns null both when the query fails (GetDataTable has then shown its error box and
        /// returned null) and when the table has no rows; otherwise only the first row is used.
        /// </summary>
        public static Parametrizacao Consulta()
        {
            System.Text.StringBuilder sql = new System.Text.StringBuilder();
            sql.Append("Select * From Parametrizacao ");
            var data = PersistenciaDbLocal.GetDataTable(PersistenciaDbLocal.ObjectCommand(sql.ToString()));
            if (data == null || data.Rows.Count == 0)
                return null;
            var row = data.Rows[0];
            Parametrizacao parametrizacao = new Parametrizacao();
            // A NULL NumeroLoja becomes an empty string through ToString, which Convert.ToInt32
            // rejects with a FormatException; IntervaloImportacao is converted from the raw value,
            // so a DBNull there throws InvalidCastException instead.
            parametrizacao.NumeroLoja = System.Convert.ToInt32(row["NumeroLoja"].ToString());
            parametrizacao.CnpjEmpresa = row["CnpjEmpresa"].ToString();
            // NULL text columns such as this one come back as empty strings, since
            // DBNull.ToString() returns an empty string.
            parametrizacao.UltimoNsuRetSefaz = row["UltimoNsuRetSefaz"].ToString();
            parametrizacao.TipoAmbiente = row["TipoAmbiente"].ToString();
            parametrizacao.UF = row["UF"].ToString();
            parametrizacao.IntervaloImportacao = System.Convert.ToInt32(row["IntervaloImportacao"]);
            // The stored text is passed to DalviZa.Cripto.Decrypt, so the column must hold the
            // form that method accepts; Insert writes StringConexaoLoja unchanged, so callers must
            // hand it that stored form for the value to read back.
            parametrizacao.StringConexaoLoja = DalviZa.Cripto.Decrypt(row["StringConexaoLoja"].ToString());
            parametrizacao.Replicacao = row["Replicacao"].ToString();
            // The as cast yields null for a NULL BLOB rather than throwing.
            parametrizacao.CertDig = row["CertDig"] as byte[];
            parametrizacao.SenhaCertDig = row["SenhaCertDig"].ToString();
            return parametrizacao;
        }

        /// <summary>
        /// CnpjEmpresa is the table's primary key, so inserting a row with a CNPJ already present
        /// fails inside ExecuteNonQuery, which shows the error and returns null; calling Delete
        /// first replaces the settings row.
        /// </summary>
        public static void Insert(Parametrizacao parametrizacao)
        {
            System.Text.StringBuilder sql = new System.Text.StringBuilder();
            sql.Append("Insert Into Parametrizacao ");
            sql.Append("(NumeroLoja,CnpjEmpresa,UltimoNsuRetSefaz,TipoAmbiente,UF,IntervaloImportacao,StringConexaoLoja,Replicacao,CertDig,SenhaCertDig) ");
            sql.Append("Values(@NumeroLoja,@CnpjEmpresa,@UltimoNsuRetSefaz,@TipoAmbiente,@UF,@IntervaloImportacao,@StringConexaoLoja,@Replicacao,@CertDig,@SenhaCertDig) ");          
            
            System.Data.IDbCommand objectCommand = PersistenciaDbLocal.ObjectCommand(sql.ToString());

            objectCommand.Parameters.Add(PersistenciaDbLocal.ObjectParameter("@NumeroLoja", parametrizacao.NumeroLoja));
            objectCommand.Parameters.Add(PersistenciaDbLocal.ObjectParameter("@CnpjEmpresa", parametrizacao.CnpjEmpresa));
            objectCommand.Parameters.Add(PersistenciaDbLocal.ObjectParameter("@UltimoNsuRetSefaz", parametrizacao.UltimoNsuRetSefaz));
            objectCommand.Parameters.Add(PersistenciaDbLocal.ObjectParameter("@TipoAmbiente", parametrizacao.TipoAmbiente));
            objectCommand.Parameters.Add(PersistenciaDbLocal.ObjectParameter("@UF", parametrizacao.UF));
            objectCommand.Parameters.Add(PersistenciaDbLocal.ObjectParameter("@IntervaloImportacao", parametrizacao.IntervaloImportacao));
            objectCommand.Parameters.Add(PersistenciaDbLocal.ObjectParameter("@StringConexaoLoja", parametrizacao.StringConexaoLoja));
            objectCommand.Parameters.Add(PersistenciaDbLocal.ObjectParameter("@Replicacao", parametrizacao.Replicacao));
            objectCommand.Parameters.Add(PersistenciaDbLocal.ObjectParameter("@CertDig", parametrizacao.CertDig));
            objectCommand.Parameters.Add(PersistenciaDbLocal.ObjectParameter("@SenhaCertDig", parametrizacao.SenhaCertDig));
            PersistenciaDbLocal.ExecuteNonQuery(objectCommand);
        }

        /// <summary>
        /// With no WHERE clause, every settings row is removed.
        /// </summary>
        public static void Delete()
        {
            System.Data.IDbCommand objectCommand = PersistenciaDbLocal.ObjectCommand("Delete From Parametrizacao");
            PersistenciaDbLocal.ExecuteNonQuery(objectCommand);
        }

        /// <summary>
        /// With no WHERE clause, every row gets the new NSU; a null argument is sent as DBNull so
        /// the column is set to SQL NULL.
        /// </summary>
        public static void UpdateUltimoNsuRetSefaz(string ultimoNsuRetSefaz)
        {
            string strSql = "Update Parametrizacao Set UltimoNsuRetSefaz = @UltimoNsuRetSefaz";
            System.Data.IDbCommand objectCommand = PersistenciaDbLocal.ObjectCommand(strSql);
            objectCommand.Parameters.Add(PersistenciaDbLocal.ObjectParameter("@UltimoNsuRetSefaz", (object)ultimoNsuRetSefaz ?? System.DBNull.Value));
            PersistenciaDbLocal.ExecuteNonQuery(objectCommand);
        }
    }
}
