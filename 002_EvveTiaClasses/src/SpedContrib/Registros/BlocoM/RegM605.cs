/*
 * Holds an M605 record: a fixed REG plus the same three string fields as M205.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoM
{
    public class RegM605
    {
        public string REG { get { return "M605"; } }
        public string NUM_CAMPO { get; set; }
        public string COD_REC { get; set; }
        public string VL_DEBITO { get; set; }
    }
}
