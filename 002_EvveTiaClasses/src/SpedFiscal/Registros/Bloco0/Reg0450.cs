/*
 * Holds a 0450 record: a fixed REG code with COD_INF and TXT strings.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.Bloco0
{
    public class Reg0450
    {
        public string REG { get { return "0450"; } }
        public string COD_INF { get; set; }
        public string TXT { get; set; }
    }
}
