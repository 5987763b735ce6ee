// # Data       Observações
// - ---------- -------------------------------------------------------
// 1 2021-08-05 Geração inicial
//

namespace EvveTia.Classes.SpedFiscal.Registros.BlocoD
{
    /// <summary>
    /// Data holder for a D300 record: nineteen settable strings and the fixed REG. Each is null
    /// until assigned, and none is parsed, trimmed or validated.
    /// </summary>
    public class RegD300
    {
        public string REG { get => "D300"; }

        public string COD_MOD { get; set; }
        public string SER { get; set; }
        public string SUB { get; set; }
        /// <summary>
        /// NUM_DOC_INI and NUM_DOC_FIN are separate strings. The class does not compare them, so
        /// any ordering between them is up to the code that fills them.
        /// </summary>
        public string NUM_DOC_INI { get; set; }
        public string NUM_DOC_FIN { get; set; }
        public string CST_ICMS { get; set; }
        public string CFOP { get; set; }
        public string ALIQ_ICMS { get; set; }
        /// <summary>
        /// DT_DOC is text with no imposed date format.
        /// </summary>
        public string DT_DOC { get; set; }
        /// <summary>
        /// The amounts from VL_OPR to VL_RED_BC are strings, so any sum or rounding must happen
        /// before assignment.
        /// </summary>
        public string VL_OPR { get; set; }
        public string VL_DESC { get; set; }
        public string VL_SERV { get; set; }
        public string VL_SEG { get; set; }
        public string VL_OUT { get; set; }
        public string VL_BC_ICMS { get; set; }
        public string VL_ICMS { get; set; }
        public string VL_RED_BC { get; set; }
        public string COD_OBS { get; set; }
        public string COD_CTA { get; set; }
    }
}
