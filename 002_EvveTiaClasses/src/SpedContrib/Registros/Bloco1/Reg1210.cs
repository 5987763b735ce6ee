/*
 * Holds REG "1210" and ten strings, CNPJ first. Reg1610 uses the same order, with COFINS names for
 * the tax fields.
 */
namespace EvveTia.Classes.SpedContrib.Registros.Bloco1
{
    public class Reg1210
    {
        public string REG { get { return "1210"; } }
        public string CNPJ { get; set; }
        public string CST_PIS { get; set; }
        public string COD_PART { get; set; }
        public string DT_OPER { get; set; }
        public string VL_OPER { get; set; }
        public string VL_BC_PIS { get; set; }
        public string ALIQ_PIS { get; set; }
        /// <summary>
        /// VL_PIS is stored as given, not computed from VL_BC_PIS and ALIQ_PIS.
        /// </summary>
        public string VL_PIS { get; set; }
        public string COD_CTA { get; set; }
        public string DESC_COMPL { get; set; }
    }
}
