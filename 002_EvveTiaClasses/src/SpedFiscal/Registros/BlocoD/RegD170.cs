// # Data       Observações
// - ---------- -------------------------------------------------------
// 1 2021-08-05 Geração inicial
//

namespace EvveTia.Classes.SpedFiscal.Registros.BlocoD
{
    /// <summary>
    /// Data holder for a D170 record: thirteen settable strings and the fixed REG. No property
    /// depends on another.
    /// </summary>
    public class RegD170
    {
        public string REG { get => "D170"; }

        public string COD_PART_CONSG { get; set; }
        public string COD_PART_RED { get; set; }
        public string COD_MUN_ORIG { get; set; }
        public string COD_MUN_DEST { get; set; }
        /// <summary>
        /// OTM and IND_NAT_FRT are free strings; no allowed values are enforced.
        /// </summary>
        public string OTM { get; set; }
        public string IND_NAT_FRT { get; set; }
        /// <summary>
        /// The five amounts down to VL_FRT are kept as text. Nothing here sums them, so totals come
        /// formatted from the caller.
        /// </summary>
        public string VL_LIQ_FRT { get; set; }
        public string VL_GRIS { get; set; }
        public string VL_PDG { get; set; }
        public string VL_OUT { get; set; }
        public string VL_FRT { get; set; }
        public string VEIC_ID { get; set; }
        public string UF_ID { get; set; }
    }
}
