/*
 * Holds an M230 record. CNPJ and the amount fields are plain strings, and no formatting or digit
 * checks happen in this class.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoM
{
    public class RegM230
    {
        public string REG { get { return "M230"; } }
        public string CNPJ { get; set; }
        public string VL_VEND { get; set; }
        public string VL_NAO_RECEB { get; set; }
        public string VL_CONT_DIF { get; set; }
        public string VL_CRED_DIF { get; set; }
        public string COD_CRED { get; set; }

    }
}
