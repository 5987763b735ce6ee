/*
 * Holds one record with read-only REG "1100" and eighteen settable string fields, most of them VL_
 * values. No arithmetic links the fields; each one stores exactly what is assigned.
 */
namespace EvveTia.Classes.SpedContrib.Registros.Bloco1
{
    public class Reg1100
    {
        public string REG { get { return "1100"; } }
        public string PER_APU_CRED { get; set; }
        public string ORIG_CRED { get; set; }
        public string CNPJ_SUC { get; set; }
        public string COD_CRED { get; set; }
        public string VL_CRED_APU { get; set; }
        public string VL_CRED_EXT_APU { get; set; }
        /// <summary>
        /// Reg1500 has this same field list without CHC_EMB, so code that fills both classes has to
        /// skip this one there.
        /// </summary>
        public string CHC_EMB { get; set; }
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
        /// Nothing here derives SLD_CRED_FIM from the fields above; it holds whatever string is
        /// assigned.
        /// </summary>
        public string SLD_CRED_FIM { get; set; }
    }
}
