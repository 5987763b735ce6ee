/*
 * Stores a C601 record as strings, laid out like C501 but without NAT_BC_CRED. VL_PIS is stored,
 * not derived.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoC
{
    public class RegC601
    {
        public string REG { get { return "C601"; } }
        public string CST_PIS { get; set; }
        public string VL_ITEM { get; set; }
        public string VL_BC_PIS { get; set; }
        public string ALIQ_PIS { get; set; }
        public string VL_PIS { get; set; }
        public string COD_CTA { get; set; }
    }
}
