/*
 * Summarises sales for one carrier: its name, decimal totals for face and custo, and a list of
 * products, each written as a repeated produto element. Inside a cellcardRVendas report, an
 * instance appears as an operadora element. When used alone with the methods here, the root must
 * instead be named cellcardRVendasOperadora. Conversion runs through a shared, lazily created
 * XmlSerializer, and the file and bool wrappers behave as in the sibling classes.
 */
namespace EvveTia.Classes.Recarga {
    using System.Collections.Generic;
    using System.IO;
    using System.Xml;
    using System.Xml.Serialization;

    public class cellcardRVendasOperadora {

        /// <summary>
        /// Starts the product list empty. XmlSerializer appends parsed produto items to it, so a
        /// carrier without products yields an empty list rather than null.
        /// </summary>
        public cellcardRVendasOperadora() {
            this.produtoField = new List<cellcardRVendasOperadoraProduto>();
        }

        private string nomeField;

        /// <summary>
        /// face and custo are decimals in XML number format, so 150.00 parses but 150,00 rejects
        /// the whole document.
        /// </summary>
        private decimal faceField;

        private decimal custoField;

        /// <summary>
        /// Items serialize as sibling produto elements in list order, with no enclosing element.
        /// </summary>
        private  List<cellcardRVendasOperadoraProduto> produtoField;

        private static XmlSerializer serializer;

        [System.Xml.Serialization.XmlElementAttribute("nome")]
        public string nome {
            get {
                return this.nomeField;
            }
            set {
                this.nomeField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute("face")]
        public decimal face {
            get {
                return this.faceField;
            }
            set {
                this.faceField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute("custo")]
        public decimal custo {
            get {
                return this.custoField;
            }
            set {
                this.custoField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute("produto")]
        public List<cellcardRVendasOperadoraProduto> produto {
            get {
                return this.produtoField;
            }
            set {
                this.produtoField = value;
            }
        }

        /// <summary>
        /// Creates the serializer for this type on the first call and reuses it afterwards.
        /// </summary>
        private static XmlSerializer Serializer {
            get {
                if (serializer == null) {
                    serializer = new XmlSerializer(typeof(cellcardRVendasOperadora));
                }
                return serializer;
            }
        }

        public virtual string Serialize() {
            using (MemoryStream memoryStream = new MemoryStream()) {
                Serializer.Serialize(memoryStream, this);
                // Moves back to the start of the stream so the text just written can be read out;
                // otherwise the result would be empty.
                memoryStream.Seek(0, SeekOrigin.Begin);
                using (StreamReader streamReader = new StreamReader(memoryStream)) {
                    return streamReader.ReadToEnd();
                }
            }
        }

        /// <summary>
        /// Reports success as true and failure as false, with the exception kept and obj left null.
        /// </summary>
        public static bool Deserialize(string xml, out cellcardRVendasOperadora obj, out System.Exception exception) {
            exception = null;
            obj = null;
            try {
                obj = Deserialize(xml);
                return true;
            }
            catch (System.Exception ex) {
                exception = ex;
                return false;
            }
        }

        public static bool Deserialize(string xml, out cellcardRVendasOperadora obj) {
            System.Exception exception;
            return Deserialize(xml, out obj, out exception);
        }

        /// <summary>
        /// The root element must be named cellcardRVendasOperadora. An operadora fragment cut from
        /// a report has a different root and is rejected.
        /// </summary>
        public static cellcardRVendasOperadora Deserialize(string xml) {
            using (StringReader stringReader = new StringReader(xml)) {
                return (cellcardRVendasOperadora)Serializer.Deserialize(XmlReader.Create(stringReader));
            }
        }

        public virtual bool SaveToFile(string fileName, out System.Exception exception) {
            exception = null;
            try {
                SaveToFile(fileName);
                return true;
            }
            catch (System.Exception ex) {
                exception = ex;
                return false;
            }
        }

        /// <summary>
        /// Creates or overwrites the file and writes the XML with a trailing line break.
        /// </summary>
        public virtual void SaveToFile(string fileName) {
            string xml = Serialize();
            FileInfo fileInfo = new FileInfo(fileName);
            using (StreamWriter streamWriter = fileInfo.CreateText()) {
                streamWriter.WriteLine(xml);
            }
        }

        public static bool LoadFromFile(string fileName, out cellcardRVendasOperadora obj, out System.Exception exception) {
            exception = null;
            obj = null;
            try {
                obj = LoadFromFile(fileName);
                return true;
            }
            catch (System.Exception ex) {
                exception = ex;
                return false;
            }
        }

        public static bool LoadFromFile(string fileName, out cellcardRVendasOperadora obj) {
            System.Exception exception;
            return LoadFromFile(fileName, out obj, out exception);
        }

        /// <summary>
        /// Throws if the file does not exist. The text is read completely before parsing.
        /// </summary>
        public static cellcardRVendasOperadora LoadFromFile(string fileName) {
            string xml;
            using (FileStream fileStream = new FileStream(fileName, FileMode.Open, FileAccess.Read))
            using (StreamReader streamReader = new StreamReader(fileStream)) {
                xml = streamReader.ReadToEnd();
            }
            return Deserialize(xml);
        }
    }
}
