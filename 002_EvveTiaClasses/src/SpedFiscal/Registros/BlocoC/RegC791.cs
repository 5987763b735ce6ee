/*
 * Data holder for record "C791": UF, VL_BC_ICMS_ST and VL_ICMS_ST are stored as given.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.BlocoC
{
    public class RegC791
    {
        public string REG { get; } = "C791";
        public string UF { get; set; }
        public string VL_BC_ICMS_ST { get; set; }
        public string VL_ICMS_ST { get; set; }
    }
}
