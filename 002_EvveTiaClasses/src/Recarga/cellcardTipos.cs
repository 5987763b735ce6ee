/*
 * Describes the XML replies of the cellcard service as classes for XmlSerializer: an error
 * element, the operators tree (operators, each with its states and products), boleto elements and
 * the daily summary. List properties carry XmlElement, so repeated elements sit directly under
 * their parent with no wrapper, and they start as empty lists, so a reply without those elements
 * leaves empty lists rather than null. Only cellcardR has a parsing entry point, turning a reply
 * string into the object graph.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml;
using System.Xml.Serialization;

namespace EvveTia.Classes.Recarga
{
    /// <summary>Error element of a cellcard reply.</summary>
    [Serializable]
    public class cellcardErro
    {
        public string codigo { get; set; }
        public string mensagem { get; set; }
    }

    /// <summary>Pending transactions element of a cellcard reply.</summary>
    [Serializable]
    public class cellcardPendentes
    {
    }

    /// <summary>Operators element of a cellcard reply.</summary>
    [Serializable]
    public class cellcardOperadoras
    {
        /// <summary>
        /// Each operadora child element becomes one entry, in document order.
        /// </summary>
        [XmlElement("operadora")]
        public List<cellcardOperadorasOperadora> operadora { get; set; } = new List<cellcardOperadorasOperadora>();
    }

    [Serializable]
    public class cellcardOperadorasOperadora
    {
        public string nomeOperadora { get; set; }
        public cellcardOperadorasOperadoraEstadosAtuantes estadosAtuantes { get; set; } = new cellcardOperadorasOperadoraEstadosAtuantes();
        public cellcardOperadorasOperadoraProdutos produtos { get; set; } = new cellcardOperadorasOperadoraProdutos();
    }

    [Serializable]
    public class cellcardOperadorasOperadoraEstadosAtuantes
    {
        [XmlElement("estadoOperadora")]
        public List<string> estadoOperadora { get; set; } = new List<string>();
    }

    [Serializable]
    public class cellcardOperadorasOperadoraProdutos
    {
        [XmlElement("produto")]
        public List<cellcardOperadorasOperadoraProdutosProduto> produto { get; set; } = new List<cellcardOperadorasOperadoraProdutosProduto>();
    }

    [Serializable]
    public class cellcardOperadorasOperadoraProdutosProduto
    {
        public string codigoProduto { get; set; }
        public string nomeProduto { get; set; }
        /// <summary>
        /// Decimals are read in XML number format, so "10.50" parses while "10,50" makes
        /// Deserialize throw.
        /// </summary>
        public decimal precovendaProduto { get; set; }
        public decimal precoVariavelProduto { get; set; }
        public decimal valorMinimoProduto { get; set; }
        public string modeloRecarga { get; set; }
    }

    /// <summary>Error element of a boleto reply.</summary>
    [Serializable]
    public class cellcardBolErro
    {
        public string codigo { get; set; }
        public string mensagem { get; set; }
    }

    /// <summary>One boleto of a boleto reply.</summary>
    [Serializable]
    public class cellcardBolBoleto
    {
    }

    /// <summary>Daily summary reply (root renamed to cellcardR by the caller).</summary>
    [Serializable]
    public class cellcardR
    {
        /// <summary>
        /// A value outside 0 to 255 does not fit a byte and makes Deserialize throw.
        /// </summary>
        public byte codigoTransacao { get; set; }
        /// <summary>
        /// Stays null when the reply has no erro element.
        /// </summary>
        public cellcardErro erro { get; set; }
        public cellcardRVendas vendas { get; set; }

        public static cellcardR Deserialize(string xml)
        {
            // The root element must be named cellcardR with no namespace, the default root
            // XmlSerializer expects for this class.
            using (var leitor = new StringReader(xml))
                return (cellcardR)new XmlSerializer(typeof(cellcardR)).Deserialize(XmlReader.Create(leitor));
        }
    }
}
