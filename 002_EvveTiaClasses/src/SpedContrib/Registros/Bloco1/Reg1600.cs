/*
 * Record with read-only REG "1600" and ten strings laid out like Reg1200, except that
 * VL_CRED_COFINS_DESC replaces VL_CRED_PIS_DESC.
 */
namespace EvveTia.Classes.SpedContrib.Registros.Bloco1
{
    public class Reg1600
    {
        public string REG { get { return "1600"; } }
        public string PER_APUR_ANT { get; set; }
        public string NAT_CONT_REC { get; set; }
        public string VL_CONT_APUR { get; set; }
        public string VL_CRED_COFINS_DESC { get; set; }
        public string VL_CONT_DEV { get; set; }
        public string VL_OUT_DED { get; set; }
        public string VL_CONT_EXT { get; set; }
        public string VL_MUL { get; set; }
        public string VL_JUR { get; set; }
        /// <summary>
        /// DT_RECOL stays text, so any date format is chosen by the caller.
        /// </summary>
        public string DT_RECOL { get; set; }
    }
}
