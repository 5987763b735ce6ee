/*
 * Data holder for record "C110", carrying COD_INF and TXT_COMPL as plain strings.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.BlocoC
{
    public class RegC110
    {
        public string REG { get; } = "C110";
        public string COD_INF { get; set; }
        public string TXT_COMPL { get; set; }
    }
}
