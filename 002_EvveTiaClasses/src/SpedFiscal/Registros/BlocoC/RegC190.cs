/*
 * Holds one C190 record as ten settable strings plus the fixed REG; values such as VL_OPR and
 * VL_ICMS are stored as given, and nothing here totals them from RegC170 lines.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.BlocoC
{
    /// <summary>
    /// SPED Fiscal record C190, with the fixed code in REG.
    /// </summary>
    public class RegC190
    {
        public string REG { get { return "C190"; } }
        public string VL_IPI { get; set; }
        public string COD_OBS { get; set; }
        public string VL_RED_BC { get; set; }
        public string VL_OPR { get; set; }
        public string VL_BC_ICMS { get; set; }
        public string CST_ICMS { get; set; }
        public string CFOP { get; set; }
        public string ALIQ_ICMS { get; set; }
        public string VL_ICMS { get; set; }
        public string VL_BC_ICMS_ST { get; set; }
        public string VL_ICMS_ST { get; set; }
    }
}
