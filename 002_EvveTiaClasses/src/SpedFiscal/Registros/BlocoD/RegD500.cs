// # Data       Observações
// - ---------- -------------------------------------------------------
// 1 2021-08-05 Geração inicial
//

namespace EvveTia.Classes.SpedFiscal.Registros.BlocoD
{
    /// <summary>
    /// Data holder for a D500 record: twenty-three settable strings and the fixed REG. It has no
    /// constructor logic or methods, so each value is null until the caller assigns it, and nothing
    /// is parsed, trimmed or cross-checked.
    /// </summary>
    public class RegD500
    {
        public string REG { get => "D500"; }

        /// <summary>
        /// IND_OPER and IND_EMIT accept any string; no allowed set of values is enforced.
        /// </summary>
        public string IND_OPER { get; set; }
        public string IND_EMIT { get; set; }
        /// <summary>
        /// COD_PART is a plain string and is not looked up or verified here.
        /// </summary>
        public string COD_PART { get; set; }
        public string COD_MOD { get; set; }
        public string COD_SIT { get; set; }
        public string SER { get; set; }
        public string SUB { get; set; }
        public string NUM_DOC { get; set; }
        /// <summary>
        /// DT_DOC and DT_A_P are text, so dates must be formatted before assignment.
        /// </summary>
        public string DT_DOC { get; set; }
        public string DT_A_P { get; set; }
        /// <summary>
        /// From VL_DOC on, the amounts are strings and none is computed from the others.
        /// </summary>
        public string VL_DOC { get; set; }
        public string VL_DESC { get; set; }
        public string VL_SERV { get; set; }
        public string VL_SERV_NT { get; set; }
        public string VL_TERC { get; set; }
        public string VL_DA { get; set; }
        public string VL_BC_ICMS { get; set; }
        public string VL_ICMS { get; set; }
        public string COD_INF { get; set; }
        public string VL_PIS { get; set; }
        public string VL_COFINS { get; set; }
        public string COD_CTA { get; set; }
        /// <summary>
        /// TP_ASSINANTE is a free string like the rest.
        /// </summary>
        public string TP_ASSINANTE { get; set; }
    }
}
