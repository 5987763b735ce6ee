/*
 * Holds a 1360 record: a fixed REG code with NUM_LACRE and DT_APLICACAO, both strings.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.Bloco1
{
    public class Reg1360
    {
        public string REG { get { return "1360"; } }
        public string NUM_LACRE { get; set; }
        public string DT_APLICACAO { get; set; }        
    }
}
