/*
 * Fixed REG "D990" with QTD_LIN_D, held as a string.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoD
{
    public class RegD990
    {
        public string REG { get { return "D990"; } }
        public string QTD_LIN_D { get; set; }
    }
}
