/*
 * Data holder for record "C177", with COD_SELO_IPI and QT_SELO_IPI as strings.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.BlocoC
{
    public class RegC177
    {
        public string REG { get; } = "C177";
        public string COD_SELO_IPI { get; set; }
        public string QT_SELO_IPI { get; set; }
    }
}
