/*
 * Data holder for record "C173": QTD_ITEM, DT_FAB, DT_VAL and VL_TAB_MAX are all strings, so the
 * class does no parsing and accepts any text.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.BlocoC
{
    public class RegC173
    {
        public string REG { get; } = "C173";
        public string LOTE_MED { get; set; }
        public string QTD_ITEM { get; set; }
        public string DT_FAB { get; set; }
        public string DT_VAL { get; set; }
        public string IND_MED { get; set; }
        public string TP_PROD { get; set; }
        public string VL_TAB_MAX { get; set; }
    }
}
