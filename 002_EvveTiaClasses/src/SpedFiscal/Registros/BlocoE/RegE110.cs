/*
 * Holds the E110 record as fourteen settable strings plus the fixed REG. Every balance is stored
 * as assigned: nothing here derives VL_SLD_APURADO, VL_ICMS_RECOLHER or VL_SLD_CREDOR_TRANSPORTAR
 * from the other amounts, so the caller must keep them consistent.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.BlocoE
{
    /// <summary>
    /// SPED Fiscal record E110, with the fixed code in REG.
    /// </summary>
    public class RegE110
    {
        /// <summary>
        /// Getter-only constant.
        /// </summary>
        public string REG { get { return "E110"; } }
        public string VL_TOT_DEBITOS { get; set; }
        public string VL_AJ_DEBITOS { get; set; }
        public string VL_TOT_AJ_DEBITOS { get; set; }
        public string VL_ESTORNOS_CRED { get; set; }
        public string VL_TOT_CREDITOS { get; set; }
        public string VL_AJ_CREDITOS { get; set; }
        public string VL_TOT_AJ_CREDITOS { get; set; }
        public string VL_ESTORNOS_DEB { get; set; }
        public string VL_SLD_CREDOR_ANT { get; set; }
        public string VL_SLD_APURADO { get; set; }
        public string VL_TOT_DED { get; set; }
        public string VL_ICMS_RECOLHER { get; set; }
        public string VL_SLD_CREDOR_TRANSPORTAR { get; set; }
        public string DEB_ESP { get; set; }
    }
}
