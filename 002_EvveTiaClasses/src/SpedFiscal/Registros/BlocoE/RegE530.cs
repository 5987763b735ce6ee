// # Data       Observações
// - ---------- -------------------------------------------------------
// 1 2021-06-24 Geração inicial
//

namespace EvveTia.Classes.SpedFiscal.Registros.BlocoE
{
    /// <summary>
    /// Holds six strings for an E530 record beside the fixed REG, with no checks.
    /// </summary>
    public class RegE530
    {
        public string REG { get => "E530"; }
        
        /// <summary>
        /// IND_AJ and, below, IND_DOC accept any string.
        /// </summary>
        public string IND_AJ { get; set; }
        public string VL_AJ { get; set; }
        public string COD_AJ { get; set; }
        /// <summary>
        /// NUM_DOC and DESCR_AJ are free text.
        /// </summary>
        public string IND_DOC { get; set; }
        public string NUM_DOC { get; set; }
        public string DESCR_AJ { get; set; }
    }
}
