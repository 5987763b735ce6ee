/*
 * Holds a 0206 record: a fixed REG code and one settable COD_COMB string.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.Bloco0
{
    public class Reg0206
    {
        public string REG { get { return "0206"; } }
        public string COD_COMB { get; set; }    
    }
}
