/*
 * Reads and edits the program's XML settings file, XmlConfigProg.xml, in the working directory
 * captured when the class is first used. The two Get methods load the file with LINQ to XML and
 * copy chosen element values into the generic properties of a new instance, so what Logon,
 * Password, ValorGen and Auxiliar hold depends on which method filled them. GetPageGeral also
 * removes two fixed sections and one ConfigGeral child when they are present, and saves the file.
 * AlterarChave edits the same file as plain text, line by line, through a temporary copy.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.XPath;
using System.Xml.Linq;
using System.Threading;

namespace EvveTia.Classes.Config
{
    public class PaginaWeb
    {
        /// <summary>
        /// Built once, at type initialization, from Environment.CurrentDirectory; later changes of
        /// the working directory do not move it.
        /// </summary>
        public static string stringPathXmlConfig = Environment.CurrentDirectory + @"\XmlConfigProg.xml";
        public string Logon { get; set; }
        public string Password { get; set; }
        public List<string> ArrayLink { get; set; }
        public string ValorGen { get; set; }
        public string Auxiliar { get; set; }

        /// <summary>
        /// Retorna variavel com a configuração do webSer Geral
        /// </summary>
        public static PaginaWeb GetPageGeral()
        {
            // Loading happens outside the try, so a missing or malformed file throws to the
            // caller. Inside the try, a missing element makes FirstOrDefault return null and
            // .Value throw; the catch swallows that, and the instance comes back with only the
            // values read before the failure.
            XDocument xmlDoc = XDocument.Load(stringPathXmlConfig);
            PaginaWeb PageWeb = new PaginaWeb();
            try
            {
                PageWeb.Logon = xmlDoc.XPathSelectElements("Root/ConfigGeral/CodEmpresa").FirstOrDefault().Value;
                PageWeb.Password = xmlDoc.XPathSelectElements("Root/ConfigGeral/CodTerminal").FirstOrDefault().Value;
                PageWeb.ValorGen = xmlDoc.XPathSelectElements("Root/ConfigGeral/VersaoAtual").FirstOrDefault().Value;
                // Removal and saving run only when that section exists, so an ordinary call does
                // not rewrite the file. Errors during removal are ignored, but the save still
                // happens.
                if (xmlDoc.XPathSelectElements("Root/WebPageSerasa").Count() > 0)
                {
                    try
                    {
                        xmlDoc.XPathSelectElements("Root/WebPageSerasa").Remove();
                        xmlDoc.XPathSelectElements("Root/ConfigGeral/UsuarioOrizon").Remove();
                    }
                    catch 
                    {
                    }
                    xmlDoc.Save(stringPathXmlConfig);
                }
                if (xmlDoc.XPathSelectElements("Root/WebPageCDL").Count() > 0)
                {
                    try
                    {
                        xmlDoc.XPathSelectElements("Root/WebPageCDL").Remove();
                        xmlDoc.XPathSelectElements("Root/ConfigGeral/UsuarioOrizon").Remove();
                    }
                    catch
                    {
                    }
                    xmlDoc.Save(stringPathXmlConfig);
                }

            }
            catch
            {
            }
            return PageWeb;
        }

        /// <summary>
        /// Retorna variavel com a configuração do webSer WebService
        /// </summary>
        public static PaginaWeb GetPageWebServices()
        {
            XDocument xmlDoc = XDocument.Load(stringPathXmlConfig);
            PaginaWeb PageWeb = new PaginaWeb();
            try
            {
                // Here Logon, Password and Auxiliar hold the three WebServices entries, in the
                // order shown.
                PageWeb.Logon = xmlDoc.XPathSelectElements("Root/WebServices/WsPbm").FirstOrDefault().Value;
                PageWeb.Password = xmlDoc.XPathSelectElements("Root/WebServices/WsConv").FirstOrDefault().Value;
                PageWeb.Auxiliar = xmlDoc.XPathSelectElements("Root/WebServices/WsSngpc").FirstOrDefault().Value;

            }
            catch
            {
            }

            return PageWeb;
        }



        /// <summary>
        /// Altera informação da chave no xml de configurações do programa
        /// </summary>
        /// <param name="Chave">Nome da Chave</param>
        /// <param name="Valor">Valor a ser atribuido</param>
        public static void AlterarChave(string Chave, string Valor)
        {
            bool ValorEncontrado = false;
            string linha;
            System.IO.StreamReader file = new System.IO.StreamReader(stringPathXmlConfig);
            System.IO.StreamWriter file2 = new System.IO.StreamWriter(stringPathXmlConfig + "1");
            while ((linha = file.ReadLine()) != null)
            {
                // A line matches if it contains the key's opening tag anywhere. The whole line is
                // then replaced by a single element holding the escaped value, so indentation and
                // any other content on that line are lost. Every matching line is rewritten this
                // way.
                if (linha.Contains("<" + Chave + ">"))
                {
                    file2.WriteLine("<" + Chave + ">" + System.Security.SecurityElement.Escape(Valor) + "</" + Chave + ">");
                    ValorEncontrado = true;
                }
                else
                {
                    file2.WriteLine(linha);
                }
            }
            file.Close();
            file2.Close();
            // The original is deleted, and after a 200 ms pause the temporary copy, at the same
            // path plus "1", is copied over it and then deleted. Both streams must be closed
            // first, or the files are still held open.
            System.IO.File.Delete(stringPathXmlConfig);            
            Thread.Sleep(200);
            System.IO.File.Copy(stringPathXmlConfig + "1", stringPathXmlConfig, true);
            System.IO.File.Delete(stringPathXmlConfig + "1");
            if (!ValorEncontrado)
            {
                file = new System.IO.StreamReader(stringPathXmlConfig);
                file2 = new System.IO.StreamWriter(stringPathXmlConfig + "1");
                // The whole file is read as one string; Replace puts the new element before every
                // closing ConfigGeral tag it finds.
                string ultimaLinha = file.ReadToEnd();
                // A key that was not found is added under its own name, Chave, on its own line
                // inside ConfigGeral, so a later call can replace that line.
                ultimaLinha = ultimaLinha.Replace("</ConfigGeral>", "<" + Chave + ">" + System.Security.SecurityElement.Escape(Valor) + "</" + Chave + ">" + Environment.NewLine + "</ConfigGeral>");
                file2.Write(ultimaLinha);
                file.Close();
                file2.Close();                
                System.IO.File.Delete(stringPathXmlConfig);
                Thread.Sleep(200);
                System.IO.File.Copy(stringPathXmlConfig + "1", stringPathXmlConfig, true);
                System.IO.File.Delete(stringPathXmlConfig + "1");
            }
        }

    }
}
