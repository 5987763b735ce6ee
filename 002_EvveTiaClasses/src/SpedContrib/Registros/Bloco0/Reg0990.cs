/*
 * Fixed REG "0990" and a QTD_LIN_0 value held as a string.
 */
namespace EvveTia.Classes.SpedContrib.Registros.Bloco0
{
    public class Reg0990
    {
        public string REG { get { return "0990"; } }
        public string QTD_LIN_0 { get; set; }
    }
}
