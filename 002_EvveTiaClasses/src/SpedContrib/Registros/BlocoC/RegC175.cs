/*
 * Holds an operations line keyed by CFOP as strings beside the fixed code, with rate and quantity
 * fields for PIS and COFINS and nothing computed.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoC
{
    /// <summary>
    /// SPED Contribuições record C175, with the fixed code in REG.
    /// </summary>
    public class RegC175
    {
        public string REG { get { return "C175"; } }
        public string CFOP { get; set; }
        public string VL_OPR { get; set; }
        public string VL_DESC { get; set; }
        public string VL_BC_PIS { get; set; }
        public string ALIQ_PIS { get; set; }
        public string QUANT_BC_PIS { get; set; }
        public string CST_COFINS { get; set; }
        public string VL_BC_COFINS { get; set; }
        public string ALIQ_COFINS { get; set; }
        public string QUANT_BC_COFINS { get; set; }
        public string COD_CTA { get; set; }
        public string INFO_COMPL { get; set; }
        /// <summary>
        /// As text, a CST taken from EnumCstPisCofins needs padding: Cst04 cast to int is 4,
        /// formatted "04" with ToString("00").
        /// </summary>
        public string CST_PIS { get; set; }
        public string ALIQ_PIS_QUANT { get; set; }
        public string VL_PIS { get; set; }
        public string ALIQ_COFINS_QUANT { get; set; }
        public string VL_COFINS { get; set; }
    }
}
