// # Data       Observações
// - ---------- -------------------------------------------------------
// 1 2021-08-05 Geração inicial
//

namespace EvveTia.Classes.SpedFiscal.Registros.BlocoD
{
    /// <summary>
    /// Holds the fixed REG D990 and one QTD_LIN_D string.
    /// </summary>
    public class RegD990
    {
        public string REG { get => "D990"; }
        
        /// <summary>
        /// A string, so the caller must produce the number as text.
        /// </summary>
        public string QTD_LIN_D { get; set; }
    }
}
