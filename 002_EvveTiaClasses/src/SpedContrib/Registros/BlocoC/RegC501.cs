/*
 * Stores a C501 record as strings, with CST_PIS declared first. VL_PIS is kept as given and is not
 * computed from VL_BC_PIS and ALIQ_PIS.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoC
{
    public class RegC501
    {
        public string REG { get { return "C501"; } }
        public string CST_PIS { get; set; }
        public string VL_ITEM { get; set; }
        public string NAT_BC_CRED { get; set; }
        public string VL_BC_PIS { get; set; }
        public string ALIQ_PIS { get; set; }
        public string VL_PIS { get; set; }
        public string COD_CTA { get; set; }
    }
}
