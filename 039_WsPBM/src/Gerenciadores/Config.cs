using System;
using System.CodeDom.Compiler;
using System.ComponentModel;
using System.IO;
using System.Xml.Serialization;

namespace WsPBM.Gerenciadores
{
    [Serializable]
    [GeneratedCode("System.Xml", "4.0.30319.1")]
    [DesignerCategory("code")]
    [XmlType(AnonymousType = true)]
    [XmlRoot( Namespace = "", IsNullable = false)]
    public class Config
    {
        private string wsServidorField;
        private string tabelasGlobField;
        private int LojaField;

        [XmlAttribute]
        public string WsServidor
        {
            get { return wsServidorField; }
            set { wsServidorField = value; }
        }

        [XmlAttribute]
        public string TabelasGlob
        {
            get { return tabelasGlobField; }
            set { tabelasGlobField = value; }
        }

        [XmlAttribute]
        public int Loja
        {
            get { return LojaField; }
            set { LojaField = value; }
        }

        private static XmlSerializer _Serializer;
        private static XmlSerializer Serializer
        {
            get
            {
                if (_Serializer == null )
                {
                    _Serializer = new XmlSerializer(typeof(Config));
                }
                return _Serializer;
            }
        }

        public virtual string Serialize()
        {
            StreamReader streamReader = null;
            MemoryStream memoryStream = null;

            try
            {
                memoryStream = new MemoryStream();
                Serializer.Serialize(memoryStream, this);
                memoryStream.Seek(0, SeekOrigin.Begin);

                streamReader = new StreamReader(memoryStream);
                return streamReader.ReadToEnd();
            }
            finally
            {
                if (streamReader != null) { streamReader.Dispose(); }
                if (memoryStream != null) { memoryStream.Dispose(); }
            }
        }

        public static bool Deserialize(string xml, out Config obj, out Exception exception)
        {
            exception = null;
            obj = null;

            try
            {
                obj = Deserialize(xml);
                return true;
            }
            catch (Exception ex)
            {
                exception = ex;
                return false;
            }
        }

        public static bool Deserialize(string xml, out Config obj)
        {
            Exception exception = null;
            return Deserialize(xml, out obj, out exception);
        }

        public static Config Deserialize(string xml)
        {
            StringReader stringReader = null;

            try
            {
                stringReader = new StringReader(xml);
                return ((Config)(Serializer.Deserialize(System.Xml.XmlReader.Create(stringReader))));
            }
            finally
            {
                if (stringReader != null) { stringReader.Dispose(); }
            }
        }

        public virtual bool SaveToFile(string fileName, out Exception exception)
        {
            exception = null;
            try
            {
                SaveToFile(fileName);
                return true;
            }
            catch (Exception e)
            {
                exception = e;
                return false;
            }
        }

        public virtual void SaveToFile(string fileName)
        {
            StreamWriter streamWriter = null;
            try
            {
                string xmlString = Serialize();
                FileInfo xmlFile = new FileInfo(fileName);
                streamWriter = xmlFile.CreateText();
                streamWriter.WriteLine(xmlString);
                streamWriter.Close();
            }
            finally
            {
                if (streamWriter != null) { streamWriter.Dispose(); }
            }
        }

        public static bool LoadFromFile(string fileName, out Config obj, out Exception exception)
        {
            exception = null;
            obj = default(Config);

            try
            {
                obj = LoadFromFile(fileName);
                return true;
            }
            catch (Exception ex)
            {
                exception = ex;
                return false;
            }
        }

        public static bool LoadFromFile(string fileName, out Config obj)
        {
            Exception exception = null;
            return LoadFromFile(fileName, out obj, out exception);
        }

        public static Config LoadFromFile(string fileName)
        {
            FileStream file = null;
            StreamReader sr = null;

            try
            {
                file = new FileStream(fileName, FileMode.Open, FileAccess.Read);
                sr = new StreamReader(file);
                string xmlString = sr.ReadToEnd();
                sr.Close();
                file.Close();

                return Deserialize(xmlString);
            }
            finally
            {
                if (file != null) { file.Dispose(); }
                if (sr != null) { sr.Dispose(); }
            }
        }
    }
}
