/*
 * Data holder for record "C141": NUM_PARC, DT_VCTO and VL_PARC are strings that callers format.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.BlocoC
{
    public class RegC141
    {
        public string REG { get; } = "C141";
        public string NUM_PARC { get; set; }
        public string DT_VCTO { get; set; }
        public string VL_PARC { get; set; }
    }
}
