/*
 * Helpers for loading the certificate from stored bytes and for saving NF-e XML under month
 * folders. Two non-public DAL members are reached by reflection, one to get a connection and one
 * to turn a command into SQL text. GerarScriptReplicacao builds on that text, encrypting it and
 * wrapping it in an INSERT for the replication command table.
 */
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Config;
using System;
using System.Data;
using System.IO;
using System.Reflection;
using System.Security.Cryptography.X509Certificates;
using System.Text;
using System.Windows.Forms;
using System.Xml;

namespace Max.Desktop.Utils
{
    public static class Util
    {
        /// <summary>
        /// Valida o arquivo bites do certificado digital
        /// </summary>
        /// <param name="byteCertDigital"></param>
        /// <param name="senhaCertDig"></param>
        /// <returns></returns>
        public static X509Certificate2 ValidaArquivoCertDigital(byte[] byteCertDigital, string senhaCertDig, bool validar = true)
        {
            try
            {
                // The bytes are read as a password-protected certificate file, with its key placed
                // in the machine key store, persisted and exportable.
                var certificado = new X509Certificate2(byteCertDigital, senhaCertDig, X509KeyStorageFlags.MachineKeySet | X509KeyStorageFlags.Exportable | X509KeyStorageFlags.PersistKeySet);
                // With validar false there is no expiry check, so an expired certificate is
                // returned as is.
                if(validar)
                {
                    if (certificado.NotAfter < DateTime.Now)
                    {
                        MessageBox.Show($"Data de validade Certificado '{certificado.NotAfter.ToString("dd/MM/yyyy")}' expirada!", "Atenção", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                        return null;
                    }
                }
                return certificado;
            }
            catch (Exception ex)
            {
                // With validar false any load error returns null without a message. Otherwise an
                // error mentioning 'senha' is shown as a wrong-password message, and any other
                // error is shown as is.
                if (!validar) return null;
                var msg = ex.Message.ToLower().Contains("senha") ? "Senha Certificado Digital inválida!" : ex.Message;
                MessageBox.Show($"Erro {msg} ", "Atenção", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                return null;
            }
        }
        /// <summary>
        /// Salas Xml no Diretorio XmlNFe
        /// </summary>
        /// <param name="xmlDoc"> Documento Xml </param>
        /// <param name="nameFile">Nome Arquivo Xml</param>
        public static void SalvarXmlDisco(XmlDocument xmlDoc, string nameFile)
        {
            string PathLocal = "";
            DateTime dataEmissao;
            try
            {
                var xmlNameSpace = new XmlNamespaceManager(xmlDoc.NameTable);
                xmlNameSpace.AddNamespace("n", "http://www.portalfiscal.inf.br/nfe");
                // The emission date comes from nfeProc/NFe/infNFe/ide/dhEmi in the NF-e namespace;
                // a missing node or an unreadable value falls back to today.
                dataEmissao = Convert.ToDateTime(xmlDoc.SelectSingleNode("n:nfeProc/n:NFe/n:infNFe/n:ide/n:dhEmi", xmlNameSpace).InnerText);
            }
            catch
            {
                dataEmissao = DateTime.Now.ToString("dd/MM/yyyy").ToDateTime();
            }
            PathLocal = Environment.CurrentDirectory + "\\XmlNFe";
            if (!Directory.Exists(PathLocal)) { Directory.CreateDirectory(PathLocal); }

            // Files are grouped by emission month, so a note emitted in July goes under XmlNFe\07-
            // followed by the four-digit year.
            var path = PathLocal + "\\" + dataEmissao.ToString("MM-yyyy");
            if (!Directory.Exists(path)) {Directory.CreateDirectory(path); }

            string caminhoArquivo = path + "\\" + nameFile;

            using (var xmlTextWriter = new XmlTextWriter(caminhoArquivo, Encoding.UTF8))
            {
                // The XML is written without indentation, and an existing file with the same name
                // is overwritten.
                xmlTextWriter.Formatting = System.Xml.Formatting.None;
                xmlDoc.Save(xmlTextWriter);
            }
        }
        /// <summary>
        /// Cria conexão com banco de replicação
        /// </summary>
        /// <returns></returns>
        public static IDbConnection ConnectionEvveTia()
        {
            var dal = typeof(EvveTia.Classes.AcessoDados.DAL);
            // The member is found by name at runtime. If DAL no longer has it, GetMethod returns
            // null and Invoke throws.
            MethodInfo method = dal.GetMethod("ObjectConnection", BindingFlags.Static | BindingFlags.NonPublic);
            return method.Invoke(null, null) as IDbConnection;
        }
        /// <summary>
        /// Gera script a ser enviado para replicação para as lojas
        /// </summary>
        /// <param name="cmd"></param>
        /// <param name="numeroLoja"></param>
        /// <returns></returns>
        public static string GerarScriptReplicacao(IDbCommand cmd, int numeroLoja)
        {
            var guid = Guid.NewGuid().ToString();
            // The next index is the store's highest INDX plus one, read when the script is built:
            // a highest value of 41 gives 42, and no rows gives 1.
            var indx = Convert.ToInt32(DAL.ExecuteScalar(CommandSql.Select($"SELECT COALESCE(MAX(INDX),0)+1 FROM Historico..COMANDOS WHERE LOJA={numeroLoja}")));
            var comando = ConvertIDbCommandToStringSql(cmd);
            // The command text is stored encrypted. Only the index query runs here; the INSERT is
            // returned as text for the caller to execute.
            var cryptScript = EvveTia.Classes.Config.Criptografia.EncryptPassword(comando);
            var str = new StringBuilder();
            str.Append("INSERT INTO Historico..COMANDOS ");
            str.Append("(loja,indx,comando,guid) ");
            str.Append("Values ");
            str.Append("( ");
            str.AppendFormat("{0},{1},'{2}','{3}' ", numeroLoja, indx, cryptScript, guid);
            str.Append(") ");
            return str.ToString();
        }
        /// <summary>
        /// Converte o command passado no formato de string
        /// </summary>
        /// <param name="cmd"></param>
        /// <returns></returns>
        public static string ConvertIDbCommandToStringSql(IDbCommand cmd)
        {
            var dal = typeof(EvveTia.Classes.AcessoDados.DAL);
            // This uses the same by-name reflection as ConnectionEvveTia: the command is passed
            // in, and the result's ToString is returned.
            MethodInfo method = dal.GetMethod("ScriptReplicacao", BindingFlags.Static | BindingFlags.NonPublic);
            object[] parametersArray = new object[] { cmd };
            var retono = method.Invoke(null, parametersArray);
            return retono.ToString();
        }
    }
}
