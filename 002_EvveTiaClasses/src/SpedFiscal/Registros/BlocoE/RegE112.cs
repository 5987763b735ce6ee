// # Data       Observações
// - ---------- -------------------------------------------------------
// 1 2021-06-24 Geração inicial
//

namespace EvveTia.Classes.SpedFiscal.Registros.BlocoE
{
    /// <summary>
    /// Same property set as RegE230 apart from REG; there is no shared base type.
    /// </summary>
    public class RegE112
    {
        public string REG { get => "E112"; }
        
        public string NUM_DA { get; set; }
        public string NUM_PROC { get; set; }
        /// <summary>
        /// IND_PROC accepts any string; PROC and TXT_COMPL are free text.
        /// </summary>
        public string IND_PROC { get; set; }
        public string PROC { get; set; }
        public string TXT_COMPL { get; set; }
    }
}
