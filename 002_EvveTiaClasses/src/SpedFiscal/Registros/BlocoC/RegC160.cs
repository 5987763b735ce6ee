/*
 * Data holder for record "C160": QTD_VOL, PESO_BRT and PESO_LIQ are strings, which leaves number
 * formatting to the code that sets them.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.BlocoC
{
    public class RegC160
    {
        public string REG { get; } = "C160";
        public string COD_PART { get; set; }
        public string VEIC_ID { get; set; }
        public string QTD_VOL { get; set; }
        public string PESO_BRT { get; set; }
        public string PESO_LIQ { get; set; }
        public string UF_ID { get; set; }
    }
}
