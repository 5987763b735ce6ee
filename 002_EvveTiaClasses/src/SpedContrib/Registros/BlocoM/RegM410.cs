/*
 * Holds an M410 record with four settable strings. The class keeps no link to M400 objects, and
 * VL_REC is not summed anywhere here.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoM
{
    public class RegM410
    {
        public string REG { get { return "M410"; } }
        public string NAT_REC { get; set; }
        public string VL_REC { get; set; }
        public string COD_CTA { get; set; }
        public string DESC_COMPL { get; set; }
    }
}
