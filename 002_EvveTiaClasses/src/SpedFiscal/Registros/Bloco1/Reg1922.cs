/*
 * Holds a 1922 record of five settable strings. NUM_PROC, IND_PROC, PROC and TXT_COMPL appear
 * under the same names in Reg1926.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.Bloco1
{
    public class Reg1922
    {
        public string REG { get { return "1922"; } }
        public string NUM_DA { get; set; }
        public string NUM_PROC { get; set; }
        public string IND_PROC { get; set; }
        public string PROC { get; set; }
        public string TXT_COMPL { get; set; }
    }
}
