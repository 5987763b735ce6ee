/*
 * Stores a C605 record, laid out like C601 with COFINS names. VL_COFINS is stored as given, not
 * derived.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoC
{
    public class RegC605
    {
        public string REG { get { return "C605"; } }
        public string CST_COFINS { get; set; }
        public string VL_ITEM { get; set; }
        public string VL_BC_COFINS { get; set; }
        public string ALIQ_COFINS { get; set; }
        public string VL_COFINS { get; set; }
        public string COD_CTA { get; set; }
    }
}
