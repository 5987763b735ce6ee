/*
 * Holds a 1920 record as twelve settable strings after the fixed REG code.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.Bloco1
{
    public class Reg1920
    {
        public string REG { get { return "1920"; } }
        public string VL_TOT_TRANSF_DEBITOS_OA { get; set; }
        public string VL_TOT_AJ_DEBITOS_OA { get; set; }
        public string VL_ESTORNOS_CRED_OA { get; set; }
        public string VL_TOT_TRANSF_CREDITOS_OA { get; set; }
        public string VL_TOT_AJ_CREDITOS_OA { get; set; }
        public string VL_ESTORNOS_DEB_OA { get; set; }
        public string VL_SLD_CREDOR_ANT_OA { get; set; }
        public string VL_SLD_APURADO_OA { get; set; }
        /// <summary>
        /// VL_TOT_DED lacks the _OA suffix that the neighbouring fields carry.
        /// </summary>
        public string VL_TOT_DED { get; set; }
        public string VL_ICMS_RECOLHER_OA { get; set; }
        public string VL_SLD_CREDOR_TRANSP_OA { get; set; }
        /// <summary>
        /// DEB_ESP_OA is the only property here without the VL_ prefix; it is still a plain string.
        /// </summary>
        public string DEB_ESP_OA { get; set; }
    }
}
