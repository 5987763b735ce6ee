/*
 * Static wrappers around XmlSerializer that turn an object or a List<T> into XML text, and read it
 * back from a string or a file. Each call builds its own serializer and stream, so nothing is
 * shared between calls. Only Deserializar applies the rootAttribute argument, as an override of
 * the expected root element name; the list methods rely on XmlSerializer's default root for a
 * list.
 */
using System;
using System.IO;
using System.Collections.Generic;
using System.Windows;
using System.Xml;
using System.Xml.Serialization;
using System.Text;




namespace EvveTia.Classes.Config
{
    public class SerializadorXml
    {
        public static string Serializar(object objeto, string rootAttribute)
        {
            XmlSerializer serializer = new XmlSerializer(objeto.GetType());

            using (MemoryStream ms = new MemoryStream())
            {
                XmlWriterSettings settings = new XmlWriterSettings
                {
                    Encoding = Encoding.UTF8,
                    Indent = true,
                    IndentChars = "\t",
                    NewLineChars = Environment.NewLine,
                    ConformanceLevel = ConformanceLevel.Document
                };
                // Disposing the writer at the end of this block flushes it, so ms.ToArray
                // afterwards holds the whole document, which is then decoded as UTF-8 text.
                using (XmlWriter writer = XmlWriter.Create(ms, settings))
                {
                    serializer.Serialize(writer, objeto);
                }
                string xmlString = Encoding.UTF8.GetString(ms.ToArray());

                return xmlString;

            }
        }

        public static string SerializarListT<T>(object objeto, string rootAttribute)
        {
            XmlWriterSettings settings = new XmlWriterSettings
            {
                Encoding = Encoding.UTF8,
                Indent = true,
                IndentChars = "\t",
                NewLineChars = Environment.NewLine,
                ConformanceLevel = ConformanceLevel.Document
            };

            try
            {
                StringWriter textWriter = new StringWriter();
                XmlWriter writer = XmlWriter.Create(textWriter, settings);
                XmlDocument doc = new XmlDocument();
                XmlTextWriter xmlWriter = new XmlTextWriter(textWriter);
                // Serializing as List<T> means objeto must be a List<T>, or Serialize throws
                // InvalidOperationException. The output is reparsed by LoadXml and returned as the
                // document's InnerXml.
                XmlSerializer serializer = new XmlSerializer(typeof(List<T>));
                serializer.Serialize(xmlWriter, objeto);
                string xmlString = textWriter.ToString();
                doc.LoadXml(xmlString);
                return doc.InnerXml;
            }
            finally
            {

            }
        }

        public static object Deserializar(string xml, Type tipo, string rootAttribute)
        {
            StringReader reader = new StringReader(xml);
            // With this override, the document's root element must be named rootAttribute rather
            // than carry the type's default root name.
            XmlSerializer serializer = new XmlSerializer(tipo, new XmlRootAttribute(rootAttribute));
            return serializer.Deserialize(reader);
        }

        public static List<T> DeserializeFileListT<T>(string path, string rootAttribute)
        {
            List<T> retObj;
            using (FileStream fs = new FileStream(path, FileMode.Open))
            {
                // The expected root is XmlSerializer's default for a list, ArrayOf plus the item
                // type name, for example ArrayOfProduto for List<Produto>. A missing file throws
                // FileNotFoundException because of FileMode.Open.
                XmlSerializer serializer = new XmlSerializer(typeof(List<T>));
                retObj = (List<T>)serializer.Deserialize(fs);
                fs.Close();
            }
            return retObj;
        }

        public static List<T> DeserializeStringListT<T>(string strTexto, string rootAttribute)
        {
            byte[] arrayBytes = Encoding.UTF8.GetBytes(strTexto);

            List<T> retObj;
            using (MemoryStream ms = new MemoryStream(arrayBytes))
            {
                XmlSerializer serializer = new XmlSerializer(typeof(List<T>));
                retObj = (List<T>)serializer.Deserialize(ms);
            }

            return retObj;
        }

        public static T DeserializeString<T>(string strTexto)
        {
            byte[] arrayBytes = Encoding.UTF8.GetBytes(strTexto);

            T retObj;
            using (MemoryStream ms = new MemoryStream(arrayBytes))
            {
                ms.Position = 1;
                // After the Seek the stream is at position 0, so deserialization reads from the
                // first byte.
                ms.Seek(0, SeekOrigin.Begin);
                XmlSerializer serializer = new XmlSerializer(typeof(T));
                retObj = (T)serializer.Deserialize(ms);
            }

            return retObj;
        }
    }
}
