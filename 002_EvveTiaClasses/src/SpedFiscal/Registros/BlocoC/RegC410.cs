/*
 * Data holder for record "C410", with VL_PIS and VL_COFINS as strings.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.BlocoC
{
    public class RegC410
    {
        public string REG { get; } = "C410";
        public string VL_PIS { get; set; }
        public string VL_COFINS { get; set; }
    }
}
