// # Data       Observações
// - ---------- -------------------------------------------------------
// 1 2021-08-05 Geração inicial
//

namespace EvveTia.Classes.SpedFiscal.Registros.BlocoD
{
    /// <summary>
    /// Data holder for a D130 record: thirteen settable string properties and a fixed REG, with no
    /// constructor, validation or methods.
    /// </summary>
    public class RegD130
    {
        public string REG { get => "D130"; }
        
        public string COD_PART_CONSG { get; set; }
        public string COD_PART_RED { get; set; }
        public string IND_FRT_RED { get; set; }
        public string COD_MUN_ORIG { get; set; }
        public string COD_MUN_DEST { get; set; }
        public string VEIC_ID { get; set; }
        /// <summary>
        /// The VL_ properties from here to VL_FRT are plain strings. Nothing in the class relates
        /// them to one another, so any total must be computed and formatted by the caller.
        /// </summary>
        public string VL_LIQ_FRT { get; set; }
        public string VL_SEC_CAT { get; set; }
        public string VL_DESP { get; set; }
        public string VL_PEDG { get; set; }
        public string VL_OUT { get; set; }
        public string VL_FRT { get; set; }
        public string UF_ID { get; set; }
    }
}
