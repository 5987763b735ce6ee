/*
 * Data holder for record "C320": its eight fields after REG match RegC390 name for name, so only
 * the REG code tells the two apart. All of them are strings.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.BlocoC
{
    public class RegC320
    {
        public string REG { get; } = "C320";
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
