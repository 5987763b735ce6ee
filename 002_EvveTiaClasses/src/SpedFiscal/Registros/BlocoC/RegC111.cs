/*
 * Data holder for record "C111", with NUM_PROC and IND_PROC kept as strings.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.BlocoC
{
    public class RegC111
    {
        public string REG { get; } = "C111";
        public string NUM_PROC { get; set; }
        public string IND_PROC { get; set; }
    }
}
