/*
 * Data holder for record "9001", with a fixed REG and a caller-set IND_MOV string.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.Bloco9
{
    public class Reg9001
    {
        public string REG { get { return "9001"; } }
        public string IND_MOV { get; set; }
    }
}
