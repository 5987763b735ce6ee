/*
 * Carries an error answer with a code and a message as text, bound to codigo and mensagem elements
 * under a root named cellcardRErro. It uses the same shared, lazily built XmlSerializer as the
 * other record types. Serialize and Deserialize convert between object and string, and the file
 * methods wrap them, with the bool overloads catching every exception.
 */
namespace EvveTia.Classes.Recarga {
    using System.IO;
    using System.Xml;
    using System.Xml.Serialization;

    public class cellcardRErro
    {

        /// <summary>
        /// Kept as a string, so non-numeric codes and leading zeros are accepted as they arrive.
        /// </summary>
        private string codigoField;

        private string mensagemField;

        private static XmlSerializer serializer;

        [System.Xml.Serialization.XmlElementAttribute("codigo")]
        public string codigo
        {
            get
            {
                return this.codigoField;
            }
            set
            {
                this.codigoField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute("mensagem")]
        public string mensagem
        {
            get
            {
                return this.mensagemField;
            }
            set
            {
                this.mensagemField = value;
            }
        }

        /// <summary>
        /// Created on first use and then reused by every call in this class.
        /// </summary>
        private static XmlSerializer Serializer
        {
            get
            {
                if (serializer == null)
                {
                    serializer = new XmlSerializer(typeof(cellcardRErro));
                }
                return serializer;
            }
        }

        public virtual string Serialize()
        {
            using (MemoryStream memoryStream = new MemoryStream())
            {
                Serializer.Serialize(memoryStream, this);
                // Rewinds the stream to its start so ReadToEnd returns the bytes just written
                // rather than an empty string.
                memoryStream.Seek(0, SeekOrigin.Begin);
                using (StreamReader streamReader = new StreamReader(memoryStream))
                {
                    return streamReader.ReadToEnd();
                }
            }
        }

        /// <summary>
        /// Returns false with obj null and the caught exception when the text is not a valid
        /// cellcardRErro document.
        /// </summary>
        public static bool Deserialize(string xml, out cellcardRErro obj, out System.Exception exception)
        {
            exception = null;
            obj = null;
            try
            {
                obj = Deserialize(xml);
                return true;
            }
            catch (System.Exception ex)
            {
                exception = ex;
                return false;
            }
        }

        public static bool Deserialize(string xml, out cellcardRErro obj)
        {
            System.Exception exception;
            return Deserialize(xml, out obj, out exception);
        }

        /// <summary>
        /// Throws when the root element is not cellcardRErro or when xml is null.
        /// </summary>
        public static cellcardRErro Deserialize(string xml)
        {
            using (StringReader stringReader = new StringReader(xml))
            {
                return (cellcardRErro)Serializer.Deserialize(XmlReader.Create(stringReader));
            }
        }

        public virtual bool SaveToFile(string fileName, out System.Exception exception)
        {
            exception = null;
            try
            {
                SaveToFile(fileName);
                return true;
            }
            catch (System.Exception ex)
            {
                exception = ex;
                return false;
            }
        }

        /// <summary>
        /// Overwrites any existing file with the XML followed by a line break, and throws when the
        /// folder does not exist.
        /// </summary>
        public virtual void SaveToFile(string fileName)
        {
            string xml = Serialize();
            FileInfo fileInfo = new FileInfo(fileName);
            using (StreamWriter streamWriter = fileInfo.CreateText())
            {
                streamWriter.WriteLine(xml);
            }
        }

        /// <summary>
        /// Any exception from opening, reading or parsing the file ends up as false, with obj null.
        /// </summary>
        public static bool LoadFromFile(string fileName, out cellcardRErro obj, out System.Exception exception)
        {
            exception = null;
            obj = null;
            try
            {
                obj = LoadFromFile(fileName);
                return true;
            }
            catch (System.Exception ex)
            {
                exception = ex;
                return false;
            }
        }

        public static bool LoadFromFile(string fileName, out cellcardRErro obj)
        {
            System.Exception exception;
            return LoadFromFile(fileName, out obj, out exception);
        }

        /// <summary>
        /// Reads the whole file and closes it, then parses the text.
        /// </summary>
        public static cellcardRErro LoadFromFile(string fileName)
        {
            string xml;
            using (FileStream fileStream = new FileStream(fileName, FileMode.Open, FileAccess.Read))
            using (StreamReader streamReader = new StreamReader(fileStream))
            {
                xml = streamReader.ReadToEnd();
            }
            return Deserialize(xml);
        }
    }
}
