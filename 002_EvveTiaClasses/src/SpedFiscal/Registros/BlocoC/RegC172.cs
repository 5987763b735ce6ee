/*
 * Data holder for record "C172": VL_BC_ISSQN, ALIQ_ISSQN and VL_ISSQN are strings that are not
 * checked against each other here.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.BlocoC
{
    public class RegC172
    {
        public string REG { get; } = "C172";
        public string VL_BC_ISSQN { get; set; }
        public string ALIQ_ISSQN { get; set; }
        public string VL_ISSQN { get; set; }
    }
}
