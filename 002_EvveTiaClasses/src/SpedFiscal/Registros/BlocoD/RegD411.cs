// # Data       Observações
// - ---------- -------------------------------------------------------
// 1 2021-08-05 Geração inicial
//

namespace EvveTia.Classes.SpedFiscal.Registros.BlocoD
{
    /// <summary>
    /// Same shape as RegD301: the fixed REG plus one NUM_DOC_CANC string.
    /// </summary>
    public class RegD411
    {
        public string REG { get => "D411"; }

        public string NUM_DOC_CANC { get; set; }
    }
}
