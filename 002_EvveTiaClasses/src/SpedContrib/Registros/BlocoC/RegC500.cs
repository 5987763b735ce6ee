/*
 * Holds one C500 document record as strings; dates and amounts are kept as text too, so this class
 * fixes no date or decimal format and callers must render them before assigning.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoC
{
    /// <summary>
    /// SPED Contribuições record C500, with the fixed code in REG.
    /// </summary>
    public class RegC500
    {
        /// <summary>
        /// Fixed code with no setter.
        /// </summary>
        public string REG { get { return "C500"; } }
        public string COD_PART { get; set; }
        public string COD_MOD { get; set; }
        public string COD_SIT { get; set; }
        public string SER { get; set; }
        public string SUB { get; set; }
        public string NUM_DOC { get; set; }
        public string DT_DOC { get; set; }
        public string DT_ENT { get; set; }
        public string VL_DOC { get; set; }
        public string VL_ICMS { get; set; }
        public string COD_INF { get; set; }
        public string VL_PIS { get; set; }
        public string VL_COFINS { get; set; }
    }
}
