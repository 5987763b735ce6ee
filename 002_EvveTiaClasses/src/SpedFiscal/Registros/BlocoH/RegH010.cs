/*
 * Holds one H010 line as strings; VL_ITEM is stored as given and nothing here computes it from QTD
 * and VL_UNIT, so the caller keeps them consistent.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.BlocoH
{
    /// <summary>
    /// SPED Fiscal record H010, with the fixed code in REG.
    /// </summary>
    public class RegH010
    {
        /// <summary>
        /// Fixed code.
        /// </summary>
        public string REG { get { return "H010"; } }
        public string COD_ITEM { get; set; }
        public string UNID { get; set; }
        public string QTD { get; set; }
        public string VL_UNIT { get; set; }
        public string VL_ITEM { get; set; }
        public string IND_PROP { get; set; }
        public string COD_PART { get; set; }
        public string TXT_COMPL { get; set; }
        public string COD_CTA { get; set; }
        public string VL_ITEM_IR { get; set; }
    }
}
