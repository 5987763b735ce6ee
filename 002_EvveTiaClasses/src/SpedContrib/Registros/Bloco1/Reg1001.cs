/*
 * Same shape as Reg0001, with REG fixed to "1001" and one settable IND_MOV.
 */
namespace EvveTia.Classes.SpedContrib.Registros.Bloco1
{
    public class Reg1001
    {
        public string REG { get { return "1001"; } }
        public string IND_MOV { get; set; }
    }
}
