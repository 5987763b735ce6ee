/*
 * Holds one M100 record as fourteen settable strings beside the constant REG. Values such as
 * VL_CRED, VL_CRED_DISP and SLD_CRED are independent properties, and this class computes nothing.
 * Any relation among them must be kept by the code that fills the object.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoM
{
    public class RegM100
    {
        public string REG { get { return "M100"; } }
        public string COD_CRED { get; set; }
        public string IND_CRED_ORI { get; set; }
        public string VL_BC_PIS { get; set; }
        public string ALIQ_PIS { get; set; }
        public string QUANT_BC_PIS { get; set; }
        public string ALIQ_PIS_QUANT { get; set; }
        public string VL_CRED { get; set; }
        public string VL_AJUS_ACRES { get; set; }
        public string VL_AJUS_REDUC { get; set; }
        public string VL_CRED_DIF { get; set; }
        public string VL_CRED_DISP { get; set; }
        public string IND_DESC_CRED { get; set; }
        public string VL_CRED_DESC { get; set; }
        public string SLD_CRED { get; set; }
    }
}
