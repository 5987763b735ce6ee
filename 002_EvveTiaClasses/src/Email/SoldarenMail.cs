/*
 * Keeps mail server settings as a serializable list in XmlConfigMail.xml beside the executable,
 * and builds POP3 and SMTP objects from one settings entry. LstMailNfe reads the file with the
 * root name "Config", so saving through SetSaveXmlConfigMail must pass that same root name for the
 * list to load back. On the receive side, the caller opens a Pop3Client with ReceiveMailOpen,
 * collects message parts itself and passes them to ReceiveMailSaveAttachment. On the send side,
 * SendMailOpen, SendMailMessage and SendMailAttachmentFile each return a separate object that the
 * caller combines and sends.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using System.Windows.Forms;
using OpenPop.Pop3;
using OpenPop.Mime;
using OpenPop.Mime.Header;
using OpenPop.Common.Logging;
using OpenPop.Pop3.Exceptions;
using EvveTia.Classes.Config;
using System.Net.Mail;
using System.Net;

namespace EvveTia.Classes.Email
{
    [Serializable()]
    public class MailParametrizacao
    {
        #region Propiedades

        public string HostName { get; set; }
        public string UserName { get; set; }
        public string Password { get; set; }
        public int Port { get; set; }
        public int GetMessage { get; set; }
        public string NomeEmail { get; set; }
        public bool UseSsl { get; set; }

        public string MailFrom { get; set; }
        public string Subject { get; set; }
        public string Body { get; set; }
        public bool isBodyHtml { get; set; }


        #endregion

        #region Métodos Estáticos

        /// <summary>
        /// Returns an empty list instead of null when the file does not exist, so callers can
        /// iterate without checking. Deserialization expects the root element to be named "Config".
        /// </summary>
        public static List<MailParametrizacao> LstMailNfe()
        {
            if (File.Exists(Application.StartupPath + @"\XmlConfigMail.xml"))
            {
                return SerializadorXml.DeserializeFileListT<MailParametrizacao>(Application.StartupPath + @"\XmlConfigMail.xml", "Config");
            }
            else
            {
                return new List<MailParametrizacao>();
            }
        }
        /// <summary>
        /// Rewrites the whole file: any existing file is deleted and the full list is written
        /// again. Entries left out of lstMail are therefore lost. Pass "Config" as rootAtributte so
        /// LstMailNfe can read the file back.
        /// </summary>
        public static void SetSaveXmlConfigMail(List<MailParametrizacao> lstMail, string rootAtributte)
        {
            string xmlString = SerializadorXml.Serializar(lstMail, rootAtributte);

            if (File.Exists(Application.StartupPath + @"\XmlConfigMail.xml"))
            {
                System.IO.File.Delete(Application.StartupPath + @"\XmlConfigMail.xml");
            }
            StreamWriter sw = new StreamWriter(Application.StartupPath + @"\XmlConfigMail.xml");
            sw.Write(xmlString);
            sw.Close();
        }
        #endregion

    }

    public class SoldarenMail
    {

        #region PopMail

        /// <summary>
        /// Connect must come before Authenticate because the POP3 logon runs over the open
        /// connection. The client is returned still connected, and the caller is responsible for
        /// disconnecting it.
        /// </summary>
        public static Pop3Client ReceiveMailOpen(MailParametrizacao config)
        {
            //Cria o objeto Pop3 Client
            Pop3Client pop = new Pop3Client();

            //Cria a conexão
            pop.Connect(config.HostName,config.Port,config.UseSsl);
            pop.Authenticate(config.UserName, config.Password);
            return pop;
        }

        /// <summary>
        /// Writes only parts whose file name contains ".XML", in any letter case, and skips all
        /// other parts. The saved name is the ValuesNumeric result plus ".xml". WriteAllBytes
        /// replaces an existing file, so when two parts give the same name, the later part
        /// overwrites the earlier one.
        /// </summary>
        public static void ReceiveMailSaveAttachment(List<MessagePart> lstmessage, string Path)
        {
            foreach (MessagePart message in lstmessage)
            {
                if (message.FileName.ToUpper().Contains(".XML"))
                {
                    string XmlName = Classes.Config.Extension.ValuesNumeric(message.FileName) + ".xml";

                    System.IO.File.WriteAllBytes(Path + "\\" + XmlName, message.Body);
                }
            }
        }
        #endregion
        #region Smtp Mail

        public static SmtpClient SendMailOpen(MailParametrizacao config)
        {
            SmtpClient smtp = new SmtpClient(config.HostName, config.Port);//Servidor SMTP e Porta do Servidor

            //Credenciais de rede necessárias para o servidor de envio
            smtp.Credentials = new NetworkCredential(config.UserName, config.Password);

            return smtp;
        }
        /// <summary>
        /// Sets only the sender, subject, body and HTML flag. The caller adds recipients and any
        /// attachments. MailAddress throws FormatException when MailFrom is not a valid address.
        /// </summary>
        public static MailMessage SendMailMessage(MailParametrizacao config)
        {
            MailMessage Mail = new MailMessage();
            Mail.From = new MailAddress(config.MailFrom); //Rementente Autenticado,
            Mail.Subject = config.Subject;
            Mail.Body = config.Body;
            Mail.IsBodyHtml = config.isBodyHtml;

            return Mail;
        }

        /// <summary>
        /// Builds an Attachment from a file path, for the caller to add to a MailMessage returned
        /// by SendMailMessage.
        /// </summary>
        public static Attachment SendMailAttachmentFile(string attachmentFile)
        {
            Attachment t = new Attachment(@attachmentFile);
            return t;
        }

        #endregion
    }
}
