// # Data       Observações
// - ---------- -------------------------------------------------------
// 1 2021-08-05 Geração inicial
//

namespace EvveTia.Classes.SpedFiscal.Registros.BlocoD
{
    /// <summary>
    /// Holds four strings for a D365 record beside the fixed REG code.
    /// </summary>
    public class RegD365
    {
        public string REG { get => "D365"; }

        public string COD_TOT_PAR { get; set; }
        /// <summary>
        /// VLR_ACUM_TOT is text; no numeric parsing happens here.
        /// </summary>
        public string VLR_ACUM_TOT { get; set; }
        public string NR_TOT { get; set; }
        public string DESCR_NR_TOT { get; set; }
    }
}
