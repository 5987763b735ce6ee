// # Data       Observações
// - ---------- -------------------------------------------------------
// 1 2021-06-24 Geração inicial
//

namespace EvveTia.Classes.SpedFiscal.Registros.BlocoE
{
    /// <summary>
    /// Holds seven IPI balance strings for an E520 record beside the fixed REG.
    /// </summary>
    public class RegE520
    {
        public string REG { get => "E520"; }
        
        /// <summary>
        /// None of these balances is calculated from the others here, so the caller supplies each
        /// one already computed.
        /// </summary>
        public string VL_SD_ANT_IPI { get; set; }
        public string VL_DEB_IPI { get; set; }
        public string VL_CRED_IPI { get; set; }
        public string VL_OD_IPI { get; set; }
        public string VL_OC_IPI { get; set; }
        public string VL_SC_IPI { get; set; }
        public string VL_SD_IPI { get; set; }
    }
}
