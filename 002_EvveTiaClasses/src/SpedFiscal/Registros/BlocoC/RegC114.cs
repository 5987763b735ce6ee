/*
 * Data holder for record "C114": DT_DOC is text, so whoever fills it sets its date format.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.BlocoC
{
    public class RegC114
    {
        public string REG { get; } = "C114";
        public string ECF_FAB { get; set; }
        public string ECF_CX { get; set; }
        public string NUM_DOC { get; set; }
        public string DT_DOC { get; set; }
    }
}
