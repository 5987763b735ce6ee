/*
 * Holds record D300 as strings, with REG always reading "D300". Unlike the item records, one
 * instance carries both the PIS and the COFINS fields, alongside a document range, CFOP, DT_REF
 * and document amounts.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoD {
    public class RegD300 {
        public string REG => "D300";
        public string COD_MOD { get; set; }
        public string SER { get; set; }
        public string SUB { get; set; }
        /// <summary>
        /// NUM_DOC_INI and NUM_DOC_FIN are independent strings, so this class does not compare them
        /// or check their format.
        /// </summary>
        public string NUM_DOC_INI { get; set; }
        public string NUM_DOC_FIN { get; set; }
        public string CFOP { get; set; }
        public string DT_REF { get; set; }
        public string VL_DOC { get; set; }
        public string VL_DESC { get; set; }
        public string CST_PIS { get; set; }
        public string VL_BC_PIS { get; set; }
        public string ALIQ_PIS { get; set; }
        public string VL_PIS { get; set; }
        public string CST_COFINS { get; set; }
        public string VL_BC_COFINS { get; set; }
        public string ALIQ_COFINS { get; set; }
        public string VL_COFINS { get; set; }
        public string COD_CTA { get; set; }
    }
}
