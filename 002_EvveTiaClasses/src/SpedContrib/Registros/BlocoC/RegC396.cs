/*
 * Holds one C396 record, with parallel PIS and COFINS field groups that share suffixes, all kept
 * as strings. No property is derived from another: VL_PIS is stored as given rather than computed
 * from VL_BC_PIS and ALIQ_PIS. Likewise, VL_COFINS is not computed from VL_BC_COFINS and
 * ALIQ_COFINS.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoC
{
    public class RegC396
    {
        public string REG { get { return "C396"; } }
        public string COD_ITEM { get; set; }
        public string VL_ITEM { get; set; }
        public string VL_DESC { get; set; }
        public string NAT_BC_CRED { get; set; }
        public string CST_PIS { get; set; }
        public string VL_BC_PIS { get; set; }
        public string ALIQ_PIS { get; set; }
        public string VL_PIS { get; set; }
        public string CST_COFINS { get; set; }
        public string VL_BC_COFINS { get; set; }
        public string ALIQ_COFINS { get; set; }
        public string VL_COFINS { get; set; }
        public string COD_CTA { get; set; }
    }
}
