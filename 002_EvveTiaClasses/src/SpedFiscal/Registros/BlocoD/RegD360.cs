// # Data       Observações
// - ---------- -------------------------------------------------------
// 1 2021-08-05 Geração inicial
//

namespace EvveTia.Classes.SpedFiscal.Registros.BlocoD
{
    /// <summary>
    /// Holds VL_PIS and VL_COFINS for a D360 record, each as unformatted text.
    /// </summary>
    public class RegD360
    {
        public string REG { get => "D360"; }

        /// <summary>
        /// Null until set; no default amount is supplied.
        /// </summary>
        public string VL_PIS { get; set; }
        public string VL_COFINS { get; set; }
    }
}
