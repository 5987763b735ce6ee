/*
 * Data holder for record "C470": QTD and QTD_CANC are separate strings, so nothing here derives a
 * net quantity. CST_ICMS, CFOP and ALIQ_ICMS use the same names as in RegC490.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.BlocoC
{
    public class RegC470
    {
        public string REG { get; } = "C470";
        public string COD_ITEM { get; set; }
        public string QTD { get; set; }
        public string QTD_CANC { get; set; }
        public string UNID { get; set; }
        public string VL_ITEM { get; set; }
        public string CST_ICMS { get; set; }
        public string CFOP { get; set; }
        public string ALIQ_ICMS { get; set; }
        public string VL_PIS { get; set; }
        public string VL_COFINS { get; set; }
    }
}
