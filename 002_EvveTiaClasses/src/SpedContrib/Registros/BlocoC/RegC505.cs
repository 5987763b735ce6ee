/*
 * Stores a C505 record with the same layout as C501, using COFINS names. VL_COFINS is kept as
 * given and is not computed from VL_BC_COFINS and ALIQ_COFINS.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoC
{
    public class RegC505
    {
        public string REG { get { return "C505"; } }
        public string CST_COFINS { get; set; }
        public string VL_ITEM { get; set; }
        public string NAT_BC_CRED { get; set; }
        public string VL_BC_COFINS { get; set; }
        public string ALIQ_COFINS { get; set; }
        public string VL_COFINS { get; set; }
        public string COD_CTA { get; set; }
    }
}
