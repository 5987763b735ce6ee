// # Data       Observações
// - ---------- -------------------------------------------------------
// 1 2021-06-24 Geração inicial
//

namespace EvveTia.Classes.SpedFiscal.Registros.BlocoE
{
    /// <summary>
    /// Data holder for an E210 record: fourteen settable strings and the fixed REG, with no
    /// behaviour of its own.
    /// </summary>
    public class RegE210
    {
        public string REG { get => "E210"; }
        
        /// <summary>
        /// IND_MOV_ST accepts any string.
        /// </summary>
        public string IND_MOV_ST { get; set; }
        /// <summary>
        /// The balances and amounts from here down are independent strings. No balance is computed
        /// from the others, so the caller supplies every value already calculated and formatted.
        /// </summary>
        public string VL_SLD_CRED_ANT_ST { get; set; }
        public string VL_DEVOL_ST { get; set; }
        public string VL_RESSARC_ST { get; set; }
        public string VL_OUT_CRED_ST { get; set; }
        public string VL_AJ_CREDITOS_ST { get; set; }
        public string VL_RETENCAO_ST { get; set; }
        public string VL_OUT_DEB_ST { get; set; }
        public string VL_AJ_DEBITOS_ST { get; set; }
        public string VL_SLD_DEV_ANT_ST { get; set; }
        public string VL_DEDUCOES_ST { get; set; }
        public string VL_ICMS_RECOL_ST { get; set; }
        public string VL_SLD_CRED_ST_TRAN { get; set; }
        /// <summary>
        /// DEB_ESP_ST is text like the rest.
        /// </summary>
        public string DEB_ESP_ST { get; set; }

    }
}
