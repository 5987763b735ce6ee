/*
 * Holds a C405 record with REG fixed to "C405". The six other fields are settable strings with no
 * format or range checks.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoC
{
    public class RegC405
    {
        public string REG { get { return "C405"; } }
        public string DT_DOC { get; set; }
        public string CRO { get; set; }
        public string CRZ { get; set; }
        public string NUM_COO_FIN { get; set; }
        public string GT_FIN { get; set; }
        public string VL_BRT { get; set; }
    }
}
