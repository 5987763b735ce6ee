/*
 * Holds a C990 record. QTD_LIN_C is a string, so a count must be converted to text before it is
 * assigned.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoC
{
    public class RegC990
    {
        public string REG { get { return "C990"; } }
        public string QTD_LIN_C { get; set; }
    }
}
