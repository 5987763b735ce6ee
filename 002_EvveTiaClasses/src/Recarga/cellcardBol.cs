/*
 * Maps a bill-slip reply from the service to an object through XmlSerializer: each public property
 * is tied to an XML element of the same name and backed by a private field, and boletos holds a
 * list of cellcardBolBoleto items. One static XmlSerializer is created on first use and shared by
 * the string and file helpers. Serialize and Deserialize convert to and from XML text, while
 * SaveToFile and LoadFromFile wrap them with file reading and writing. Each throwing method has
 * overloads that return a bool and hand back the exception instead of throwing.
 */
using System.Xml.Serialization;

namespace EvveTia.Classes.Recarga
{
    /// <summary>
    /// No XmlRoot attribute is applied, so XmlSerializer writes and expects a root element named
    /// cellcardBol; Recarga renames the service's cellcard root before deserializing for this
    /// reason.
    /// </summary>
    public class cellcardBol
    {
        /// <summary>
        /// versao is a decimal, which XmlSerializer reads in invariant XML format: 1.5 parses but
        /// 1,5 does not.
        /// </summary>
        private decimal versaoField;

        /// <summary>
        /// Byte-typed, so a codigoTransacao above 255 or a non-numeric one in the XML makes
        /// deserialization throw.
        /// </summary>
        private byte codigoTransacaoField;

        private int boletoField;

        private string nomeBancoField;

        private string codBancoField;

        /// <summary>
        /// valor, vencimento and emissao stay strings, so no number or date parsing happens here
        /// and the text is kept as sent.
        /// </summary>
        private string valorField;

        private cellcardBolErro erroField;

        private string vencimentoField;

        private string emissaoField;

        private string nosso_numeroField;

        private string agencia_ccField;

        private string carteiraField;

        private string linha_digitavelField;

        private string codigo_barrasField;

        private string instrucoes1Field;

        private string instrucoes2Field;

        /// <summary>
        /// qtdBoletos is also a byte, limiting the declared count to 0-255; nothing here compares
        /// it with the size of the boletos list.
        /// </summary>
        private byte qtdBoletosField;

        private System.Collections.Generic.List<cellcardBolBoleto> boletosField;

        /// <summary>
        /// Creating the list here means a reply without a boletos element leaves an empty list
        /// rather than null, because XmlSerializer adds deserialized items to the list it finds on
        /// the property.
        /// </summary>
        public cellcardBol()
        {
            this.boletosField = new System.Collections.Generic.List<cellcardBolBoleto>();
        }

        [System.Xml.Serialization.XmlElementAttribute(ElementName = "versao")]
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

        [System.Xml.Serialization.XmlElementAttribute(ElementName = "codigoTransacao")]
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

        [System.Xml.Serialization.XmlElementAttribute(ElementName = "boleto")]
        public int boleto
        {
            get
            {
                return this.boletoField;
            }
            set
            {
                this.boletoField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(ElementName = "nomeBanco")]
        public string nomeBanco
        {
            get
            {
                return this.nomeBancoField;
            }
            set
            {
                this.nomeBancoField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(ElementName = "codBanco")]
        public string codBanco
        {
            get
            {
                return this.codBancoField;
            }
            set
            {
                this.codBancoField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(ElementName = "valor")]
        public string valor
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

        [System.Xml.Serialization.XmlElementAttribute(ElementName = "vencimento")]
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

        [System.Xml.Serialization.XmlElementAttribute(ElementName = "emissao")]
        public string emissao
        {
            get
            {
                return this.emissaoField;
            }
            set
            {
                this.emissaoField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(ElementName = "nosso_numero")]
        public string nosso_numero
        {
            get
            {
                return this.nosso_numeroField;
            }
            set
            {
                this.nosso_numeroField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(ElementName = "agencia_cc")]
        public string agencia_cc
        {
            get
            {
                return this.agencia_ccField;
            }
            set
            {
                this.agencia_ccField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(ElementName = "carteira")]
        public string carteira
        {
            get
            {
                return this.carteiraField;
            }
            set
            {
                this.carteiraField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(ElementName = "linha_digitavel")]
        public string linha_digitavel
        {
            get
            {
                return this.linha_digitavelField;
            }
            set
            {
                this.linha_digitavelField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(ElementName = "codigo_barras")]
        public string codigo_barras
        {
            get
            {
                return this.codigo_barrasField;
            }
            set
            {
                this.codigo_barrasField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(ElementName = "instrucoes1")]
        public string instrucoes1
        {
            get
            {
                return this.instrucoes1Field;
            }
            set
            {
                this.instrucoes1Field = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(ElementName = "instrucoes2")]
        public string instrucoes2
        {
            get
            {
                return this.instrucoes2Field;
            }
            set
            {
                this.instrucoes2Field = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(ElementName = "qtdBoletos")]
        public byte qtdBoletos
        {
            get
            {
                return this.qtdBoletosField;
            }
            set
            {
                this.qtdBoletosField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(ElementName = "erro")]
        public cellcardBolErro erro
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


        /// <summary>
        /// Items are expected nested as
        /// &lt;boletos&gt;&lt;boleto&gt;...&lt;/boleto&gt;&lt;/boletos&gt;. A top-level
        /// &lt;boleto&gt; element maps to the int property instead, so the two uses of that name
        /// differ only by nesting.
        /// </summary>
        [System.Xml.Serialization.XmlArray(ElementName = "boletos")]
        [System.Xml.Serialization.XmlArrayItem("boleto")]
        public System.Collections.Generic.List<cellcardBolBoleto> boletos
        {
            get
            {
                return boletosField;
            }
            set
            {
                boletosField = value;
            }
        }

        /// <summary>
        /// Built lazily and cached because constructing an XmlSerializer for a type is costly. The
        /// null check takes no lock, so two threads arriving first together may each build one, and
        /// the last assignment is kept.
        /// </summary>
        private static System.Xml.Serialization.XmlSerializer serializer;
        private static System.Xml.Serialization.XmlSerializer Serializer
        {
            get
            {
                if ((serializer == null))
                {
                    serializer = new System.Xml.Serialization.XmlSerializer(typeof(cellcardBol));
                }
                return serializer;
            }
        }

        /// <summary>
        /// Serializes current object into an XML document
        /// </summary>
        /// <returns>string XML value</returns>
        public virtual string Serialize()
        {
            System.IO.StreamReader streamReader = null;
            System.IO.MemoryStream memoryStream = null;
            try
            {
                memoryStream = new System.IO.MemoryStream();
                Serializer.Serialize(memoryStream, this);
                // Rewinding is required: after Serialize the position is at the end, and ReadToEnd
                // would return an empty string.
                memoryStream.Seek(0, System.IO.SeekOrigin.Begin);
                streamReader = new System.IO.StreamReader(memoryStream);
                return streamReader.ReadToEnd();
            }
            finally
            {
                // Disposing the StreamReader also disposes the MemoryStream; the second Dispose on
                // the MemoryStream does nothing further.
                if ((streamReader != null))
                {
                    streamReader.Dispose();
                }
                if ((memoryStream != null))
                {
                    memoryStream.Dispose();
                }
            }
        }

        /// <summary>
        /// Deserializes text
        /// </summary>
        /// <param name="xml">string XML value</param>
        /// <param name="obj">Output object</param>
        /// <param name="exception">output Exception value if deserialize failed</param>
        /// <returns>true if this XmlSerializer can deserialize the object; otherwise, false</returns>
        public static bool Deserialize(string xml, out cellcardBol obj, out System.Exception exception)
        {
            exception = null;
            obj = null;
            try
            {
                // Any failure, including a null xml or a root name other than cellcardBol, becomes
                // false with the exception in the out parameter, and obj stays null.
                obj = Deserialize(xml);
                return true;
            }
            catch (System.Exception ex)
            {
                exception = ex;
                return false;
            }
        }

        public static bool Deserialize(string xml, out cellcardBol obj)
        {
            System.Exception exception = null;
            // The exception is discarded, so callers of this overload learn only success or
            // failure.
            return Deserialize(xml, out obj, out exception);
        }

        public static cellcardBol Deserialize(string xml)
        {
            // Throws on bad input: a null xml fails in GetBytes, and malformed XML or an
            // unexpected root makes XmlSerializer throw InvalidOperationException.
            System.IO.MemoryStream memoryStream = null;
            try
            {
                // The text is encoded as UTF-8 and read back through a UTF-8 text reader, so the
                // encoding named in the XML declaration does not affect how characters are decoded.
                memoryStream = new System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(xml));
                return ((cellcardBol)(Serializer.Deserialize(System.Xml.XmlReader.Create(new System.IO.StreamReader(memoryStream, System.Text.Encoding.UTF8)))));
            }
            finally
            {
                if ((memoryStream != null))
                {
                    memoryStream.Dispose();
                }
            }
        }

        /// <summary>
        /// Serializes current object into file
        /// </summary>
        /// <param name="fileName">full path of outupt xml file</param>
        /// <param name="exception">output Exception value if failed</param>
        /// <returns>true if can serialize and save into file; otherwise, false</returns>
        public virtual bool SaveToFile(string fileName, out System.Exception exception)
        {
            exception = null;
            try
            {
                // Same pattern as the Deserialize wrapper: any exception from writing becomes
                // false plus the exception.
                SaveToFile(fileName);
                return true;
            }
            catch (System.Exception e)
            {
                exception = e;
                return false;
            }
        }

        public virtual void SaveToFile(string fileName)
        {
            System.IO.StreamWriter streamWriter = null;
            try
            {
                string xmlString = Serialize();
                System.IO.FileInfo xmlFile = new System.IO.FileInfo(fileName);
                // CreateText creates the file or overwrites an existing one, writing UTF-8.
                // WriteLine adds a line break after the XML, which XML parsing accepts as trailing
                // whitespace when the file is loaded again.
                streamWriter = xmlFile.CreateText();
                streamWriter.WriteLine(xmlString);
                // The explicit Close flushes the text before the finally block's Dispose, which
                // then has nothing left to do.
                streamWriter.Close();
            }
            finally
            {
                if ((streamWriter != null))
                {
                    streamWriter.Dispose();
                }
            }
        }

        /// <summary>
        /// Deserializes xml markup from file into an object
        /// </summary>
        /// <param name="fileName">string xml file to load and deserialize</param>
        /// <param name="obj">Output object</param>
        /// <param name="exception">output Exception value if deserialize failed</param>
        /// <returns>true if can load the file; otherwise, false</returns>
        public static bool LoadFromFile(string fileName, out cellcardBol obj, out System.Exception exception)
        {
            exception = null;
            obj = null;
            try
            {
                obj = LoadFromFile(fileName);
                return true;
            }
            catch (System.Exception e)
            {
                exception = e;
                return false;
            }
        }

        public static bool LoadFromFile(string fileName, out cellcardBol obj)
        {
            System.Exception exception = null;
            return LoadFromFile(fileName, out obj, out exception);
        }

        public static cellcardBol LoadFromFile(string fileName)
        {
            System.IO.FileStream file = null;
            System.IO.StreamReader sr = null;
            try
            {
                // FileMode.Open requires the file to exist; a missing file throws
                // FileNotFoundException, which the bool overloads turn into false.
                file = new System.IO.FileStream(fileName, System.IO.FileMode.Open, System.IO.FileAccess.Read);
                sr = new System.IO.StreamReader(file);
                // The whole file is read as text before being handed to Deserialize. StreamReader
                // honours a byte order mark and otherwise decodes as UTF-8.
                string xmlString = sr.ReadToEnd();
                // Both streams are closed before parsing, so the file is released while
                // deserializing runs; the Dispose calls in finally repeat that without effect.
                sr.Close();
                file.Close();
                return Deserialize(xmlString);
            }
            finally
            {
                if ((file != null))
                {
                    file.Dispose();
                }
                if ((sr != null))
                {
                    sr.Dispose();
                }
            }
        }
    }
}
