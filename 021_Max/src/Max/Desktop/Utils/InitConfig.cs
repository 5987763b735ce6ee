/*
 * Holds the local start-up settings and writes or reads them as InitConfig.json in the working
 * directory. The connection string is encrypted in the file and decrypted on read.
 */
using DalviZa;
using Newtonsoft.Json;
using System.IO;

namespace Max.Desktop.Utils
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
            // The passed object's StringConexao is replaced by its encrypted form, so the caller's
            // instance holds ciphertext afterwards.
            config.StringConexao = Cripto.Encrypt(config.StringConexao);
            if (File.Exists("InitConfig.json"))
                File.Delete("InitConfig.json");
            File.WriteAllText("InitConfig.json", JsonConvert.SerializeObject(config));
        }

        public static InitConfig DeserializeInitConfig()
        {
            // A missing file gives a new instance whose numbers are zero.
            InitConfig config = File.Exists("InitConfig.json") ? JsonConvert.DeserializeObject<InitConfig>(File.ReadAllText("InitConfig.json")) : new InitConfig();
            if (config != null) config.StringConexao = Cripto.Decrypt(config.StringConexao);
            return config;
        }
    }
}
