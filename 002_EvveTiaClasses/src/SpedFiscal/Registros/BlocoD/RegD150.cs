// # Data       Observações
// - ---------- -------------------------------------------------------
// 1 2021-08-05 Geração inicial
//

namespace EvveTia.Classes.SpedFiscal.Registros.BlocoD
{
    /// <summary>
    /// Data holder for a D150 record: ten settable strings and the fixed REG, with no behaviour.
    /// </summary>
    public class RegD150
    {
        public string REG { get => "D150"; }
        
        public string COD_MUN_ORIG { get; set; }
        public string COD_MUN_DEST { get; set; }
        public string VEIC_ID { get; set; }
        public string VIAGEM { get; set; }
        /// <summary>
        /// Any string is accepted for IND_TFA.
        /// </summary>
        public string IND_TFA { get; set; }
        /// <summary>
        /// From here to VL_TX_ADV the values are stored as text, so the caller chooses the number
        /// format.
        /// </summary>
        public string VL_PESO_TX { get; set; }
        public string VL_TX_TERR { get; set; }
        public string VL_TX_RED { get; set; }
        public string VL_OUT { get; set; }
        public string VL_TX_ADV { get; set; }
    }
}
