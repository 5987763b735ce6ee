/*
 * IND_MOV record whose REG is fixed to "9001", with nothing else.
 */
namespace EvveTia.Classes.SpedContrib.Registros.Bloco9
{
    public class Reg9001
    {
        public string REG { get { return "9001"; } }
        public string IND_MOV { get; set; }
    }
}
