/*
 * Holds a 1710 record: a fixed REG code with NUM_DOC_INI and NUM_DOC_FIN strings.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.Bloco1
{
    public class Reg1710
    {
        public string REG { get { return "1710"; } }
        public string NUM_DOC_INI { get; set; }
        public string NUM_DOC_FIN { get; set; }
    }
}
