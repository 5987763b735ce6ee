/*
 * Data holder for record "C405": CRO, CRZ, NUM_COO_FIN, GT_FIN and VL_BRT are strings, so the
 * caller formats counters and totals.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.BlocoC
{
    public class RegC405
    {
        public string REG { get; } = "C405";
        public string DT_DOC { get; set; }
        public string CRO { get; set; }
        public string CRZ { get; set; }
        public string NUM_COO_FIN { get; set; }
        public string GT_FIN { get; set; }
        public string VL_BRT { get; set; }
    }
}
