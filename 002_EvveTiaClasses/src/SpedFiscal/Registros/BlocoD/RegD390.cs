// # Data       Observações
// - ---------- -------------------------------------------------------
// 1 2021-08-05 Geração inicial
//

namespace EvveTia.Classes.SpedFiscal.Registros.BlocoD
{
    /// <summary>
    /// Data holder for a D390 record: ten settable strings and the fixed REG, with no behaviour of
    /// its own.
    /// </summary>
    public class RegD390
    {
        public string REG { get => "D390"; }
        
        public string CST_ICMS { get; set; }
        public string CFOP { get; set; }
        public string ALIQ_ICMS { get; set; }
        public string VL_OPR { get; set; }
        /// <summary>
        /// The ISSQN base, rate and value sit beside the ICMS ones as independent strings; nothing
        /// here derives one from another.
        /// </summary>
        public string VL_BC_ISSQN { get; set; }
        public string ALIQ_ISSQN { get; set; }
        public string VL_ISSQN { get; set; }
        public string VL_BC_ICMS { get; set; }
        public string VL_ICMS { get; set; }
        public string COD_OBS { get; set; }
    }
}
