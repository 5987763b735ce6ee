/*
 * Data holder for record "C140": QTD_PARC and VL_TIT are strings, so this class does no numeric
 * checks on counts or values.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.BlocoC
{
    public class RegC140
    {
        public string REG { get; } = "C140";
        public string IND_EMIT { get; set; }
        public string IND_TIT { get; set; }
        public string DESC_TIT { get; set; }
        public string NUM_TIT { get; set; }
        public string QTD_PARC { get; set; }
        public string VL_TIT { get; set; }
    }
}
