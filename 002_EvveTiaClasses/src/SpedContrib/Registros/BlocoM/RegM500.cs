/*
 * Holds an M500 record as fourteen strings plus a fixed REG, laid out like M100 with COFINS names.
 * One name differs: the field in M100's VL_CRED_DIF position is VL_CRED_DIFER here, so code that
 * maps both classes by property name meets two spellings.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoM
{
    public class RegM500
    {
        public string REG { get { return "M500"; } }
        public string COD_CRED { get; set; }
        public string IND_CRED_ORI { get; set; }
        public string VL_BC_COFINS { get; set; }
        public string ALIQ_COFINS { get; set; }
        public string QUANT_BC_COFINS { get; set; }
        public string ALIQ_COFINS_QUANT { get; set; }
        public string VL_CRED { get; set; }
        public string VL_AJUS_ACRES { get; set; }
        public string VL_AJUS_REDUC { get; set; }
        public string VL_CRED_DIFER { get; set; }
        public string VL_CRED_DISP { get; set; }
        public string IND_DESC_CRED { get; set; }
        public string VL_CRED_DESC { get; set; }
        public string SLD_CRED { get; set; }
    }
}
