/*
 * Loads and saves a store and terminal configuration kept in InitConfig.json in the working
 * directory. The connection string goes through Cripto.Encrypt on save and Cripto.Decrypt on load.
 * The import variant starts from the same file, replaces the connection string and store number
 * from an updater XML file when that file exists, and then fixes the terminal, request and minute
 * values.
 */
using DalviZa;
using Newtonsoft.Json;
using System;
using System.IO;
using System.Xml;

namespace Max.Desktop.Dados
{
    public class InitConfig
    {
        public int NumeroLoja { get; set; }
        public string StringConexao { get; set; }
        public int NumeroTerminal { get; set; }
        public int QtdRequisicao { get; set; }
        public int DuranteMinutos { get; set; }

        public static void SerializarInitConfig(InitConfig config)
        {
            // The caller's object is changed in place, so after saving, its StringConexao holds
            // the encrypted value.
            config.StringConexao = Cripto.Encrypt(config.StringConexao);

            if (System.IO.File.Exists("InitConfig.json"))
                System.IO.File.Delete("InitConfig.json");

            System.IO.File.WriteAllText("InitConfig.json", JsonConvert.SerializeObject(config));
        }

        public static InitConfig DeserializeInitConfig()
        {
            // A missing file yields a fresh InitConfig instead of an error.
            InitConfig initConfig = System.IO.File.Exists("InitConfig.json") ? JsonConvert.DeserializeObject<InitConfig>(System.IO.File.ReadAllText("InitConfig.json")) : new InitConfig();

            // JSON consisting only of null makes DeserializeObject return null, and that null is
            // returned unchanged.
            if (initConfig != null)
                initConfig.StringConexao = Cripto.Decrypt(initConfig.StringConexao);

            return initConfig;
        }


        public static InitConfig DeserializeImportConfig()
        {
            InitConfig initConfig = System.IO.File.Exists("InitConfig.json") ? JsonConvert.DeserializeObject<InitConfig>(System.IO.File.ReadAllText("InitConfig.json")) : new InitConfig();
            if (initConfig !=  null)
            {
                var xDocPath = @"c:\Soldaren\SitePBM.xml";

                if (File.Exists(xDocPath))
                {
                    var doc = new XmlDocument();
                    doc.Load(xDocPath);
                    var arr = doc.SelectSingleNode("Atualizador").ChildNodes[0].InnerText.ToString().Split(new char[] {';', '\\' });

                    // The store number is read from the updater's fourth child, and
                    // Convert.ToInt32 throws if that text is not numeric.
                    var numLoja = Convert.ToInt32(doc.SelectSingleNode("Atualizador").ChildNodes[3].InnerText.ToString());

                    // The connection string is rebuilt from fixed positions of the updater's first
                    // child split on ';' and '\'; a source with fewer than five parts throws here,
                    // and the catalog is always forced to SoldarenNew.
                    initConfig.StringConexao = $"{arr[4]};Initial Catalog=SoldarenNew;{arr[3]};{arr[1]}";
                    initConfig.NumeroLoja = numLoja;
                }
                else
                    initConfig.StringConexao = Cripto.Decrypt(initConfig.StringConexao);

                // These fixed values replace whatever the file held, in both branches.
                initConfig.NumeroTerminal = 1;
                initConfig.QtdRequisicao = 20;
                initConfig.DuranteMinutos = 60;
            }
            return initConfig;
        }
    }
}
