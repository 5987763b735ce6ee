/*
 * Minimal record: REG is constant "0206" and COD_COMB is a settable string.
 */
namespace EvveTia.Classes.SpedContrib.Registros.Bloco0
{
    public class Reg0206
    {
        public string REG { get { return "0206"; } }
        public string COD_COMB { get; set; }
    }
}
