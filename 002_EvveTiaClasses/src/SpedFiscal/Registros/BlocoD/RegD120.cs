// # Data       Observações
// - ---------- -------------------------------------------------------
// 1 2021-08-05 Geração inicial
//

namespace EvveTia.Classes.SpedFiscal.Registros.BlocoD
{
    /// <summary>
    /// Holds COD_MUN_ORIG, COD_MUN_DEST, VEIC_ID and UF_ID as unchecked strings beside the fixed
    /// REG code D120.
    /// </summary>
    public class RegD120
    {
        /// <summary>
        /// Read-only; changing this literal changes what every instance reports.
        /// </summary>
        public string REG { get => "D120"; }
        
        public string COD_MUN_ORIG { get; set; }
        public string COD_MUN_DEST { get; set; }
        public string VEIC_ID { get; set; }
        public string UF_ID { get; set; }
    }
}
