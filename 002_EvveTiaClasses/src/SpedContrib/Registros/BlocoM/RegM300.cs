/*
 * Holds an M300 record. PER_APUR and DT_RECEB are also strings, so period and date formats are
 * whatever the caller assigns; nothing is parsed or checked here.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoM
{
    public class RegM300
    {
        public string REG { get { return "M300"; } }
        public string COD_CONT { get; set; }
        public string VL_CONT_APUR_DIFER { get; set; }
        public string NAT_CRED_DESC { get; set; }
        public string VL_CRED_DESC_DIFER { get; set; }
        public string VL_CONT_DIFER_ANT { get; set; }
        public string PER_APUR { get; set; }
        public string DT_RECEB { get; set; }
    }
}
