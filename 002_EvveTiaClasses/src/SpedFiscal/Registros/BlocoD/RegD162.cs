// # Data       Observações
// - ---------- -------------------------------------------------------
// 1 2021-08-05 Geração inicial
//

namespace EvveTia.Classes.SpedFiscal.Registros.BlocoD
{
    /// <summary>
    /// Data holder for a D162 record: nine settable strings and the fixed REG, with no checks of
    /// its own.
    /// </summary>
    public class RegD162
    {
        public string REG { get => "D162"; }

        public string COD_MOD { get; set; }
        public string SER { get; set; }
        public string NUM_DOC { get; set; }
        /// <summary>
        /// DT_DOC is a string, so the date must already be in its final text form when assigned.
        /// </summary>
        public string DT_DOC { get; set; }
        public string VL_DOC { get; set; }
        public string VL_MERC { get; set; }
        /// <summary>
        /// QTD_VOL, PESO_BRT and PESO_LIQ are text too; no arithmetic or rounding happens here.
        /// </summary>
        public string QTD_VOL { get; set; }
        public string PESO_BRT { get; set; }
        public string PESO_LIQ { get; set; }
    }
}
