// # Data       Observações
// - ---------- -------------------------------------------------------
// 1 2021-06-24 Geração inicial
//

namespace EvveTia.Classes.SpedFiscal.Registros.BlocoE
{
    /// <summary>
    /// Same nine properties as RegE116 but reports E250, with no shared base type.
    /// </summary>
    public class RegE250
    {
        public string REG { get => "E250"; }
        
        public string COD_OR { get; set; }
        public string VL_OR { get; set; }
        /// <summary>
        /// DT_VCTO and MES_REF are free text with no date checks.
        /// </summary>
        public string DT_VCTO { get; set; }
        public string COD_REC { get; set; }
        public string NUM_PROC { get; set; }
        public string IND_PROC { get; set; }
        public string PROC { get; set; }
        public string TXT_COMPL { get; set; }
        public string MES_REF { get; set; }

    }
}
