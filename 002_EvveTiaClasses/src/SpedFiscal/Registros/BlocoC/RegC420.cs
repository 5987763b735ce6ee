/*
 * Data holder for record "C420": COD_TOT_PAR, VLR_ACUM_TOT, NR_TOT and DESCR_NR_TOT are all plain
 * strings.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.BlocoC
{
    public class RegC420
    {
        public string REG { get; } = "C420";
        public string COD_TOT_PAR { get; set; }
        public string VLR_ACUM_TOT { get; set; }
        public string NR_TOT { get; set; }
        public string DESCR_NR_TOT { get; set; }
    }
}
