// # Data       Observações
// - ---------- -------------------------------------------------------
// 1 2021-06-24 Geração inicial
//

namespace EvveTia.Classes.SpedFiscal.Registros.BlocoE
{
    /// <summary>
    /// Holds three strings for an E115 record beside the fixed REG.
    /// </summary>
    public class RegE115
    {
        public string REG { get => "E115"; }
        
        public string COD_INF_ADIC { get; set; }
        /// <summary>
        /// VL_INF_ADIC is kept as text exactly as assigned.
        /// </summary>
        public string VL_INF_ADIC { get; set; }
        public string DESCR_COMPL_AJ { get; set; }
    }
}
