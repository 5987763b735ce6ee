/*
 * Holds an M400 record: a constant REG plus CST_PIS, VL_TOT_REC, COD_CTA and DESC_COMPL as
 * settable strings.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoM
{
    public class RegM400
    {
        public string REG { get { return "M400"; } }
        public string CST_PIS { get; set; }
        public string VL_TOT_REC { get; set; }
        public string COD_CTA { get; set; }
        public string DESC_COMPL { get; set; }
    }
}
