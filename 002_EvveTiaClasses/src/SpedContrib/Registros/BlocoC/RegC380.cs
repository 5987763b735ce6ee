/*
 * Represents one C380 record as strings. Amounts such as VL_DOC and VL_DOC_CANC are text, so any
 * arithmetic on them means parsing them first.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoC
{
    public class RegC380
    {
        public string REG { get { return "C380"; } }
        public string COD_MOD { get; set; }
        public string DT_DOC_INI { get; set; }
        public string DT_DOC_FIN { get; set; }
        public string NUM_DOC_INI { get; set; }
        public string NUM_DOC_FIN { get; set; }
        public string VL_DOC { get; set; }
        public string VL_DOC_CANC { get; set; }
    }
}
