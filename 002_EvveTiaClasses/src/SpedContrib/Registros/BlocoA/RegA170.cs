/*
 * Record with fixed REG "A170" and seventeen settable strings for one NUM_ITEM line. The item
 * values come first, then the PIS fields, then the COFINS fields, then COD_CTA and COD_CCUS.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoA
{
    public class RegA170
    {
        public string REG { get { return "A170"; } }
        public string NUM_ITEM { get; set; }
        public string COD_ITEM { get; set; }
        public string DESCR_COMPL { get; set; }
        public string VL_ITEM { get; set; }
        public string VL_DESC { get; set; }
        public string NAT_BC_CRED { get; set; }
        public string IND_ORIG_CRED { get; set; }
        public string CST_PIS { get; set; }
        public string VL_BC_PIS { get; set; }
        public string ALIQ_PIS { get; set; }
        public string VL_PIS { get; set; }
        public string CST_COFINS { get; set; }
        public string VL_BC_COFINS { get; set; }
        public string ALIQ_COFINS { get; set; }
        /// <summary>
        /// VL_PIS and VL_COFINS are assigned, not computed from their bases and ALIQ_ fields, and
        /// the string typing means no rounding happens here.
        /// </summary>
        public string VL_COFINS { get; set; }
        public string COD_CTA { get; set; }
        public string COD_CCUS { get; set; }
    }
}
