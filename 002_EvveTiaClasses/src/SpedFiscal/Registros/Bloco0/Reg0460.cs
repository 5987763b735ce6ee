/*
 * Holds a 0460 record: a fixed REG code with COD_OBS and TXT strings.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.Bloco0
{
    public class Reg0460
    {
        public string REG { get { return "0460"; } }
        public string COD_OBS { get; set; }
        public string TXT { get; set; }
    }
}
