/*
 * Fixed REG "D609" holding NUM_PROC and IND_PROC, the same pair as RegA111.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoD
{
    public class RegD609
    {
        public string REG { get { return "D609"; } }
        public string NUM_PROC { get; set; }
        public string IND_PROC { get; set; }
    }
}
