/*
 * Record with read-only REG "C120" and five strings. VL_PIS_IMP and VL_COFINS_IMP are text, so no
 * numeric checks run here.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoC
{
    public class RegC120
    {
        public string REG { get { return "C120"; } }
        public string COD_DOC_IMP { get; set; }
        public string NUM_DOC_IMP { get; set; }
        public string VL_PIS_IMP { get; set; }
        public string VL_COFINS_IMP { get; set; }
        public string NUM_ACDRAW { get; set; }
    }
}
