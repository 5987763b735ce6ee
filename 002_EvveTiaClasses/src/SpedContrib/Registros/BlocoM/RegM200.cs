/*
 * Holds an M200 record as twelve settable strings plus a fixed REG. Totals such as VL_TOT_CONT_REC
 * are stored, not derived from VL_CONT_NC_REC or VL_CONT_CUM_REC, so the code that fills the
 * object must supply each value. M600 has an identical field list.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoM
{
    public class RegM200
    {
        public string REG { get { return "M200"; } }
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
