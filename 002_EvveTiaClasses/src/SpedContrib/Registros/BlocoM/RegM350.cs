/*
 * Holds an M350 record. VL_TOT_CONT_FOL is stored as given, not computed from VL_TOT_BC and
 * ALIQ_PIS_FOL.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoM
{
    public class RegM350
    {
        public string REG { get { return "M350"; } }
        public string VL_TOT_FOL { get; set; }
        public string VL_EXC_BC { get; set; }
        public string VL_TOT_BC { get; set; }
        public string ALIQ_PIS_FOL { get; set; }
        public string VL_TOT_CONT_FOL { get; set; }
    }
}
