/*
 * Holds a 0015 record: a fixed REG code plus settable UF_ST and IE_ST strings.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.Bloco0
{
    public class Reg0015
    {
        public string REG { get { return "0015"; } }
        public string UF_ST { get; set; }      
        public string IE_ST { get; set; }      
    }
}
