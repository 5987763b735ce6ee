using System;
using System.IO;
using System.Xml.Serialization;

namespace mx_domain_util.utils
{
    /// <summary>
    /// Terminal settings, read from ConfigTerminal.xml in the application folder (elements named
    /// like the properties below, root element ArquivoConfiguracao). A missing file gives the
    /// defaults: zeros and empty strings.
    /// </summary>
    public class ArquivoConfiguracao
    {
        public const string NomeArquivo = "ConfigTerminal.xml";

        public int NumeroLoja { get; set; }
        public int NumeroTerminal { get; set; }
        public int PortaServidor { get; set; }
        public string EnderecoServidor { get; set; } = "";
        public string UsuarioServidor { get; set; } = "";
        public string SenhaServidor { get; set; } = "";
        public string Tema { get; set; } = "";

        public static ArquivoConfiguracao LerArquivoConfigTerminal()
        {
            string caminho = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, NomeArquivo);
            if (!File.Exists(caminho)) return new ArquivoConfiguracao();
            using (var arquivo = File.OpenRead(caminho))
                return (ArquivoConfiguracao)new XmlSerializer(typeof(ArquivoConfiguracao)).Deserialize(arquivo);
        }
    }
}
