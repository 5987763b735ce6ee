// # Data       Observações
// - ---------- -------------------------------------------------------
// 1 2021-08-05 Geração inicial
//

namespace EvveTia.Classes.SpedFiscal.Registros.BlocoD
{
    /// <summary>
    /// Holds eight strings for a D190 record beside the fixed REG. It has no methods, so every rule
    /// lives in the code that fills it.
    /// </summary>
    public class RegD190
    {
        public string REG { get => "D190"; }

        public string CST_ICMS { get; set; }
        public string CFOP { get; set; }
        /// <summary>
        /// ALIQ_ICMS is a string, so whatever decimal form the caller writes is kept unchanged.
        /// </summary>
        public string ALIQ_ICMS { get; set; }
        public string VL_OPR { get; set; }
        public string VL_BC_ICMS { get; set; }
        public string VL_ICMS { get; set; }
        public string VL_RED_BC { get; set; }
        public string COD_OBS { get; set; }

    }
}
