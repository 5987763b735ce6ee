// # Data       Observações
// - ---------- -------------------------------------------------------
// 1 2021-08-05 Geração inicial
//

namespace EvveTia.Classes.SpedFiscal.Registros.BlocoD
{
    /// <summary>
    /// Data holder for a D410 record: fourteen settable strings and the fixed REG. Its fields
    /// overlap with RegD300, but the two classes are unrelated types.
    /// </summary>
    public class RegD410
    {
        public string REG { get => "D410"; }

        public string COD_MOD { get; set; }
        public string SER { get; set; }
        public string SUB { get; set; }
        /// <summary>
        /// NUM_DOC_INI and NUM_DOC_FIN are independent strings with no range check between them.
        /// </summary>
        public string NUM_DOC_INI { get; set; }
        public string NUM_DOC_FIN { get; set; }
        public string DT_DOC { get; set; }
        public string CST_ICMS { get; set; }
        public string CFOP { get; set; }
        public string ALIQ_ICMS { get; set; }
        /// <summary>
        /// The amounts from VL_OPR to VL_ICMS are kept as text exactly as assigned.
        /// </summary>
        public string VL_OPR { get; set; }
        public string VL_DESC { get; set; }
        public string VL_SERV { get; set; }
        public string VL_BC_ICMS { get; set; }
        public string VL_ICMS { get; set; }
    }
}
