/*
 * Data holder for record "C601", with the same single NUM_DOC_CANC field as RegC310.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.BlocoC
{
    public class RegC601
    {
        public string REG { get; } = "C601";
        public string NUM_DOC_CANC { get; set; }
    }
}
