/*
 * Fixed REG "C111" holding NUM_PROC and IND_PROC as unchecked strings.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoC
{
    public class RegC111
    {
        public string REG { get { return "C111"; } }
        public string NUM_PROC { get; set; }
        public string IND_PROC { get; set; }
    }
}
