/*
 * Fixed REG "D601" with eight strings. RegD605 has the same list with COFINS fields in place of
 * these PIS ones.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoD
{
    public class RegD601
    {
        public string REG { get { return "D601"; } }
        public string COD_CLASS { get; set; }
        public string VL_ITEM { get; set; }
        public string VL_DESC { get; set; }
        public string CST_PIS { get; set; }
        public string VL_BC_PIS { get; set; }
        public string ALIQ_PIS { get; set; }
        /// <summary>
        /// VL_PIS is stored as given, not derived from VL_BC_PIS and ALIQ_PIS.
        /// </summary>
        public string VL_PIS { get; set; }
        public string COD_CTA { get; set; }
    }
}
