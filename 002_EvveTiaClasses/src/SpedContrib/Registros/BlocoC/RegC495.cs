/*
 * Holds one C495 record as plain strings; field for field it matches RegC491 with COFINS in place
 * of PIS, and it has no validation or conversion either.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoC
{
    /// <summary>
    /// SPED Contribuições record C495, with the fixed code in REG.
    /// </summary>
    public class RegC495
    {
        /// <summary>
        /// Getter-only, so the record code can't drift from the class.
        /// </summary>
        public string REG { get { return "C495"; } }
        public string COD_ITEM { get; set; }
        public string CST_COFINS { get; set; }
        public string CFOP { get; set; }
        public string VL_ITEM { get; set; }
        public string VL_BC_COFINS { get; set; }
        public string ALIQ_COFINS { get; set; }
        public string QUANT_BC_COFINS { get; set; }
        public string ALIQ_COFINS_QUANT { get; set; }
        public string VL_COFINS { get; set; }
        public string COD_CTA { get; set; }
    }
}
