/*
 * Sends mail through SMTP and reads a POP3 mailbox for quotation spreadsheets and NF-e XML files,
 * keeping all server settings in the fields of one Email object. SetarConfig must be called first.
 * EnviarEmail and both POP3 methods then read the same user, password and host, with the POP3 host
 * derived from the SMTP name. VerificaQuantEmails returns the message count, and ListarEmail walks
 * the messages from a given starting index, saving matching attachments below a folder. _NFE
 * declares no members.
 */
using System;
using System.IO;
using System.Net;
using System.Net.Mail;
using System.Net.Security;
using System.Net.Sockets;
using System.Runtime.InteropServices;
using System.Text;
using MySql.Data.MySqlClient;
using System.Data;
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Geral;

    public class _NFE
    {

    }

    /// <summary>
    /// Classe de envio de email
    /// </summary>
    public class Email
    {
        /// <summary>
        /// Account user name, used as the SMTP login, the sender address and the POP3 USER.
        /// </summary>
        string Usr;
        string Pw;
        /// <summary>
        /// SMTP host name. The POP3 host is derived from it by replacing "smtp".
        /// </summary>
        string smtp;
        string Display;
        /// <summary>
        /// Message count from the last STAT. VerificaQuantEmails returns it and keeps the old value
        /// when STAT gives no line.
        /// </summary>
        int Cont;
        /// <summary>
        /// Last line read from the POP3 server.
        /// </summary>
        string Texto;
        /// <summary>
        /// SSL flag for both protocols. For POP3 it also selects port 995 instead of 110.
        /// </summary>
        bool blnSSL;
        /// <summary>
        /// SMTP port. 0 means unset: EnviarEmail turns it into 25 and may switch it after a failed
        /// send.
        /// </summary>
        int Pt;
        /// <summary>
        /// This short form leaves the display name and SSL flag as they were, which is null and
        /// false on a fresh object.
        /// </summary>
        [ComVisible(true)]
        public void SetarConfig(string Usuario, string Senha, string Smtp,int Porta)
        {
            Usr = Usuario;
            Pw = Senha;
            smtp = Smtp;
            Pt = Porta;
        }
        [ComVisible(true)]
        public void SetarConfig(string Usuario, string Senha, string Smtp, string NomeExibe, bool SSL, int Porta)
        {
            Usr = Usuario;
            Pw = Senha;
            smtp = Smtp;
            Display = NomeExibe;
            Pt = Porta;
            blnSSL = SSL;
        }
        /// <summary>
        /// Sends one HTML message to every ';'-separated address, attaching every ';'-separated
        /// file path. Empty entries are skipped, so a trailing ';' does no harm.
        /// </summary>
        [ComVisible(true)]
        public void EnviarEmail(string ListaEmail, string Assunto, string Mensagem, string Anexos)
        {

            if(Pt == 0)
                Pt = 25; 

            SmtpClient smtpClient = new SmtpClient(smtp, Pt);

            MailMessage mail = new MailMessage();

            //Defining the sender's email
            //id and the display name
            //(In the email client, the
            //display name, which is optional,
            //is shown where you normally
            //see the email address.)
            mail.From = Display == null ? new MailAddress(Usr) : new MailAddress(Usr, Display);

            //Adding an attachment
            Attachment attachment;
            String[] Lista = Anexos.Split(Convert.ToChar(";"));
            foreach (string str in Lista)
            {
                if (str != "")
                {
                    attachment = new Attachment(str);
                    mail.Attachments.Add(attachment);
                }
            }
            
            //Defining the mail message's
            //subject
            mail.Subject = Assunto;

            //Define the message's body
            //and indicate that it's html

          

            String[] strList = ListaEmail.Split(Convert.ToChar(";"));

            foreach (String str in strList)
            {
                if (str != "")
                {
                    mail.To.Add(str);
                }
            }

            mail.IsBodyHtml = true;

            mail.Body = "<body style='width: 630px'>"+
                 "<div style='border: thin double #E2E9EB; height: 336px; width: 630px; background-color: #FAFAFA;'>"+
               "<div style='background-color: #3399FF; color: #FFFFFF; font-family: 'Footlight MT Light'; height: 21px; width: 613px;'>" +
               "      Enviado pelo Software Exemplar</div>"+
               "    <br />"+
               "<div id='Mensagem'  style='font-family: verdana; font-size: 12px; background-color: #FFFFFF;height:259px;width:600px;margin-left:7px;'>" +
               "    lblMensagem</div>"+
               "<br />"+
               "<div style='height: 21px; background-color: #000000; color: #FFFFFF; font-family: Verdana; font-size: 10px;text-align:right; width: 614px;'>" +
               "    Produzido pela Exemplar Sistemas - <a href='http://www.exemplar.example'>www.exemplar.example</a>&nbsp;&nbsp;&nbsp;&nbsp; </div>"+
            "</div>"+
            "</body>";

            // The body is a fixed HTML frame whose placeholder word lblMensagem is replaced by
            // Mensagem as given, so Mensagem may carry HTML markup.
            mail.Body = mail.Body.Replace("lblMensagem", Mensagem);

            smtpClient.Credentials = new NetworkCredential(Usr, Pw);
            smtpClient.EnableSsl = blnSSL;
            // On any send failure the port flips between 25 and 587 and the send is retried once.
            // Any other port, such as 465, becomes 25. The new port stays in Pt for later calls,
            // and a second failure propagates to the caller.
            try
            {
                smtpClient.Send(mail);
            }
            catch
            {
                Pt = Pt == 25 ? 587 : 25;
                smtpClient.Port = Pt;
                smtpClient.Send(mail);
            }
            GC.Collect();
        }

        /// <summary>
        /// Le os emails e grava os anexos de cotacao e de NFe
        /// </summary>
        [ComVisible(true)]
        public void ListarEmail(long ContIni, string DiretorioAtu, ref long Quant)
        {

            // Logs in over POP3, then takes each message from the zero-based index ContIni up to
            // the STAT count and fetches it with TOP. Attachments whose name contains Cotacao or
            // .xml are saved, with .xls* files under Cotacao and .xml files under Nfe below
            // DiretorioAtu. Quant grows by one for each message examined.
            String[] Temp;
            string strBase64 ="";
            string DirArq = "";
            string strRemetente = "";
            string NomeAnexo="";
            string Extensao = "";
            int Porta = 110;

            bool ok = false;
            bool blnRestaurarProv = false;
            
            StringBuilder sb = new StringBuilder();

            try
            {
                if(blnSSL)
                {
                    Porta = 995;
                }
                TcpClient tc;
                // The POP3 host replaces "smtp" with "pop3" when the host contains .live, and with
                // "pop" otherwise, so a host starting "smtp." becomes one starting "pop.".
                if (smtp.Contains(".live"))
                {
                    tc = new TcpClient(smtp.Replace("smtp", "pop3"), Porta);
                }
                else
                {
                    tc = new TcpClient(smtp.Replace("smtp", "pop"), Porta);
                }
                
                StreamReader STr;
                StreamWriter STw;
                

                // The SslStream is always created, but it is authenticated against the same
                // derived host and used only when SSL is on.
                SslStream SS = new SslStream(tc.GetStream());

                if (blnSSL)
                {
                    if (smtp.Contains(".live"))
                    {
                        SS.AuthenticateAsClient(smtp.Replace("smtp", "pop3"));
                    }
                    else
                    {
                        SS.AuthenticateAsClient(smtp.Replace("smtp", "pop"));
                    }
                    
                    STr = new StreamReader(SS);
                    STw = new StreamWriter(SS);
                }
                else
                {
                    STr = new StreamReader(tc.GetStream());
                    STw = new StreamWriter(tc.GetStream());
                }

                // For a few hosts the SSL flag is set to true after the connection is already
                // chosen, and it is flipped again at the end of a call that completes.
                if (smtp.Contains("farmacia-exemplo")|smtp.Contains("bol.com")|smtp.Contains("cliente-exemplo"))
                {
                    blnSSL = true;
                    blnRestaurarProv = true;
                }

                // POP3 exchange: the greeting, then USER and PASS, each answered by +OK or -ERR. A
                // -ERR answer is turned into an exception.
                Texto = STr.ReadLine();
                STw.WriteLine("USER " + Usr);
                STw.Flush();
                Texto = STr.ReadLine();

                if (Texto.StartsWith("-ERR"))
                {
                    throw new Exception("Usuário inválido");
                }

                STw.WriteLine("PASS " + Pw);
                STw.Flush();
                Texto = STr.ReadLine();

                if (Texto.Contains("-ERR "))
                {
                    throw new Exception("Usuário/Senha inválida");
                }

                STw.WriteLine("STAT");
                STw.Flush();

                // STAT answers "+OK count size", so the second field is the number of messages.
                Temp = (STr.ReadLine()).Split(' ');

                Cont = Convert.ToInt32(Temp[1]);

                if (Cont - ContIni > 0)
                {
                        // POP3 numbers messages from 1, hence i + 1 in LIST and TOP.
                        for (long i = ContIni; i < Cont; i++)
                        {
                            Quant++;
                            ok = false;
                            STw.WriteLine("LIST " + (i + 1));
                            STw.Flush();
                            // LIST answers "+OK number size". Asking TOP for as many body lines as
                            // the message has bytes covers the whole message, and 1024 lines are
                            // requested when the size is 0.
                            Temp = (STr.ReadLine()).Split(' ');

                            long Tamanho = Convert.ToInt64(Temp[2]);
                            if (Tamanho > 0)
                                STw.WriteLine("TOP " + (i + 1) + " " + Tamanho);
                            else
                                STw.WriteLine("TOP " + (i + 1) + " 1024");
                                STw.Flush();

                            // Reads the response line by line until the lone '.' that ends it.
                            while ((Texto = STr.ReadLine()) != ".")
                            {

                                if (Texto == ".")
                                {
                                    break;
                                }

                                if (Texto?.Length > 5)
                                {
                                    if (Texto.Substring(0, 5) == "From:")
                                    {
                                        // The sender is the text after the last '<', and the
                                        // trailing '>' is stripped before saving. A header with no
                                        // '<' keeps the whole text after "From:".
                                        Temp = Texto.Substring(5).Split('<');
                                        if (Temp.Length > 0)
                                        {
                                            strRemetente = Temp[Temp.Length - 1].Trim();
                                            if (strRemetente.Contains(" "))
                                            {
                                                strRemetente = Temp[0].Trim();
                                            }
                                        }

                                    }
                                }

                                if (Texto.Contains("name="))
                                {
                                    ok = true;
                                    // The attachment name is whatever follows the first '='.
                                    // Quotes are removed by dropping the first and last
                                    // characters, and a name without Cotacao or .xml clears ok so
                                    // its content is not saved.
                                    NomeAnexo = Texto.Substring(Texto.IndexOf('=') + 1);
                                    if (NomeAnexo.Contains("\""))
                                    {
                                        NomeAnexo = NomeAnexo.Substring(1, NomeAnexo.Length - 2);
                                    }
                                    if (!(NomeAnexo.Contains("Cotacao") | NomeAnexo.Contains(".xml")))
                                    {
                                        ok = false;
                                    }
                                }

                                // & binds tighter than |, and && applies last, so the test reads:
                                // (Attachment-Id, or Content-Transfer-Encoding, or a known name
                                // followed by a blank line) and ok.
                                if ((Texto.Contains("Attachment-Id:") | Texto.Contains("Content-Transfer-Encoding:") | NomeAnexo.Length > 0 & Texto == "") && ok)
                                {
                                    // Skips one line, then gathers content lines until a blank or
                                    // very short line. Everything from the first '-', such as a
                                    // MIME boundary, is cut before decoding, since '-' never
                                    // appears in Base64 text.
                                    STr.ReadLine();

                                    if (sb.Length > 0)
                                    {
                                        sb.Remove(0, sb.Length);
                                    }

                                    while ((Texto = STr.ReadLine()) != null && Texto.Length > 2)
                                    {
                                        sb.Append(Texto);
                                    }
                                    strBase64 = sb.ToString();

                                    if (strBase64.Contains("-"))
                                    {
                                        strBase64 = strBase64.Substring(0, strBase64.IndexOf('-'));
                                    }

                                    Byte[] Anexo;
                                    try
                                    {
                                        Anexo = Convert.FromBase64String(strBase64);

                                    }
                                    catch (FormatException Er)
                                    {
                                        // Content that does not decode as Base64 ends the reading
                                        // of this message's lines.
                                        break;
                                    }

                                    // The extension is taken from the last four characters,
                                    // starting at their dot if they contain one. Example:
                                    // Cotacao1.xlsx from sender S gives xlsx and is saved as
                                    // Cotacao1_S.xlsx under Cotacao, while nota.xml gives ".xml"
                                    // with its dot kept.
                                    Extensao = NomeAnexo.Substring(NomeAnexo.Length - 4);
                                    if (Extensao.Contains("."))
                                    {
                                        Extensao = Extensao.Substring(Extensao.IndexOf('.'));
                                    }
                                    NomeAnexo = NomeAnexo.Replace("." + Extensao, "");

                                    strRemetente = strRemetente.Replace("<", "");
                                    strRemetente = strRemetente.Replace(">", "");
                                    if (Extensao.Contains("xls"))
                                    {
                                        DirArq = DiretorioAtu + @"\Cotacao\" + NomeArquivo(NomeAnexo + "_" + strRemetente + "." + Extensao);
                                    }
                                    else if (Extensao.Contains("xml"))
                                    {
                                        DirArq = DiretorioAtu + @"\Nfe\" + NomeArquivo(NomeAnexo + "_" + strRemetente + "." + Extensao);
                                    }
                                    else
                                    {
                                        break;
                                    }
                                    // An existing file with the same name is overwritten.
                                    File.WriteAllBytes(DirArq, Anexo);

                                    ok = false;

                                    if (Texto == ".")
                                        break;
                                }
                            }
                        }
                }
                // Undoes the SSL flag change made above for those hosts.
                if (blnRestaurarProv)
                {
                    blnSSL = !blnSSL;
                }
                tc.Close();
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// Replaces every character not allowed in file names with '_', so the sender's address can
        /// form part of the name. '@' is allowed and kept.
        /// </summary>
        private static string NomeArquivo(string nome)
        {
            foreach (char c in Path.GetInvalidFileNameChars())
                nome = nome.Replace(c, '_');
            return nome;
        }

        /// <summary>
        /// Logs in the same way as ListarEmail and returns the STAT message count, also storing it
        /// in Cont. When STAT returns no line, the previous Cont is returned.
        /// </summary>
        [ComVisible(true)]
        public int VerificaQuantEmails()
        {
            int Porta = 110;
            bool ok = false;

            if(blnSSL)
            {
                Porta = 995;
            }
            TcpClient tc;
            if (smtp.Contains(".live"))
            {
                tc = new TcpClient(smtp.Replace("smtp", "pop3"), Porta);
            }
            else
            {
                tc = new TcpClient(smtp.Replace("smtp", "pop"), Porta);
            }
            
            StreamReader STr;
            StreamWriter STw;

            SslStream SS = new SslStream(tc.GetStream());

            if (blnSSL)
            {
                SS.AuthenticateAsClient((smtp.Contains(".live")?smtp.Replace("smtp", "pop3"):smtp.Replace("smtp", "pop")));
                STr = new StreamReader(SS);
                STw = new StreamWriter(SS);
            }
            else
            {
                STr = new StreamReader(tc.GetStream());
                STw = new StreamWriter(tc.GetStream());
            }

            // Same SSL flag change for certain hosts, undone before returning when no exception
            // occurs.
            if (smtp.Contains("farmacia-exemplo") | smtp.Contains("bol.com"))
            {
                blnSSL = true;
                ok = true;
            }

            Texto = STr.ReadLine();
            STw.WriteLine("USER " + Usr);
            STw.Flush();

            Texto = STr.ReadLine();

            if (Texto != null && Texto.StartsWith("-ERR"))
            {
                throw new Exception("Usuário inválida");
            }

            STw.WriteLine("PASS " + Pw);
            STw.Flush();
            Texto = STr.ReadLine();

            if (Texto!= null && Texto.Contains("-ERR "))
            {
                throw new Exception("Usuário/Senha inválido");
            }

            STw.WriteLine("STAT");
            STw.Flush();
            String[] Temp;
            Temp = STr.ReadLine()?.Split(Convert.ToChar(" "));
            if (Temp != null) Cont = Convert.ToInt32(Temp[1]);
            tc.Close();
            if (ok)
                blnSSL = !blnSSL;
            return Cont;
        }
}
