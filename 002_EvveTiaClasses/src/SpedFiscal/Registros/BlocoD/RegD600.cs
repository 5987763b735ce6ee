// # Data       Observações
// - ---------- -------------------------------------------------------
// 1 2021-08-05 Geração inicial
//

namespace EvveTia.Classes.SpedFiscal.Registros.BlocoD
{
    /// <summary>
    /// Data holder for a D600 record: seventeen settable strings and the fixed REG. None is parsed
    /// or validated.
    /// </summary>
    public class RegD600
    {
        public string REG { get => "D600"; }
        
        public string COD_MOD { get; set; }
        public string COD_MUN { get; set; }
        public string SER { get; set; }
        public string SUB { get; set; }
        public string COD_CONS { get; set; }
        /// <summary>
        /// QTD_CONS is a string, so counts arrive already converted to text.
        /// </summary>
        public string QTD_CONS { get; set; }
        /// <summary>
        /// DT_DOC has no date format enforced.
        /// </summary>
        public string DT_DOC { get; set; }
        /// <summary>
        /// The amounts down to VL_COFINS are independent strings; totals are not derived here.
        /// </summary>
        public string VL_DOC { get; set; }
        public string VL_DESC { get; set; }
        public string VL_SERV { get; set; }
        public string VL_SERV_NT { get; set; }
        public string VL_TERC { get; set; }
        public string VL_DA { get; set; }
        public string VL_BC_ICMS { get; set; }
        public string VL_ICMS { get; set; }
        public string VL_PIS { get; set; }
        public string VL_COFINS { get; set; }
    }
}
