/*
 * Fixed REG "9990" and QTD_LIN_9, stored as a string.
 */
namespace EvveTia.Classes.SpedContrib.Registros.Bloco9
{
    public class Reg9990
    {
        public string REG { get { return "9990"; } }
        public string QTD_LIN_9 { get; set; }
    }
}
