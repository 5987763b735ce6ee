/*
 * Fixed REG "1990" and a QTD_LIN_1 value held as a string.
 */
namespace EvveTia.Classes.SpedContrib.Registros.Bloco1
{
    public class Reg1990
    {
        public string REG { get { return "1990"; } }
        public string QTD_LIN_1 { get; set; }
    }
}
