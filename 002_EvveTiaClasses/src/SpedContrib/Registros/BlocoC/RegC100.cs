/*
 * Holds a document header record as mutable strings beside the fixed code; nothing here computes
 * totals or checks them against the item records, so keeping them consistent is up to the code
 * that fills them.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoC
{
    /// <summary>
    /// SPED Contribuições record C100, with the fixed code in REG.
    /// </summary>
    public class RegC100
    {
        public string REG { get { return "C100"; } }
        public string IND_OPER { get; set; }
        public string IND_EMIT { get; set; }
        public string COD_PART { get; set; }
        public string COD_MOD { get; set; }
        public string COD_SIT { get; set; }
        public string SER { get; set; }
        public string NUM_DOC { get; set; }
        /// <summary>
        /// The key is stored as given, with no length or check digit test.
        /// </summary>
        public string CHV_NFE { get; set; }
        /// <summary>
        /// Dates follow whatever text format the filler uses.
        /// </summary>
        public string DT_DOC { get; set; }
        public string DT_E_S { get; set; }
        /// <summary>
        /// Amounts keep the separator and precision the filler wrote.
        /// </summary>
        public string VL_DOC { get; set; }
        public string IND_PGTO { get; set; }
        public string VL_ABAT_NT { get; set; }
        public string VL_MERC { get; set; }
        public string IND_FRT { get; set; }
        public string VL_SEG { get; set; }
        public string VL_OUT_DA { get; set; }
        public string VL_BC_ICMS { get; set; }
        public string VL_ICMS { get; set; }
        public string VL_BC_ICMS_ST { get; set; }
        public string VL_ICMS_ST { get; set; }
        public string VL_IPI { get; set; }
        public string VL_PIS { get; set; }
        public string VL_COFINS { get; set; }
        public string VL_PIS_ST { get; set; }
        public string VL_COFINS_ST { get; set; }
        public string VL_DESC { get; set; }
        public string VL_FRT { get; set; }
    }
}
