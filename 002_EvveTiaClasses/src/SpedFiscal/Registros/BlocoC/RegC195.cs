/*
 * Data holder for record "C195", with COD_OBS and TXT_COMPL as strings.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.BlocoC
{
    public class RegC195
    {
        public string REG { get; } = "C195";
        public string COD_OBS { get; set; }
        public string TXT_COMPL { get; set; }
    }
}
