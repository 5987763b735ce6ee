// # Data       Observações
// - ---------- -------------------------------------------------------
// 1 2021-06-24 Geração inicial
//

namespace EvveTia.Classes.SpedFiscal.Registros.BlocoE
{
    /// <summary>
    /// Holds five strings for an E510 record beside the fixed REG code.
    /// </summary>
    public class RegE510
    {
        public string REG { get => "E510"; }
        
        public string CFOP { get; set; }
        /// <summary>
        /// CFOP and CST_IPI are not looked up or validated here.
        /// </summary>
        public string CST_IPI { get; set; }
        /// <summary>
        /// The three amounts are text and are not derived from one another.
        /// </summary>
        public string VL_CONT_IPI { get; set; }
        public string VL_BC_IPI { get; set; }
        public string VL_IPI { get; set; }
    }
}
