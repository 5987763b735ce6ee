/*
 * Records one sale from a sales report: sale code, carrier name, nsu, value, cost, area code and
 * phone. Inside a report it appears as a venda element, while the methods here expect a root named
 * cellcardRVendasVenda. A lazily created XmlSerializer, shared by all instances, does the
 * conversions. The file methods and bool overloads wrap Serialize and Deserialize, and the bool
 * overloads turn exceptions into a false result.
 */
using System.IO;
using System.Xml;
using System.Xml.Serialization;

namespace EvveTia.Classes.Recarga {
    public class cellcardRVendasVenda
    {

        /// <summary>
        /// The sale code is text, so any characters are accepted and kept as they arrive.
        /// </summary>
        private string codigoField;

        /// <summary>
        /// The carrier is held only as its name string, with no link to any
        /// cellcardRVendasOperadora item.
        /// </summary>
        private string operadoraField;

        /// <summary>
        /// Unlike the int nsu on cellcard, this is a string, so 000123 stays 000123 through a round
        /// trip.
        /// </summary>
        private string nsuField;

        /// <summary>
        /// valor and custo are decimals in XML number format with a dot separator, and an empty
        /// element makes parsing fail.
        /// </summary>
        private decimal valorField;

        private decimal custoField;

        /// <summary>
        /// ddd and fone are plain text, so no digit check is made and leading zeros are kept.
        /// </summary>
        private string dddField;

        private string foneField;

        /// <summary>
        /// Filled in once by the Serializer property and then used for every call in this class.
        /// </summary>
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

        [System.Xml.Serialization.XmlElementAttribute("operadora")]
        public string operadora
        {
            get
            {
                return this.operadoraField;
            }
            set
            {
                this.operadoraField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute("nsu")]
        public string nsu
        {
            get
            {
                return this.nsuField;
            }
            set
            {
                this.nsuField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute("valor")]
        public decimal valor
        {
            get
            {
                return this.valorField;
            }
            set
            {
                this.valorField = value;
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

        [System.Xml.Serialization.XmlElementAttribute("ddd")]
        public string ddd
        {
            get
            {
                return this.dddField;
            }
            set
            {
                this.dddField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute("fone")]
        public string fone
        {
            get
            {
                return this.foneField;
            }
            set
            {
                this.foneField = value;
            }
        }

        /// <summary>
        /// Creates the serializer for cellcardRVendasVenda only when it is first needed.
        /// </summary>
        private static XmlSerializer Serializer
        {
            get
            {
                if (serializer == null)
                {
                    serializer = new XmlSerializer(typeof(cellcardRVendasVenda));
                }
                return serializer;
            }
        }

        public virtual string Serialize()
        {
            using (MemoryStream memoryStream = new MemoryStream())
            {
                Serializer.Serialize(memoryStream, this);
                // Rewinding is required, because reading from the end-of-stream position after
                // writing would return an empty string.
                memoryStream.Seek(0, SeekOrigin.Begin);
                using (StreamReader streamReader = new StreamReader(memoryStream))
                {
                    return streamReader.ReadToEnd();
                }
            }
        }

        /// <summary>
        /// Calls the throwing Deserialize and returns false with obj null and exception set when it
        /// throws.
        /// </summary>
        public static bool Deserialize(string xml, out cellcardRVendasVenda obj, out System.Exception exception)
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

        public static bool Deserialize(string xml, out cellcardRVendasVenda obj)
        {
            System.Exception exception;
            return Deserialize(xml, out obj, out exception);
        }

        /// <summary>
        /// The root element must be cellcardRVendasVenda. A venda element taken from a report will
        /// not parse here without renaming its root.
        /// </summary>
        public static cellcardRVendasVenda Deserialize(string xml)
        {
            using (StringReader stringReader = new StringReader(xml))
            {
                return (cellcardRVendasVenda)Serializer.Deserialize(XmlReader.Create(stringReader));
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
        /// CreateText overwrites an existing file, and WriteLine ends the content with a line
        /// break.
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

        public static bool LoadFromFile(string fileName, out cellcardRVendasVenda obj, out System.Exception exception)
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

        public static bool LoadFromFile(string fileName, out cellcardRVendasVenda obj)
        {
            System.Exception exception;
            return LoadFromFile(fileName, out obj, out exception);
        }

        /// <summary>
        /// FileMode.Open throws if the file is missing. The content is read in full and the file
        /// closed before Deserialize runs.
        /// </summary>
        public static cellcardRVendasVenda LoadFromFile(string fileName)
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
