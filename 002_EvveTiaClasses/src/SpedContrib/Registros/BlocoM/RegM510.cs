/*
 * Holds an M510 record with the same six-field layout as M110 and M220, all settable strings
 * without validation.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoM
{
    public class RegM510
    {
        public string REG { get { return "M510"; } }
        public string IND_AJ { get; set; }
        public string VL_AJ { get; set; }
        public string COD_AJ { get; set; }
        public string NUM_DOC { get; set; }
        public string DESCR_AJ { get; set; }
        public string DT_REF { get; set; }
    }
}
