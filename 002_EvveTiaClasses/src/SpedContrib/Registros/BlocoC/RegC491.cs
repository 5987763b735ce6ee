/*
 * Holds one C491 record as strings with no logic; it has the same PIS fields as RegC181, plus
 * COD_ITEM and without VL_DESC.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoC
{
    /// <summary>
    /// SPED Contribuições record C491, with the fixed code in REG.
    /// </summary>
    public class RegC491
    {
        /// <summary>
        /// Read-only code, the same for every instance.
        /// </summary>
        public string REG { get { return "C491"; } }
        public string COD_ITEM { get; set; }
        public string CST_PIS { get; set; }
        public string CFOP { get; set; }
        public string VL_ITEM { get; set; }
        public string VL_BC_PIS { get; set; }
        public string ALIQ_PIS { get; set; }
        public string QUANT_BC_PIS { get; set; }
        public string ALIQ_PIS_QUANT { get; set; }
        public string VL_PIS { get; set; }
        public string COD_CTA { get; set; }
    }
}
