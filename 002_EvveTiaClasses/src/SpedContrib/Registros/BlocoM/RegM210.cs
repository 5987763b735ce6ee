/*
 * Holds an M210 record as fifteen settable strings and a constant REG. Intermediate and final
 * values such as VL_BC_CONT_AJUS, VL_CONT_APUR and VL_CONT_PER are stored independently and are
 * not computed here.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoM
{
    public class RegM210
    {
        /// <summary>
        /// This expression-bodied getter behaves like the block-bodied REG getters elsewhere,
        /// returning a constant.
        /// </summary>
        public string REG { get => "M210"; }
        public string COD_CONT { get; set; }
        public string VL_REC_BRT { get; set; }
        public string VL_BC_CONT { get; set; }
        public string VL_AJUS_ACRES_BC_PIS { get; set; }
        public string VL_AJUS_REDUC_BC_PIS { get; set; }
        public string VL_BC_CONT_AJUS { get; set; }
        public string ALIQ_PIS { get; set; }
        public string QUANT_BC_PIS { get; set; }
        public string ALIQ_PIS_QUANT { get; set; }
        public string VL_CONT_APUR { get; set; }
        public string VL_AJUS_ACRES { get; set; }
        public string VL_AJUS_REDUC { get; set; }
        public string VL_CONT_DIFER { get; set; }
        public string VL_CONT_DIFER_ANT { get; set; }
        public string VL_CONT_PER { get; set; }
    }
}
