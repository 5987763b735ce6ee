/*
 * Holds REG "1610" and ten strings in Reg1210's order, with COFINS names for the tax fields.
 */
namespace EvveTia.Classes.SpedContrib.Registros.Bloco1
{
    public class Reg1610
    {
        public string REG { get { return "1610"; } }
        public string CNPJ { get; set; }
        public string CST_COFINS { get; set; }
        public string COD_PART { get; set; }
        public string DT_OPER { get; set; }
        public string VL_OPER { get; set; }
        public string VL_BC_COFINS { get; set; }
        public string ALIQ_COFINS { get; set; }
        /// <summary>
        /// VL_COFINS is assigned directly, not calculated from VL_BC_COFINS and ALIQ_COFINS.
        /// </summary>
        public string VL_COFINS { get; set; }
        public string COD_CTA { get; set; }
        public string DESC_COMPL { get; set; }
    }
}
