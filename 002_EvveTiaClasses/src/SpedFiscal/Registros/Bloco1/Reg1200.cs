/*
 * Holds a 1200 record. CRÉD_APR has an accented name while CRED_RECEB and CRED_UTIL do not, so
 * each must be spelled exactly.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.Bloco1
{
    public class Reg1200
    {
        public string REG { get { return "1200"; } }
        public string COD_AJ_APUR { get; set; }
        public string SLD_CRED { get; set; }
        public string CRÉD_APR { get; set; }
        public string CRED_RECEB { get; set; }
        public string CRED_UTIL { get; set; }       
        public string SLD_CRED_FIM { get; set; }
    }
}
