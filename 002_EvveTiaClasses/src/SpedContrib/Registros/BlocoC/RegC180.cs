/*
 * Holds one C180 record as plain strings. REG is fixed and read-only, while every other field can
 * be set freely, is not validated and may stay null.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoC
{
    public class RegC180
    {
        public string REG { get { return "C180"; } }
        public string COD_MOD { get; set; }
        public string DT_DOC_INI { get; set; }
        public string DT_DOC_FIN { get; set; }
        public string COD_ITEM  { get; set; }
        public string COD_NCM { get; set; }
        public string EX_IPI { get; set; }
        public string VL_TOT_ITEM   { get; set; }
    }
}
