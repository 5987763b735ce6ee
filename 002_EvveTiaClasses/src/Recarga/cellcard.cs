/*
 * Holds one recharge record and converts it to and from XML, with each property bound to a
 * same-named child element under a root element named cellcard. One XmlSerializer is built on
 * first use and shared by all instances. Serialize turns the object into an XML string, and
 * Deserialize(string) parses one back. SaveToFile and LoadFromFile add file reading and writing
 * around those two calls. The bool overloads call the throwing versions and turn any exception
 * into a false result, leaving obj null and the cause in exception.
 */
namespace EvveTia.Classes.Recarga {
    using System.IO;
    using System.Xml;
    using System.Xml.Serialization;

    public class cellcard
    {

        /// <summary>
        /// Like preco, face and limite_disponivel, this is a decimal, so its element is read and
        /// written in XML number format with a dot as separator: 10.50 parses, while 10,50 makes
        /// deserialization throw.
        /// </summary>
        private decimal versaoField;

        /// <summary>
        /// Like reenvio, pago and possuiBoleto, this is held as a byte, so the element must hold a
        /// whole number from 0 to 255. A value such as 300, -1 or true makes the whole Deserialize
        /// call fail.
        /// </summary>
        private byte codigoTransacaoField;

        /// <summary>
        /// The constructor fills this in, so it is non-null on a new object and stays non-null
        /// after parsing XML that has no erro element.
        /// </summary>
        private cellcardErro erroField;

        private string erroOperadoraField;

        private int lojaField;

        private byte reenvioField;

        /// <summary>
        /// Held as an int, so an empty codigo element or one with letters cannot be parsed and the
        /// whole document is rejected.
        /// </summary>
        private int codigoField;

        private string cod_onlineField;

        private int produtoField;

        private decimal precoField;

        private decimal faceField;

        /// <summary>
        /// Kept as text with no date parsing, so whatever format arrives in vencimento is passed
        /// through and written back unchanged; dataRV works the same way.
        /// </summary>
        private string vencimentoField;

        private byte pagoField;

        private string pinField;

        private string loteField;

        private string serieField;

        private string mensagemField;

        private string dataRVField;

        private byte possuiBoletoField;

        /// <summary>
        /// ddd and fone are strings, so leading zeros survive a round trip; a DDD of 011 stays 011.
        /// </summary>
        private string dddField;

        private string foneField;

        /// <summary>
        /// Parsed as an int, so an nsu of 000123 becomes 123 and is written back as 123.
        /// </summary>
        private int nsuField;

        private string statusField;

        private string cod_retornoField;

        private decimal limite_disponivelField;

        /// <summary>
        /// The constructor does not create this one, so it stays null unless the XML has a
        /// pendentes element. While it is null, Serialize leaves the element out.
        /// </summary>
        private cellcardPendentes pendentesField;

        /// <summary>
        /// Created by the constructor, like erroField, so a new object serializes an operadoras
        /// element even before anything is assigned.
        /// </summary>
        private cellcardOperadoras operadorasField;

        private string codigoAssinanteField;

        /// <summary>
        /// Shared by every cellcard and created lazily by the Serializer property.
        /// </summary>
        private static XmlSerializer serializer;

        /// <summary>
        /// XmlSerializer calls this parameterless constructor when deserializing, so both defaults
        /// exist before any element is read. An erro or operadoras element in the input then
        /// replaces the default object with a freshly parsed one.
        /// </summary>
        public cellcard() {
            this.operadorasField = new cellcardOperadoras();
            this.erroField = new cellcardErro();
        }

        [System.Xml.Serialization.XmlElementAttribute("versao")]
        public decimal versao
        {
            get
            {
                return this.versaoField;
            }
            set
            {
                this.versaoField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute("codigoTransacao")]
        public byte codigoTransacao
        {
            get
            {
                return this.codigoTransacaoField;
            }
            set
            {
                this.codigoTransacaoField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute("erro")]
        public cellcardErro erro
        {
            get
            {
                return this.erroField;
            }
            set
            {
                this.erroField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute("erroOperadora")]
        public string erroOperadora
        {
            get
            {
                return this.erroOperadoraField;
            }
            set
            {
                this.erroOperadoraField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute("loja")]
        public int loja
        {
            get
            {
                return this.lojaField;
            }
            set
            {
                this.lojaField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute("reenvio")]
        public byte reenvio
        {
            get
            {
                return this.reenvioField;
            }
            set
            {
                this.reenvioField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute("codigo")]
        public int codigo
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

        [System.Xml.Serialization.XmlElementAttribute("cod_online")]
        public string cod_online
        {
            get
            {
                return this.cod_onlineField;
            }
            set
            {
                this.cod_onlineField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute("produto")]
        public int produto
        {
            get
            {
                return this.produtoField;
            }
            set
            {
                this.produtoField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute("preco")]
        public decimal preco
        {
            get
            {
                return this.precoField;
            }
            set
            {
                this.precoField = value;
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

        [System.Xml.Serialization.XmlElementAttribute("vencimento")]
        public string vencimento
        {
            get
            {
                return this.vencimentoField;
            }
            set
            {
                this.vencimentoField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute("pago")]
        public byte pago
        {
            get
            {
                return this.pagoField;
            }
            set
            {
                this.pagoField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute("pin")]
        public string pin
        {
            get
            {
                return this.pinField;
            }
            set
            {
                this.pinField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute("lote")]
        public string lote
        {
            get
            {
                return this.loteField;
            }
            set
            {
                this.loteField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute("serie")]
        public string serie
        {
            get
            {
                return this.serieField;
            }
            set
            {
                this.serieField = value;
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

        [System.Xml.Serialization.XmlElementAttribute("dataRV")]
        public string dataRV
        {
            get
            {
                return this.dataRVField;
            }
            set
            {
                this.dataRVField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute("possuiBoleto")]
        public byte possuiBoleto
        {
            get
            {
                return this.possuiBoletoField;
            }
            set
            {
                this.possuiBoletoField = value;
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

        [System.Xml.Serialization.XmlElementAttribute("nsu")]
        public int nsu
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

        [System.Xml.Serialization.XmlElementAttribute("status")]
        public string status
        {
            get
            {
                return this.statusField;
            }
            set
            {
                this.statusField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute("cod_retorno")]
        public string cod_retorno
        {
            get
            {
                return this.cod_retornoField;
            }
            set
            {
                this.cod_retornoField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute("operadoras")]
        public cellcardOperadoras operadoras
        {
            get
            {
                return this.operadorasField;
            }
            set
            {
                this.operadorasField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute("pendentes")]
        public cellcardPendentes pendentes
        {
            get
            {
                return this.pendentesField;
            }
            set
            {
                this.pendentesField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute("limite_disponivel")]
        public decimal limite_disponivel
        {
            get
            {
                return this.limite_disponivelField;
            }
            set
            {
                this.limite_disponivelField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute("codigoAssinante")]
        public string codigoAssinante
        {
            get
            {
                return this.codigoAssinanteField;
            }
            set
            {
                this.codigoAssinanteField = value;
            }
        }

        /// <summary>
        /// Builds the serializer for cellcard on the first call, which is the costly step, and
        /// returns the same instance on every later call.
        /// </summary>
        private static XmlSerializer Serializer
        {
            get
            {
                if (serializer == null)
                {
                    serializer = new XmlSerializer(typeof(cellcard));
                }
                return serializer;
            }
        }

        /// <summary>
        /// Writes the XML into a memory stream, then reads that stream back as text.
        /// </summary>
        public virtual string Serialize()
        {
            using (MemoryStream memoryStream = new MemoryStream())
            {
                Serializer.Serialize(memoryStream, this);
                // Writing leaves the stream position at the end. Without rewinding, ReadToEnd
                // would return an empty string.
                memoryStream.Seek(0, SeekOrigin.Begin);
                using (StreamReader streamReader = new StreamReader(memoryStream))
                {
                    return streamReader.ReadToEnd();
                }
            }
        }

        /// <summary>
        /// On success, returns true with the parsed object. On any failure, such as malformed XML,
        /// a wrong root name or an unparsable number, returns false with obj null and the cause in
        /// exception.
        /// </summary>
        public static bool Deserialize(string xml, out cellcard obj, out System.Exception exception)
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

        /// <summary>
        /// Same as the three-argument overload, but the exception is dropped, so callers see only
        /// true or false.
        /// </summary>
        public static bool Deserialize(string xml, out cellcard obj)
        {
            System.Exception exception;
            return Deserialize(xml, out obj, out exception);
        }

        /// <summary>
        /// The root element must be named cellcard, because no other root name is set. Any other
        /// root makes Serializer.Deserialize throw. A null xml throws at the StringReader
        /// constructor.
        /// </summary>
        public static cellcard Deserialize(string xml)
        {
            using (StringReader stringReader = new StringReader(xml))
            {
                return (cellcard)Serializer.Deserialize(XmlReader.Create(stringReader));
            }
        }

        /// <summary>
        /// Wraps the throwing SaveToFile and reports failure as false plus the exception instead of
        /// throwing.
        /// </summary>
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
        /// CreateText creates the file or overwrites an existing one, and the folder must already
        /// exist. WriteLine adds a line break after the XML, so the file ends with a newline, which
        /// the parser ignores.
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
        /// Returns false with obj null when the file is missing or unreadable, or when its content
        /// fails to parse.
        /// </summary>
        public static bool LoadFromFile(string fileName, out cellcard obj, out System.Exception exception)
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

        /// <summary>
        /// Calls the three-argument overload and discards the exception.
        /// </summary>
        public static bool LoadFromFile(string fileName, out cellcard obj)
        {
            System.Exception exception;
            return LoadFromFile(fileName, out obj, out exception);
        }

        /// <summary>
        /// FileMode.Open throws if the file does not exist. The whole file is read and closed
        /// before Deserialize parses it, so a parse error never leaves the file open.
        /// </summary>
        public static cellcard LoadFromFile(string fileName)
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
