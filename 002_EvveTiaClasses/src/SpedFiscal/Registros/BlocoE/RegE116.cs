// # Data       Observações
// - ---------- -------------------------------------------------------
// 1 2021-06-24 Geração inicial
//

namespace EvveTia.Classes.SpedFiscal.Registros.BlocoE
{
    /// <summary>
    /// Same nine properties as RegE250 but reports E116. The classes are independent, so a change
    /// to one does not reach the other.
    /// </summary>
    public class RegE116
    {
        public string REG { get => "E116"; }
        
        public string COD_OR { get; set; }
        public string VL_OR { get; set; }
        /// <summary>
        /// DT_VCTO is a string with no date format enforced.
        /// </summary>
        public string DT_VCTO { get; set; }
        public string COD_REC { get; set; }
        public string NUM_PROC { get; set; }
        public string IND_PROC { get; set; }
        public string PROC { get; set; }
        public string TXT_COMPL { get; set; }
        /// <summary>
        /// MES_REF is also plain text.
        /// </summary>
        public string MES_REF { get; set; }
    }
}
