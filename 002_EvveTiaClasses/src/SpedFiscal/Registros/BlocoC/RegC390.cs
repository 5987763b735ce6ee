/*
 * Data holder for record "C390": its fields match RegC320 name for name, so only REG distinguishes
 * the two. Changes to one layout can be compared against the other.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.BlocoC
{
    public class RegC390
    {
        public string REG { get; } = "C390";
        public string CST_ICMS { get; set; }
        public string CFOP { get; set; }
        public string ALIQ_ICMS { get; set; }
        public string VL_OPR { get; set; }
        public string VL_BC_ICMS { get; set; }
        public string VL_ICMS { get; set; }
        public string VL_RED_BC { get; set; }
        public string COD_OBS { get; set; }
    }
}
