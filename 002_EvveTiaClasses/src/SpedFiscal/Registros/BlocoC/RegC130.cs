/*
 * Data holder for record "C130": VL_SERV_NT plus base-and-amount pairs for ISSQN, IRRF and PREV,
 * all strings, with no arithmetic or checks done here.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.BlocoC
{
    public class RegC130
    {
        public string REG { get; } = "C130";
        public string VL_SERV_NT { get; set; }
        public string VL_BC_ISSQN { get; set; }
        public string VL_ISSQN { get; set; }
        public string VL_BC_IRRF { get; set; }
        public string VL_IRRF { get; set; }
        public string VL_BC_PREV { get; set; }
        public string VL_PREV { get; set; }
    }
}
