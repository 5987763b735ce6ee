/*
 * Holds a sales report: a query date, a list of individual sales and a list of per-carrier
 * summaries. Each list item is written as a repeated venda or operadora element directly under the
 * cellcardRVendas root, with no wrapper element. A shared, lazily built XmlSerializer does every
 * conversion, and the file and bool methods wrap Serialize and Deserialize in the same way as the
 * other record types in this namespace.
 */
namespace EvveTia.Classes.Recarga {
    using System.Collections.Generic;
    using System.IO;
    using System.Xml;
    using System.Xml.Serialization;

    public class cellcardRVendas
    {
        /// <summary>
        /// Starts both lists empty rather than null. When deserializing, items are added to these
        /// lists, so a report with no venda elements yields an empty list that callers can loop
        /// over safely.
        /// </summary>
        public cellcardRVendas() {
            this.operadoraField = new List<cellcardRVendasOperadora>();
            this.vendaField = new List<cellcardRVendasVenda>();
        }

        private string dataConsultaField;

        /// <summary>
        /// Each item becomes one venda element. Three sales produce three sibling venda elements in
        /// list order.
        /// </summary>
        private List<cellcardRVendasVenda> vendaField;

        private List<cellcardRVendasOperadora> operadoraField;

        private static XmlSerializer serializer;

        /// <summary>
        /// This property is bound to the element named "dataConsulta", so it takes that element's text.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("dataConsulta")]
        public string dataConsulta
        {
            get
            {
                return this.dataConsultaField;
            }
            set
            {
                this.dataConsultaField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute("venda")]
        public List<cellcardRVendasVenda> venda
        {
            get
            {
                return this.vendaField;
            }
            set
            {
                this.vendaField = value;
            }
        }

        /// <summary>
        /// Binding the list itself with XmlElementAttribute makes the items appear unwrapped. If
        /// the caller sets this list to null, the serialized report has no operadora elements at
        /// all.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("operadora")]
        public List<cellcardRVendasOperadora> operadora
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

        /// <summary>
        /// Built once, for cellcardRVendas, and that covers the nested venda and operadora types as
        /// well.
        /// </summary>
        private static XmlSerializer Serializer
        {
            get
            {
                if (serializer == null)
                {
                    serializer = new XmlSerializer(typeof(cellcardRVendas));
                }
                return serializer;
            }
        }

        public virtual string Serialize()
        {
            using (MemoryStream memoryStream = new MemoryStream())
            {
                Serializer.Serialize(memoryStream, this);
                // Without this rewind, the read would start at the end of what was written and
                // return nothing.
                memoryStream.Seek(0, SeekOrigin.Begin);
                using (StreamReader streamReader = new StreamReader(memoryStream))
                {
                    return streamReader.ReadToEnd();
                }
            }
        }

        /// <summary>
        /// Turns any parsing failure into false, with obj null and exception set.
        /// </summary>
        public static bool Deserialize(string xml, out cellcardRVendas obj, out System.Exception exception)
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

        public static bool Deserialize(string xml, out cellcardRVendas obj)
        {
            System.Exception exception;
            return Deserialize(xml, out obj, out exception);
        }

        /// <summary>
        /// Expects a root element named cellcardRVendas. Dates in dataConsulta are taken as plain
        /// text, so only the XML structure and the numeric fields can cause a failure here.
        /// </summary>
        public static cellcardRVendas Deserialize(string xml)
        {
            using (StringReader stringReader = new StringReader(xml))
            {
                return (cellcardRVendas)Serializer.Deserialize(XmlReader.Create(stringReader));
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
        /// Overwrites the target file and ends it with a line break.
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

        public static bool LoadFromFile(string fileName, out cellcardRVendas obj, out System.Exception exception)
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

        public static bool LoadFromFile(string fileName, out cellcardRVendas obj)
        {
            System.Exception exception;
            return LoadFromFile(fileName, out obj, out exception);
        }

        /// <summary>
        /// Opens the file read-only and throws if it is missing, then parses the full text after
        /// the file is closed.
        /// </summary>
        public static cellcardRVendas LoadFromFile(string fileName)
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
