// # Data       Observações
// - ---------- -------------------------------------------------------
// 1 2021-08-05 Geração inicial
//

namespace EvveTia.Classes.SpedFiscal.Registros.BlocoD
{
    /// <summary>
    /// Holds seven strings for a D161 record beside the fixed REG. No field is required and each
    /// defaults to null.
    /// </summary>
    public class RegD161
    {
        public string REG { get => "D161"; }

        public string IND_CARGA { get; set; }
        /// <summary>
        /// CNPJ_CPF_COL and CNPJ_CPF_ENTG take any text; neither length nor digits are checked.
        /// </summary>
        public string CNPJ_CPF_COL { get; set; }
        public string IE_COL { get; set; }
        public string COD_MUN_COL { get; set; }
        public string CNPJ_CPF_ENTG { get; set; }
        public string IE_ENTG { get; set; }
        public string COD_MUN_ENTG { get; set; }
    }
}
