/*
 * Holds an M505 record that mirrors M105 with COFINS field names. The four VL_BC_COFINS values and
 * the two quantity fields are stored separately, and nothing here sums or compares them.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoM
{
    public class RegM505
    {
        public string REG { get { return "M505"; } }
        public string NAT_BC_CRED { get; set; }
        public string CST_COFINS { get; set; }
        public string VL_BC_COFINS_TOT { get; set; }
        public string VL_BC_COFINS_CUM { get; set; }
        public string VL_BC_COFINS_NC { get; set; }
        public string VL_BC_COFINS { get; set; }
        public string QUANT_BC_COFINS_TOT { get; set; }
        public string QUANT_BC_COFINS { get; set; }
        public string DESC_CRED { get; set; }
    }
}
