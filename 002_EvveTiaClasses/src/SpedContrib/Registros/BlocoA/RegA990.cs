/*
 * Fixed REG "A990" and a QTD_LIN_A value stored as a string.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoA
{
    public class RegA990
    {
        public string REG { get { return "A990"; } }
        public string QTD_LIN_A { get; set; }
    }
}
