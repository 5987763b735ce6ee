/*
 * Data holder for record "C179": its five base and amount fields are strings, so nothing here sums
 * or compares them.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.BlocoC
{
    public class RegC179
    {
        public string REG { get; } = "C179";
        public string BC_ST_ORIG_DEST { get; set; }
        public string ICMS_ST_REP { get; set; }
        public string ICMS_ST_COMPL { get; set; }
        public string BC_RET { get; set; }
        public string ICMS_RET { get; set; }
    }
}
