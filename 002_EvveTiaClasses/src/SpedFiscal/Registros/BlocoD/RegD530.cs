// # Data       Observações
// - ---------- -------------------------------------------------------
// 1 2021-08-05 Geração inicial
//

namespace EvveTia.Classes.SpedFiscal.Registros.BlocoD
{
    /// <summary>
    /// Holds six strings for a D530 record beside the fixed REG, with no checks.
    /// </summary>
    public class RegD530
    {
        public string REG { get => "D530"; }

        public string IND_SERV { get; set; }
        /// <summary>
        /// DT_INI_SERV and DT_FIN_SERV are separate strings; the class does not order or compare
        /// them.
        /// </summary>
        public string DT_INI_SERV { get; set; }
        public string DT_FIN_SERV { get; set; }
        /// <summary>
        /// PER_FISCAL is text with no format imposed.
        /// </summary>
        public string PER_FISCAL { get; set; }
        public string COD_AREA { get; set; }
        public string TERMINAL { get; set; }
    }
}
