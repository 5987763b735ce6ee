/*
 * Holds a 1926 record of nine settable strings. DT_VCTO and MES_REF are plain text, and the run
 * from NUM_PROC to TXT_COMPL matches the fields of Reg1922.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.Bloco1
{
    public class Reg1926
    {
        public string REG { get { return "1926"; } }
        public string COD_OR { get; set; }
        public string VL_OR { get; set; }
        public string DT_VCTO { get; set; }
        public string COD_REC { get; set; }
        public string NUM_PROC { get; set; }
        public string IND_PROC { get; set; }
        public string PROC { get; set; }
        public string TXT_COMPL { get; set; }
        public string MES_REF { get; set; }
    }
}
