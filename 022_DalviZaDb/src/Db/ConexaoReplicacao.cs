using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;

namespace DalviZa.Db
{
    /// <summary>
    /// A store this one replicates to, read from C:\SOLDAREN\Replic\Conexoes.xml:
    /// &lt;XMLConexoes&gt;&lt;Conexao&gt;&lt;Loja&gt;2&lt;/Loja&gt;&lt;UrlConexao&gt;(Cripto)&lt;/UrlConexao&gt;&lt;/Conexao&gt;...
    /// UrlConexao is the store's connection string encrypted with Cripto.
    /// </summary>
    public class ConexaoReplicacao
    {
        public const string Arquivo = @"C:\SOLDAREN\Replic\Conexoes.xml";

        public int IdLoja { get; set; }
        public string UrlConexao { get; set; }

        /// <summary>The connections of the file, none when it is missing.</summary>
        public static List<ConexaoReplicacao> GetListConexaoReplic()
        {
            return GetListConexaoReplic(Arquivo);
        }

        public static List<ConexaoReplicacao> GetListConexaoReplic(string arquivo)
        {
            // Opened without File.Exists: under Mono's MONO_IOMAP only the open maps "C:\..\.."
            // to C:/../.. below the working directory.
            try
            {
                using (var arq = File.OpenRead(arquivo))
                    return XDocument.Load(arq).Root.Elements("Conexao").Select(e => new ConexaoReplicacao
                    {
                        IdLoja = Convert.ToInt32((string)e.Element("Loja")),
                        UrlConexao = (string)e.Element("UrlConexao")
                    }).ToList();
            }
            catch (FileNotFoundException) { }
            catch (DirectoryNotFoundException) { }
            return new List<ConexaoReplicacao>();
        }
    }

    /// <summary>One row of Historico..InfoReplicacao: commands queued at IdLoja for IdLojaDestinoComando.</summary>
    [DataBase(NOME = "Historico..")]
    public class InfoReplicacao
    {
        [Coluna(CHAVE_PRIMARIA = true)]
        public int IdLoja { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public int IdLojaDestinoComando { get; set; }
        public int QtdeComando { get; set; }
        public DateTime UltimaChecagem { get; set; }
        [Coluna(NAO_MAPEADA = true)]
        public string LojaLocal { get; set; }
        [Coluna(NAO_MAPEADA = true)]
        public string LojaOrigem { get; set; }
    }
}
