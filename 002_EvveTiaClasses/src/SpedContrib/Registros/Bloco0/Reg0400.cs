/*
 * Record pairing the fixed REG "0400" with COD_NAT and DESCR_NAT strings.
 */
namespace EvveTia.Classes.SpedContrib.Registros.Bloco0
{
    public class Reg0400
    {
        public string REG { get { return "0400"; } }
        public string COD_NAT { get; set; }
        public string DESCR_NAT { get; set; }
    }
}
