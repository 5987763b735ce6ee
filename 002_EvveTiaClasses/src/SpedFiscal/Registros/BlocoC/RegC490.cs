/*
 * Data holder for record "C490": it has RegC320's fields without VL_RED_BC, which leaves seven
 * strings after REG.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.BlocoC
{
    public class RegC490
    {
        public string REG { get; } = "C490";
        public string CST_ICMS { get; set; }
        public string CFOP { get; set; }
        public string ALIQ_ICMS { get; set; }
        public string VL_OPR { get; set; }
        public string VL_BC_ICMS { get; set; }
        public string VL_ICMS { get; set; }
        public string COD_OBS { get; set; }
    }
}
