/*
 * Record with read-only REG "1200" and ten settable strings. Reg1600 has the same layout, with
 * VL_CRED_COFINS_DESC in place of VL_CRED_PIS_DESC.
 */
namespace EvveTia.Classes.SpedContrib.Registros.Bloco1
{
    public class Reg1200
    {
        public string REG { get { return "1200"; } }
        public string PER_APUR_ANT { get; set; }
        public string NAT_CONT_REC { get; set; }
        public string VL_CONT_APUR { get; set; }
        public string VL_CRED_PIS_DESC { get; set; }
        public string VL_CONT_DEV { get; set; }
        public string VL_OUT_DED { get; set; }
        public string VL_CONT_EXT { get; set; }
        public string VL_MUL { get; set; }
        public string VL_JUR { get; set; }
        /// <summary>
        /// DT_RECOL is plain text, and no date parsing or validation happens in this class.
        /// </summary>
        public string DT_RECOL { get; set; }
    }
}
