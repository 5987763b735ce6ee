/*
 * Reads the replication connection list by deserializing an XML file into pairs of store number
 * and connection URL.
 */
using System.Collections.Generic;
using System.IO;
using System.Xml.Serialization;

namespace WsPBM.Gerenciadores
{
    /// <summary>The replication connections of Replic\Conexoes.xml: one Conexao element per store.</summary>
    [XmlRoot(Namespace = "", IsNullable = false)]
    public class XMLConexoes
    {
        /// <summary>
        /// XmlElement with no wrapper makes each repeated Conexao element directly under the root
        /// one item of this list.
        /// </summary>
        [XmlElement("Conexao")]
        public List<ConexaoLoja> Conexao { get; set; } = new List<ConexaoLoja>();

        public static XMLConexoes LoadFromFile(string fileName)
        {
            using (var sr = new StreamReader(fileName))
                return (XMLConexoes)new XmlSerializer(typeof(XMLConexoes)).Deserialize(sr);
        }
    }

    public class ConexaoLoja
    {
        public int Loja { get; set; }

        public string UrlConexao { get; set; }
    }
}
