/*
 * Holds an M105 record as nine settable strings. VL_BC_PIS_TOT, VL_BC_PIS_CUM, VL_BC_PIS_NC and
 * VL_BC_PIS are separate stored values, and the class does not sum them or check them against one
 * another.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoM
{
    public class RegM105
    {
        public string REG { get { return "M105"; } }
        public string NAT_BC_CRED { get; set; }
        public string CST_PIS { get; set; }
        public string VL_BC_PIS_TOT { get; set; }
        public string VL_BC_PIS_CUM { get; set; }
        public string VL_BC_PIS_NC { get; set; }
        public string VL_BC_PIS { get; set; }
        public string QUANT_BC_PIS_TOT { get; set; }
        public string QUANT_BC_PIS { get; set; }
        public string DESC_CRED { get; set; }
    }
}
