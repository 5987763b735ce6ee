// # Data       Observações
// - ---------- -------------------------------------------------------
// 1 2021-08-05 Geração inicial
//

namespace EvveTia.Classes.SpedFiscal.Registros.BlocoD
{
    /// <summary>
    /// Data holder with no constructor logic; create it with an object initializer and set IND_MOV.
    /// </summary>
    public class RegD001
    {
        /// <summary>
        /// Getter-only, so every instance reports D001 and it cannot be assigned.
        /// </summary>
        public string REG { get => "D001"; }
        
        /// <summary>
        /// Kept exactly as given and null until set.
        /// </summary>
        public string IND_MOV { get; set; }
    }
}
