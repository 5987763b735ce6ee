// # Data       Observações
// - ---------- -------------------------------------------------------
// 1 2021-06-24 Geração inicial
//

namespace EvveTia.Classes.SpedFiscal.Registros.BlocoE
{
    /// <summary>
    /// Holds the fixed REG E990 and one QTD_LIN_E string.
    /// </summary>
    public class RegE990
    {
        public string REG { get => "E990"; }
        
        /// <summary>
        /// Null until set; the count must be converted to text by the caller.
        /// </summary>
        public string QTD_LIN_E { get; set; }
    }
}
