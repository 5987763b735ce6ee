/*
 * Holds one record: a fixed REG code "0001" plus a settable IND_MOV string.
 */
namespace EvveTia.Classes.SpedContrib.Registros.Bloco0
{
    public class Reg0001
    {
        public string REG { get { return "0001"; } }
        public string IND_MOV { get; set; }
    }
}
