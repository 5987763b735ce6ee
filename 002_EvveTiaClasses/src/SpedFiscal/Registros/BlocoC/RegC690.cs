/*
 * Data holder for record "C690": it has RegC320's fields plus VL_BC_ICMS_ST and VL_ICMS_ST, placed
 * before COD_OBS, all as strings.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.BlocoC
{
    public class RegC690
    {
        public string REG { get; } = "C690";
        public string CST_ICMS { get; set; }
        public string CFOP { get; set; }
        public string ALIQ_ICMS { get; set; }
        public string VL_OPR { get; set; }
        public string VL_BC_ICMS { get; set; }
        public string VL_ICMS { get; set; }
        public string VL_RED_BC { get; set; }
        public string VL_BC_ICMS_ST { get; set; }
        public string VL_ICMS_ST { get; set; }
        public string COD_OBS { get; set; }
    }
}
