/*
 * Data holder for record "C700": the NRO_ORD and DT_DOC fields come in _INI and _FIN pairs stored
 * as strings. No ordering between a pair's two ends is checked here.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.BlocoC
{
    public class RegC700
    {
        public string REG { get; } = "C700";
        public string COD_MOD { get; set; }
        public string SER { get; set; }
        public string NRO_ORD_INI { get; set; }
        public string NRO_ORD_FIN { get; set; }
        public string DT_DOC_INI { get; set; }
        public string DT_DOC_FIN { get; set; }
        public string NOM_MEST { get; set; }
        public string CHV_COD_DIG { get; set; }
    }
}
