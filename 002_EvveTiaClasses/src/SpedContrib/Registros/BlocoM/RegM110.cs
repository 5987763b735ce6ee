/*
 * Holds an M110 record. REG is fixed, and the six settable string fields from IND_AJ through
 * DT_REF carry no validation.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoM
{
    public class RegM110
    {
        public string REG { get { return "M110"; } }
        public string IND_AJ { get; set; }
        public string VL_AJ { get; set; }
        public string COD_AJ { get; set; }
        public string NUM_DOC { get; set; }
        public string DESCR_AJ { get; set; }
        public string DT_REF { get; set; }
    }
}
