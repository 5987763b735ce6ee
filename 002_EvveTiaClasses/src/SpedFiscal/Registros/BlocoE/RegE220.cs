// # Data       Observações
// - ---------- -------------------------------------------------------
// 1 2021-06-24 Geração inicial
//

namespace EvveTia.Classes.SpedFiscal.Registros.BlocoE
{
    /// <summary>
    /// Same property set as RegE111 apart from REG; the two do not share a base type.
    /// </summary>
    public class RegE220
    {
        public string REG { get => "E220"; }
        
        public string COD_AJ_APUR { get; set; }
        public string DESCR_COMPL_AJ { get; set; }
        public string VL_AJ_APUR { get; set; }
    }
}
