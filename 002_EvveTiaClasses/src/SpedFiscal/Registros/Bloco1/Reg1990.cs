/*
 * Holds a 1990 record: a fixed REG code and a string QTD_LIN_1.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.Bloco1
{
    public class Reg1990
    {
        public string REG { get { return "1990"; } }
        public string QTD_LIN_1 { get; set; }
    }
}
