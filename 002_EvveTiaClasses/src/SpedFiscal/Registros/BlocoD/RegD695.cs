// # Data       Observações
// - ---------- -------------------------------------------------------
// 1 2021-08-05 Geração inicial
//

namespace EvveTia.Classes.SpedFiscal.Registros.BlocoD
{
    /// <summary>
    /// Holds eight strings for a D695 record beside the fixed REG code.
    /// </summary>
    public class RegD695
    {
        public string REG { get => "D695"; }

        public string COD_MOD { get; set; }
        public string SER { get; set; }
        /// <summary>
        /// NRO_ORD_INI and NRO_ORD_FIN are independent strings with no range check.
        /// </summary>
        public string NRO_ORD_INI { get; set; }
        public string NRO_ORD_FIN { get; set; }
        /// <summary>
        /// DT_DOC_INI and DT_DOC_FIN are likewise unchecked text.
        /// </summary>
        public string DT_DOC_INI { get; set; }
        public string DT_DOC_FIN { get; set; }
        public string NOM_MEST { get; set; }
        public string CHV_COD_DIG { get; set; }
    }
}
