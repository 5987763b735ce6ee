/*
 * Holds an M205 record: a fixed REG with the strings NUM_CAMPO, COD_REC and VL_DEBITO. M605 shares
 * this layout.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoM
{
    public class RegM205
    {
        public string REG { get { return "M205"; } }
        public string NUM_CAMPO { get; set; }
        public string COD_REC { get; set; }
        public string VL_DEBITO { get; set; }
    }
}
