// # Data       Observações
// - ---------- -------------------------------------------------------
// 1 2021-06-24 Geração inicial
//

namespace EvveTia.Classes.SpedFiscal.Registros.BlocoE
{
    /// <summary>
    /// Holds IND_APUR and two date strings for an E500 record.
    /// </summary>
    public class RegE500
    {
        public string REG { get => "E500"; }
        
        /// <summary>
        /// IND_APUR accepts any string; no allowed values are enforced.
        /// </summary>
        public string IND_APUR { get; set; }
        public string DT_INI { get; set; }
        public string DT_FIN { get; set; }
    }
}
