// # Data       Observações
// - ---------- -------------------------------------------------------
// 1 2021-08-05 Geração inicial
//

namespace EvveTia.Classes.SpedFiscal.Registros.BlocoD
{
    /// <summary>
    /// Holds six strings for a D355 record beside the fixed REG. No field is checked or converted.
    /// </summary>
    public class RegD355
    {
        public string REG { get => "D355"; }
        
        public string DT_DOC { get; set; }
        /// <summary>
        /// CRO, CRZ and NUM_COO_FIN are strings, so leading zeros the caller supplies are
        /// preserved.
        /// </summary>
        public string CRO { get; set; }
        public string CRZ { get; set; }
        public string NUM_COO_FIN { get; set; }
        public string GT_FIN { get; set; }
        public string VL_BRT { get; set; }
    }
}
