// # Data       Observações
// - ---------- -------------------------------------------------------
// 1 2021-06-24 Geração inicial
//

namespace EvveTia.Classes.SpedFiscal.Registros.BlocoE
{
    /// <summary>
    /// Holds UF and two date strings for an E200 record beside the fixed REG.
    /// </summary>
    public class RegE200
    {
        public string REG { get => "E200"; }

        public string UF { get; set; }
        /// <summary>
        /// DT_INI and DT_FIN are not compared or parsed.
        /// </summary>
        public string DT_INI { get; set; }
        public string DT_FIN { get; set; }
    }
}
