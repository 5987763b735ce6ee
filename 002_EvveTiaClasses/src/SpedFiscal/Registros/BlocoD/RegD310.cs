// # Data       Observações
// - ---------- -------------------------------------------------------
// 1 2021-08-05 Geração inicial
//

namespace EvveTia.Classes.SpedFiscal.Registros.BlocoD
{
    /// <summary>
    /// Shares its four settable properties with RegD420 but reports D310. With no common base
    /// class, a change to one is not reflected in the other.
    /// </summary>
    public class RegD310
    {
        public string REG { get => "D310"; }
        
        public string COD_MUN_ORIG { get; set; }
        public string VL_SERV { get; set; }
        public string VL_BC_ICMS { get; set; }
        public string VL_ICMS { get; set; }
    }
}
