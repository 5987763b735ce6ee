/*
 * Holds a 1370 record: a fixed REG code with NUM_BICO, COD_ITEM and NUM_TANQUE strings.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.Bloco1
{
    public class Reg1370
    {
        public string REG { get { return "1370"; } }
        public string NUM_BICO { get; set; }
        public string COD_ITEM { get; set; }
        public string NUM_TANQUE { get; set; }        
    }
}
