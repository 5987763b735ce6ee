/*
 * Data holder for record "C495": fourteen strings follow REG, running from ALIQ_ICMS and COD_ITEM
 * through the quantity and VL_ fields. QTD and QTD_CANC are kept apart as in RegC470, and no value
 * is summed or checked here.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.BlocoC
{
    public class RegC495
    {
        public string REG { get; } = "C495";
        public string ALIQ_ICMS { get; set; }
        public string COD_ITEM { get; set; }
        public string QTD { get; set; }
        public string QTD_CANC { get; set; }
        public string UNID { get; set; }
        public string VL_ITEM { get; set; }
        public string VL_DESC { get; set; }
        public string VL_CANC { get; set; }
        public string VL_ACMO { get; set; }
        public string VL_BC_ICMS { get; set; }
        public string VL_ICMS { get; set; }
        public string VL_ISEN { get; set; }
        public string VL_NT { get; set; }
        public string VL_ICMS_ST { get; set; }
    }
}
