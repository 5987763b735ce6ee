// # Data       Observações
// - ---------- -------------------------------------------------------
// 1 2021-08-05 Geração inicial
//

namespace EvveTia.Classes.SpedFiscal.Registros.BlocoD
{
    /// <summary>
    /// Data holder for a D140 record: thirteen settable strings plus the fixed REG. Each value is
    /// null until assigned.
    /// </summary>
    public class RegD140
    {
        public string REG { get => "D140"; }
        
        public string COD_PART_CONSG { get; set; }
        public string COD_MUN_ORIG { get; set; }
        public string COD_MUN_DEST { get; set; }
        /// <summary>
        /// IND_VEIC, like IND_NAV below, accepts any string; no set of allowed values is enforced
        /// here.
        /// </summary>
        public string IND_VEIC { get; set; }
        public string VEIC_ID { get; set; }
        public string IND_NAV { get; set; }
        public string VIAGEM { get; set; }
        /// <summary>
        /// The five VL_ amounts are text. No decimal format is imposed, and none is derived from
        /// the others.
        /// </summary>
        public string VL_FRT_LIQ { get; set; }
        public string VL_DESP_PORT { get; set; }
        public string VL_DESP_CAR_DESC { get; set; }
        public string VL_OUT { get; set; }
        public string VL_FRT_BRT { get; set; }
        public string VL_FRT_MM { get; set; }
    }
}
