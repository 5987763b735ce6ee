/*
 * Holds an M220 record with the same six-field layout as M110 and M510, each field a string that
 * is not validated.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoM
{
    public class RegM220
    {
        public string REG { get { return "M220"; } }
        public string IND_AJ { get; set; }
        public string VL_AJ { get; set; }
        public string COD_AJ { get; set; }
        public string NUM_DOC { get; set; }
        public string DESCR_AJ { get; set; }
        public string DT_REF { get; set; }
    }
}
