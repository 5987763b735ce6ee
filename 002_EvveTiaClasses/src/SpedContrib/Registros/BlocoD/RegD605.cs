/*
 * Fixed REG "D605" and eight strings: COD_CLASS, the item values, four COFINS fields and COD_CTA.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoD
{
    public class RegD605
    {
        public string REG { get { return "D605"; } }
        public string COD_CLASS { get; set; }
        public string VL_ITEM { get; set; }
        public string VL_DESC { get; set; }
        public string CST_COFINS { get; set; }
        public string VL_BC_COFINS { get; set; }
        public string ALIQ_COFINS { get; set; }
        /// <summary>
        /// VL_COFINS is assigned directly, not derived from VL_BC_COFINS and ALIQ_COFINS.
        /// </summary>
        public string VL_COFINS { get; set; }
        public string COD_CTA { get; set; }
    }
}
