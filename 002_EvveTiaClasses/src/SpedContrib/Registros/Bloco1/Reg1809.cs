/*
 * Fixed REG "1809" with NUM_PROC and IND_PROC, the same pair as RegA111, RegC111 and RegD609.
 */
namespace EvveTia.Classes.SpedContrib.Registros.Bloco1
{
    public class Reg1809
    {
        public string REG { get { return "1809"; } }
        public string NUM_PROC { get; set; }
        public string IND_PROC { get; set; }
    }
}
