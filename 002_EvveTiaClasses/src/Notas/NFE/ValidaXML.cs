/*
 * Validates an XmlDocument against an XSD file for the NF-e target namespace and returns error
 * text, which is empty when nothing was recorded. There are two separate paths. Validar saves the
 * document to a stream and keeps only the last validation message. ValidarSchema reads the
 * document's OuterXml and accumulates every message with its line and column, and ValidarShema
 * turns that result into a bool plus a message. Both paths write the static field erro through
 * their event handlers, and each resets it before reading.
 */
using System;
using System.IO;
using System.Text;
using System.Xml;
using System.Xml.Schema;

namespace EvveTia.Classes.Notas.NFE
{
    public class ValidaXML
    {
        private static string erro;
        private static string Resultado;


        public static string Validar(XmlDocument documento, string SchemaNf)
        {
            string mensErro = string.Empty;
            Stream stream = new MemoryStream();
            if (documento != null)
                documento.Save(stream);
            stream.Flush();
            // Rewinds after saving so the reader starts at the first byte. With a null document
            // the stream stays empty.
            stream.Position = 0;
            erro = string.Empty;

            if (documento != null && File.Exists(SchemaNf))
            {
                StreamReader sr = new StreamReader(stream);
                XmlTextReader reader = new XmlTextReader(sr);
                // With no resolver, external references in the document are not fetched.
                reader.XmlResolver = null;
                XmlReaderSettings settings = new XmlReaderSettings();
                settings.ValidationType = ValidationType.Schema;

                try
                {
                    // A schema that fails to load ends validation, and its message is returned.
                    settings.Schemas.Add("http://www.portalfiscal.inf.br/nfe", SchemaNf);
                }
                catch (Exception ex)
                {
                    reader.Close();
                    return ex.Message;
                }

                XmlReader validador = XmlReader.Create(reader, settings);
                settings.ValidationEventHandler += new ValidationEventHandler(ValidationCallBack);

                try
                {
                    // Reading to the end is what drives validation. An exception from the reader
                    // replaces erro with its own message.
                    while (validador.Read())
                    {}
                }
                catch (Exception ex)
                {
                    erro = ex.Message;
                }

                validador.Close();

                if (!string.IsNullOrEmpty(erro))
                {
                    mensErro += erro;
                }
            }
            else
            {
                // The same message covers both a null document and a missing schema file.
                mensErro = "Documento XML inválido ou arquivo do Schema não foi encontrado.";
            }

            return mensErro;
        }

        /// <summary>
        /// Overwrites erro rather than appending to it, so only the last message survives. The line
        /// number is joined straight after the message text.
        /// </summary>
        private static void ValidationCallBack(object sender, ValidationEventArgs e)
        {
            erro = e.Exception.Message;
            erro += "Linha " + e.Exception.LineNumber;
        }

        public static string ValidarSchema(XmlDocument doc, string caminhoDoSchema)
        {
            XmlReader objXmlValidatingReader = null;
            try
            {
                System.Xml.Schema.XmlSchemaSet ObjSchemaColl = null;

                XmlReaderSettings settings = new XmlReaderSettings();
                // Set the validation settings.
                settings.ValidationType = ValidationType.Schema;

                // The document is serialized again from OuterXml as UTF-8 bytes, so reported
                // positions refer to that text.
                var ms = new System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(doc.OuterXml));

                // Add the schema to the collection.
                ObjSchemaColl = new System.Xml.Schema.XmlSchemaSet();
                settings.Schemas = ObjSchemaColl;
                ObjSchemaColl.Add("http://www.portalfiscal.inf.br/nfe", caminhoDoSchema);
                // The handler is set before the reader is created, so validation problems are
                // passed to it and collected rather than thrown.
                settings.ValidationEventHandler += new ValidationEventHandler(reader_ValidationEventHandler);

                objXmlValidatingReader = XmlReader.Create(ms, settings);


                erro = "";

                try
                {
                    // Parse the file. 
                    while (objXmlValidatingReader.Read())
                    {
                    }
                }
                catch (Exception exc1)
                {
                    // A read failure returns at once with only its own message, dropping anything
                    // the handler had collected.
                    erro = exc1.Message;
                    return erro;
                }

                objXmlValidatingReader.Close();

                return erro;

            }
            catch (Exception exc2)
            {
                if (objXmlValidatingReader != null)
                    objXmlValidatingReader.Close();

                // Setup failures, such as a schema that cannot be loaded, are returned with a
                // trailing line break.
                erro = exc2.Message + "\r\n";
                return erro;
            }
            
        }

        public static bool ValidarShema(XmlDocument xmlDoc, string pathShema, out string outMsg)
        {
            var errorMessage = ValidarSchema(xmlDoc, pathShema);

            // Any non-empty text counts as failure and is passed back through outMsg.
            if (errorMessage.Length > 0)
            {
                outMsg = errorMessage;
                return false;
            }

            outMsg = String.Empty;
            return true;

        }

        private static void reader_ValidationEventHandler(object sender, ValidationEventArgs e)
        {
            // Appends one line per problem with its line, column and message, so every error in
            // the document is kept.
            erro += "Linha: " + e.Exception.LineNumber +" Coluna: "+e.Exception.LinePosition+" Erro: "+ e.Exception.Message+"\r\n";
        }
    }
}
