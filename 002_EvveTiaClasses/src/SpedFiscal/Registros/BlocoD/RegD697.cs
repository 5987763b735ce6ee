// # Data       Observações
// - ---------- -------------------------------------------------------
// 1 2021-08-05 Geração inicial
//

namespace EvveTia.Classes.SpedFiscal.Registros.BlocoD
{
    /// <summary>
    /// Holds UF and two amounts for a D697 record as plain strings.
    /// </summary>
    public class RegD697
    {
        public string REG { get => "D697"; }

        /// <summary>
        /// UF accepts any text; no length or value check is made.
        /// </summary>
        public string UF { get; set; }
        public string VL_BC_ICMS_ST { get; set; }
        public string VL_ICMS_ST { get; set; }
    }
}
