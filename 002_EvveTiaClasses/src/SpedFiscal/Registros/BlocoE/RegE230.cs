// # Data       Observações
// - ---------- -------------------------------------------------------
// 1 2021-06-24 Geração inicial
//

namespace EvveTia.Classes.SpedFiscal.Registros.BlocoE
{
    /// <summary>
    /// Same property set as RegE112 apart from REG. Edits to one must be repeated in the other.
    /// </summary>
    public class RegE230
    {
        public string REG { get => "E230"; }
        
        public string NUM_DA { get; set; }
        public string NUM_PROC { get; set; }
        public string IND_PROC { get; set; }
        public string PROC { get; set; }
        public string TXT_COMPL { get; set; }
    }
}
