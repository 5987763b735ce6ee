/*
 * Data holder for record "C120": PIS_IMP and COFINS_IMP are strings, so amounts arrive here
 * already formatted, and nothing is parsed.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.BlocoC
{
    public class RegC120
    {
        public string REG { get; } = "C120";
        public string COD_DOC_IMP { get; set; }
        public string NUM_DOC_IMP { get; set; }
        public string PIS_IMP { get; set; }
        public string COFINS_IMP { get; set; }
        public string NUM_ACDRAW { get; set; }
    }
}
