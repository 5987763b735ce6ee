/*
 * Holds an M600 record with the same twelve field names as M200, all settable strings.
 * VL_TOT_CONT_REC is stored rather than derived from VL_CONT_NC_REC and VL_CONT_CUM_REC, so
 * whoever fills the object supplies every total.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoM
{
    public class RegM600
    {
        public string REG { get { return "M600"; } }
        public string VL_TOT_CONT_NC_PER { get; set; }
        public string VL_TOT_CRED_DESC { get; set; }
        public string VL_TOT_CRED_DESC_ANT { get; set; }
        public string VL_TOT_CONT_NC_DEV { get; set; }
        public string VL_RET_NC { get; set; }
        public string VL_OUT_DED_NC { get; set; }
        public string VL_CONT_NC_REC { get; set; }
        public string VL_TOT_CONT_CUM_PER { get; set; }
        public string VL_RET_CUM { get; set; }
        public string VL_OUT_DED_CUM { get; set; }
        public string VL_CONT_CUM_REC { get; set; }
        public string VL_TOT_CONT_REC { get; set; }
    }
}
