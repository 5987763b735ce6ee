/*
 * Data holder for record "C176": seven fields share the _ULT_E suffix and sit beside
 * VL_UNIT_BC_ST. All eight are strings stored without checks, so values such as QUANT_ULT_E must
 * be formatted first.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.BlocoC
{
    public class RegC176
    {
        public string REG { get; } = "C176";
        public string COD_MOD_ULT_E { get; set; }
        public string NUM_DOC_ULT_E { get; set; }
        public string SER_ULT_E { get; set; }
        public string DT_ULT_E { get; set; }
        public string COD_PART_ULT_E { get; set; }
        public string QUANT_ULT_E { get; set; }
        public string VL_UNIT_ULT_E { get; set; }
        public string VL_UNIT_BC_ST { get; set; }
    }
}
