// # Data       Observações
// - ---------- -------------------------------------------------------
// 1 2021-08-05 Geração inicial
//

namespace EvveTia.Classes.SpedFiscal.Registros.BlocoD
{
    /// <summary>
    /// Data holder for one D110 line: four settable strings beside the fixed REG code, with no
    /// behaviour of its own.
    /// </summary>
    public class RegD110
    {
        public string REG { get => "D110"; }
        public string NUM_ITEM { get; set; }
        public string COD_ITEM { get; set; }
        /// <summary>
        /// The amounts are plain strings and nothing here parses them, so the caller must format
        /// them before assignment.
        /// </summary>
        public string VL_SERV { get; set; }
        public string VL_OUT { get; set; }
    }
}
