/*
 * Stores one C190 record as strings. Its field list matches C180, except that the period fields
 * here are DT_REF_INI and DT_REF_FIN rather than DT_DOC_INI and DT_DOC_FIN.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoC
{
    public class RegC190
    {
        public string REG { get { return "C190"; } }
        public string COD_MOD { get; set; }
        public string DT_REF_INI { get; set; }
        public string DT_REF_FIN { get; set; }
        public string COD_ITEM  { get; set; }
        public string COD_NCM { get; set; }
        public string EX_IPI { get; set; }
        public string VL_TOT_ITEM   { get; set; }
    }
}
