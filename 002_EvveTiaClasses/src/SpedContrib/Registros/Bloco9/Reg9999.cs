/*
 * Fixed REG "9999" and QTD_LIN, kept as a string.
 */
namespace EvveTia.Classes.SpedContrib.Registros.Bloco9
{
    public class Reg9999
    {
        public string REG { get { return "9999"; } }
        public string QTD_LIN { get; set; }
    }
}
