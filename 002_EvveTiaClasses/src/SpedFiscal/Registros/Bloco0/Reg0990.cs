/*
 * Holds a 0990 record: a fixed REG code and a string QTD_LIN_0.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.Bloco0
{
    public class Reg0990
    {
        public string REG { get { return "0990"; } }
        public string QTD_LIN_0 { get; set; }
    }
}
