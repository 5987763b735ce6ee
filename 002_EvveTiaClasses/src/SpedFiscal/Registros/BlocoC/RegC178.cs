/*
 * Data holder for record "C178": CL_ENQ, VL_UNID and QUANT_PAD are strings that callers format.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.BlocoC
{
    public class RegC178
    {
        public string REG { get; } = "C178";
        public string CL_ENQ { get; set; }
        public string VL_UNID { get; set; }
        public string QUANT_PAD { get; set; }
    }
}
