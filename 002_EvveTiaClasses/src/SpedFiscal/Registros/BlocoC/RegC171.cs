/*
 * Data holder for record "C171", with NUM_TANQUE and QTDE as strings.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.BlocoC
{
    public class RegC171
    {
        public string REG { get; } = "C171";
        public string NUM_TANQUE { get; set; }
        public string QTDE { get; set; }
    }
}
