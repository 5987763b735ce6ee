// # Data       Observações
// - ---------- -------------------------------------------------------
// 1 2021-06-24 Geração inicial
//

namespace EvveTia.Classes.SpedFiscal.Registros.BlocoE
{
    /// <summary>
    /// Same property set as RegE220, differing only in REG. Both are separate classes, so edits
    /// must be repeated in each.
    /// </summary>
    public class RegE111
    {
        public string REG { get => "E111"; }
        
        public string COD_AJ_APUR { get; set; }
        public string DESCR_COMPL_AJ { get; set; }
        /// <summary>
        /// VL_AJ_APUR is text and is not parsed.
        /// </summary>
        public string VL_AJ_APUR { get; set; }
    }
}
