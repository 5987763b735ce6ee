/*
 * Describes one product line within a carrier summary: product name and code as text, a quantity
 * as int, and face and custo as decimals. Inside a report it appears as a produto element. On its
 * own, its root must be named cellcardRVendasOperadoraProduto. A single XmlSerializer, built on
 * first use, handles every conversion. Serialize and Deserialize work on strings, the file methods
 * wrap them, and the bool overloads catch any exception and return false.
 */
using System.IO;
using System.Xml;
using System.Xml.Serialization;

namespace EvveTia.Classes.Recarga {
    public class cellcardRVendasOperadoraProduto
    {

        private string nomeProdutoField;

        /// <summary>
        /// The code is kept as a string, so a value such as 007 keeps its leading zeros.
        /// </summary>
        private string codigoProdutoField;

        /// <summary>
        /// An int, so qtd must be a whole number. An empty qtd element or a value like 2.5 stops
        /// deserialization.
        /// </summary>
        private int qtdField;

        /// <summary>
        /// face and custo are decimals in XML number format. A value of 12.5 is read as twelve and
        /// a half, and a comma separator is rejected.
        /// </summary>
        private decimal faceField;

        private decimal custoField;

        /// <summary>
        /// Shared by all instances of this class and only set by the Serializer property.
        /// </summary>
        private static XmlSerializer serializer;

        [System.Xml.Serialization.XmlElementAttribute("nomeProduto")]
        public string nomeProduto
        {
            get
            {
                return this.nomeProdutoField;
            }
            set
            {
                this.nomeProdutoField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute("codigoProduto")]
        public string codigoProduto
        {
            get
            {
                return this.codigoProdutoField;
            }
            set
            {
                this.codigoProdutoField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute("qtd")]
        public int qtd
        {
            get
            {
                return this.qtdField;
            }
            set
            {
                this.qtdField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute("face")]
        public decimal face
        {
            get
            {
                return this.faceField;
            }
            set
            {
                this.faceField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute("custo")]
        public decimal custo
        {
            get
            {
                return this.custoField;
            }
            set
            {
                this.custoField = value;
            }
        }

        /// <summary>
        /// The first access builds the serializer, and later accesses return that same object.
        /// </summary>
        private static XmlSerializer Serializer
        {
            get
            {
                if (serializer == null)
                {
                    serializer = new XmlSerializer(typeof(cellcardRVendasOperadoraProduto));
                }
                return serializer;
            }
        }

        public virtual string Serialize()
        {
            using (MemoryStream memoryStream = new MemoryStream())
            {
                Serializer.Serialize(memoryStream, this);
                // Serialize leaves the position at the end of the stream. Seeking to the start
                // lets ReadToEnd return the full XML text.
                memoryStream.Seek(0, SeekOrigin.Begin);
                using (StreamReader streamReader = new StreamReader(memoryStream))
                {
                    return streamReader.ReadToEnd();
                }
            }
        }

        /// <summary>
        /// A wrong root name, bad XML or an unparsable qtd, face or custo all end in false, with
        /// obj null.
        /// </summary>
        public static bool Deserialize(string xml, out cellcardRVendasOperadoraProduto obj, out System.Exception exception)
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

        public static bool Deserialize(string xml, out cellcardRVendasOperadoraProduto obj)
        {
            System.Exception exception;
            return Deserialize(xml, out obj, out exception);
        }

        /// <summary>
        /// Throws unless the root element is cellcardRVendasOperadoraProduto. A null xml throws
        /// before any parsing.
        /// </summary>
        public static cellcardRVendasOperadoraProduto Deserialize(string xml)
        {
            using (StringReader stringReader = new StringReader(xml))
            {
                return (cellcardRVendasOperadoraProduto)Serializer.Deserialize(XmlReader.Create(stringReader));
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
        /// Replaces any existing file with the XML text and a final line break, and fails if the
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

        public static bool LoadFromFile(string fileName, out cellcardRVendasOperadoraProduto obj, out System.Exception exception)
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

        public static bool LoadFromFile(string fileName, out cellcardRVendasOperadoraProduto obj)
        {
            System.Exception exception;
            return LoadFromFile(fileName, out obj, out exception);
        }

        /// <summary>
        /// Opens the file for reading only, reads it fully, and closes it before the text is
        /// parsed.
        /// </summary>
        public static cellcardRVendasOperadoraProduto LoadFromFile(string fileName)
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
