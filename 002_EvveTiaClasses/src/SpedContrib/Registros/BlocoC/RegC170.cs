/*
 * Holds one item line of a document as strings beside the fixed code, covering ICMS, IPI, PIS and
 * COFINS by rate and by quantity; no field is derived from another, so a base times a rate is
 * never checked against its value.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoC
{
    /// <summary>
    /// SPED Contribuições record C170, with the fixed code in REG.
    /// </summary>
    public class RegC170
    {
        public string REG { get { return "C170"; } }
        /// <summary>
        /// Item numbers are text, so a string sort puts "10" before "2".
        /// </summary>
        public string NUM_ITEM { get; set; }
        public string COD_ITEM { get; set; }
        public string IND_MOV { get; set; }
        public string CST_ICMS { get; set; }
        public string VL_ICMS_ST { get; set; }
        public string IND_APUR { get; set; }
        public string COD_ENQ { get; set; }
        public string VL_BC_IPI { get; set; }
        public string VL_IPI { get; set; }
        /// <summary>
        /// The CST is text, not EnumCstPisCofins: (int)EnumCstPisCofins.Cst01 gives 1, so producing
        /// "01" needs a format such as ToString("00").
        /// </summary>
        public string CST_PIS { get; set; }
        public string QUANT_BC_PIS { get; set; }
        public string ALIQ_PIS_QUANT { get; set; }
        public string VL_PIS { get; set; }
        public string ALIQ_COFINS_QUANT { get; set; }
        public string VL_COFINS { get; set; }
        public string DESCR_COMPL { get; set; }
        public string QTD { get; set; }
        public string UNID { get; set; }
        public string VL_ITEM { get; set; }
        public string VL_DESC { get; set; }
        public string CFOP { get; set; }
        public string COD_NAT { get; set; }
        public string VL_BC_ICMS { get; set; }
        public string ALIQ_ICMS { get; set; }
        public string VL_ICMS { get; set; }
        public string VL_BC_ICMS_ST { get; set; }
        public string ALIQ_ST { get; set; }
        public string CST_IPI { get; set; }
        public string ALIQ_IPI { get; set; }
        public string VL_BC_PIS { get; set; }
        public string ALIQ_PIS { get; set; }
        public string CST_COFINS { get; set; }
        public string VL_BC_COFINS { get; set; }
        public string ALIQ_COFINS { get; set; }
        public string QUANT_BC_COFINS { get; set; }
        public string COD_CTA { get; set; }
    }
}
