/*
 * Holds a 1210 record: a fixed REG code with TIPO_UTIL, NR_DOC and VL_CRED_UTIL strings.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.Bloco1
{
    public class Reg1210
    {
        public string REG { get { return "1210"; } }
        public string TIPO_UTIL { get; set; }
        public string NR_DOC { get; set; }
        public string VL_CRED_UTIL { get; set; }
    }
}
