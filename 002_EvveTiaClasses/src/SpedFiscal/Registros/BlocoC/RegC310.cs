/*
 * Data holder for record "C310", holding only NUM_DOC_CANC as a string.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.BlocoC
{
    public class RegC310
    {
        public string REG { get; } = "C310";
        public string NUM_DOC_CANC { get; set; }
    }
}
