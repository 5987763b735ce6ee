/*
 * Fixed REG "A111" with NUM_PROC and IND_PROC strings, null until set.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoA
{
    public class RegA111
    {
        public string REG { get { return "A111"; } }
        public string NUM_PROC { get; set; }
        public string IND_PROC { get; set; }
    }
}
