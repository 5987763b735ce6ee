/*
 * Record with fixed REG "1500" and seventeen settable strings. They match Reg1100's fields in the
 * same order but without CHC_EMB, so no value for that field can be carried over here.
 */
namespace EvveTia.Classes.SpedContrib.Registros.Bloco1
{
    public class Reg1500
    {
        public string REG { get { return "1500"; } }
        public string PER_APU_CRED { get; set; }
        public string ORIG_CRED { get; set; }
        public string CNPJ_SUC { get; set; }
        public string COD_CRED { get; set; }
        public string VL_CRED_APU { get; set; }
        public string VL_CRED_EXT_APU { get; set; }
        public string VL_TOT_CRED_APU { get; set; }
        public string VL_CRED_DESC_PA_ANT { get; set; }
        public string VL_CRED_PER_PA_ANT { get; set; }
        public string VL_CRED_DCOMP_PA_ANT { get; set; }
        public string SD_CRED_DISP_EFD { get; set; }
        public string VL_CRED_DESC_EFD { get; set; }
        public string VL_CRED_PER_EFD { get; set; }
        public string VL_CRED_DCOMP_EFD { get; set; }
        public string VL_CRED_TRANS { get; set; }
        public string VL_CRED_OUT { get; set; }
        /// <summary>
        /// SLD_CRED_FIM is an assigned string; this class works out no balance from the VL_CRED_
        /// fields.
        /// </summary>
        public string SLD_CRED_FIM { get; set; }
    }
}
