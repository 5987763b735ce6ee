/*
 * Record with constant REG "0600" and three strings: DT_ALT, COD_CCUS and CCUS.
 */
namespace EvveTia.Classes.SpedContrib.Registros.Bloco0
{
    public class Reg0600
    {
        public string REG { get { return "0600"; } }
        public string DT_ALT { get; set; }
        public string COD_CCUS { get; set; }
        public string CCUS { get; set; }
    }
}
