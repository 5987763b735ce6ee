/*
 * Holds a C199 record. REG returns the constant "C199", and the five other string fields accept
 * any value, including null, without checks.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoC
{
    public class RegC199
    {
        public string REG { get { return "C199"; } }
        public string COD_DOC_IMP { get; set; }
        public string NUM_DOC_IMP { get; set; }
        public string VL_PIS_IMP { get; set; }
        public string VL_COFINS_IMP { get; set; }
        public string NUM_ACDRAW { get; set; }
    }
}
