/*
 * Fixed REG "1020" with NUM_PROC, IND_NAT_ACAO and DT_DEC_ADM, all settable strings.
 */
namespace EvveTia.Classes.SpedContrib.Registros.Bloco1
{
    public class Reg1020
    {
        public string REG { get { return "1020"; } }
        public string NUM_PROC { get; set; }
        public string IND_NAT_ACAO { get; set; }
        public string DT_DEC_ADM { get; set; }
    }
}
