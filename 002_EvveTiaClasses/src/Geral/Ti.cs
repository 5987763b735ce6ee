/*
 * Groups small data-holding types for per-company comparisons and store connection records,
 * together with a few static helpers. ObterConexoesLojas reads every row of HISTORICO..CONEXAOLOJA
 * into ConexaoLoja objects through DbHelper. Descerialize loads a list of ConnectionStringDb
 * entries from an XML file. Decrypt turns Base64 Rijndael ciphertext back into UTF-8 text, using a
 * key held in a constant and an IV shared by every call. The nested types have no behavior of
 * their own.
 */
using DevExpress.Utils;
using DevExpress.XtraPrinting;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using System.Management;
using System.Security.Cryptography;
using System.Text;
using System.Xml.Serialization;


namespace EvveTia.Classes.Geral
{
    public class Ti
    {
        /// <summary>
        /// One connection entry as read from the XML file. CodEmpresa is a byte, so a company code
        /// above 255 cannot be held in it.
        /// </summary>
        public class ConnectionStringDb
        {
            public byte CodEmpresa { get; set; }
            public string ConnectionString{ get; set; }
            public string TypeDb { get; set; }
        }

        public class CompAdmLoja
        {
            public int CodEmpresa { get; set; }
            public long EstoqueAdm { get; set; }
            public long EstoqueLoja { get; set; }
        }

        public class CompMovAdmLoja
        {
            public int CodEmpresa { get; set; }
            public double ValorMovAdm { get; set; }
            public double ValorMovLoja { get; set; }
        }

        public class LojasSemConexao
        {
            public int CodEmpresa { get; set; }
            public string Mensagem { get; set; }
        }

        public class CompFechaCaixaAdmLoja
        {
            public int CodEmpresa { get; set; }
            public decimal ValorVendaAdm { get; set; }
            public decimal ValorVendaLoja { get; set; }
        }

        public class VendasLojas
        {
            public int CodEmpresa { get; set; }
            public decimal VendaDestino { get; set; }
            public decimal VendaOrigem { get; set; }
            public decimal Diferenca { get; set; }
        }

        public class ConexaoLoja
        {
            public int IdLoja { get; set; }
            public string UrlConexao { get; set; }
        }
        
        public static List<ConexaoLoja> ObterConexoesLojas()
        {
            var dbHelper = new DalviZa.Db.DbHelper();
            // The query text, 120 and CommandType.Text are passed to CriarComando. GetListaObjetos
            // turns the rows into ConexaoLoja objects.
            var lista = dbHelper.GetListaObjetos<ConexaoLoja>(DalviZa.Db.DbHelper.CriarComando("SELECT * FROM HISTORICO..CONEXAOLOJA ", 120, System.Data.CommandType.Text));
            return lista;
        }


        public static List<ConnectionStringDb> Descerialize(string Path)
        {
            // The XML root must deserialize as a List of ConnectionStringDb. A file that does not
            // match throws here rather than returning an empty list.
            XmlSerializer ser = new XmlSerializer(typeof(List<ConnectionStringDb>));
            StreamReader file = new StreamReader(Path);
            List<ConnectionStringDb> con = (List<ConnectionStringDb>)ser.Deserialize(file);
            return con;
        }

        #region Criptografia
        static IDbCommand Cmd = new SqlCommand();
        private const string cryptoKey = "CHAVE_CRIPTOGRAFIA_BASE64";
        static readonly byte[] bIV = new byte[16];

        public static string Decrypt(string text)
        {
            try
            {
                // Null or empty input returns null, not an empty string.
                if (string.IsNullOrEmpty(text)) return null;
                var bKey = Convert.FromBase64String(cryptoKey);
                var bText = Convert.FromBase64String(text);

                var rijndael = new RijndaelManaged { KeySize = 256 };
                var destream = new MemoryStream();
                // Ciphertext is written through a decrypting CryptoStream into a memory buffer.
                // The buffer holds the complete plaintext only after FlushFinalBlock processes the
                // last block and removes its padding.
                var decryptor = new CryptoStream(destream, rijndael.CreateDecryptor(bKey, bIV), CryptoStreamMode.Write);
                decryptor.Write(bText, 0, bText.Length);
                decryptor.FlushFinalBlock();
                var utf8 = new UTF8Encoding();
                return utf8.GetString(destream.ToArray());
            }
            catch
            {
                // Any failure returns the input unchanged, so a value that is not Base64 or does
                // not decrypt with this key passes through as it is. This includes text that was
                // never encrypted.
                return text;
            }
        }
        #endregion

        private List<VendasLojas> vd = new List<VendasLojas>();
        private static SqlConnection Conexao;
    }
}
