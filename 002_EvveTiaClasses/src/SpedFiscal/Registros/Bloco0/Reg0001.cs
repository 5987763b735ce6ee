/*
 * Holds one 0001 record: a fixed REG code and a settable IND_MOV string.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.Bloco0
{
    public class Reg0001
    {
        public string REG { get { return "0001"; } }
        public string IND_MOV { get; set; }       
    }
}
