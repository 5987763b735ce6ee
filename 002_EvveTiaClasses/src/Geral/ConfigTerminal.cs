/*
 * Stores a terminal's id and its module list in ConfigTerminal.json as encrypted JSON. The path is
 * relative, so it resolves against the current working directory. LerConfig reverses SalvarConfig
 * and returns an empty default when the file is absent.
 */
using Newtonsoft.Json;
using System.Collections.Generic;
using System.IO;
using EvveTia.Classes.Config;



namespace EvveTia.Classes.Geral
{
    public class ConfigTerminal
    {
        public ConfigTerminal()
        {
            ListaModulos = new List<eModulos>();
        }

        public int IdTerminal { get; set; }
        public List<eModulos> ListaModulos { get; set; }

        public static void SalvarConfig(ConfigTerminal config)
        {
            // The whole object, ListaModulos included, is serialised first and then encrypted, so
            // LerConfig must decrypt before deserialising.
            var criptografada = Criptografia.EncryptPassword(JsonConvert.SerializeObject(config));
            File.WriteAllText("ConfigTerminal.json", criptografada);
        }

        public static bool ExisteArquivo()
        {
            return File.Exists("ConfigTerminal.json");
        }

        public static ConfigTerminal LerConfig()
        {
            // A missing file gives IdTerminal 0 and an empty ListaModulos instead of an error.
            if (ExisteArquivo() == false)
                return new ConfigTerminal();

            var Criptografada = Criptografia.DecryptPassword(File.ReadAllText("ConfigTerminal.json").ToString());
            return JsonConvert.DeserializeObject<ConfigTerminal>(Criptografada);
        }
    }
}
