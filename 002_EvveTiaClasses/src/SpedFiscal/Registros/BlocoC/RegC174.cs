/*
 * Data holder for record "C174", with IND_ARM, NUM_ARM and DESCR_COMPL as strings.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.BlocoC
{
    public class RegC174
    {
        public string REG { get; } = "C174";
        public string IND_ARM { get; set; }
        public string NUM_ARM { get; set; }
        public string DESCR_COMPL { get; set; }
    }
}
