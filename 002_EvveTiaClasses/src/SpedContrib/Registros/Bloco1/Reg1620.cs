/*
 * Fixed REG "1620" with the same four string fields as Reg1220.
 */
namespace EvveTia.Classes.SpedContrib.Registros.Bloco1
{
    public class Reg1620
    {
        public string REG { get { return "1620"; } }
        public string PER_APU_CRED { get; set; }
        public string ORIG_CRED { get; set; }
        public string COD_CRED { get; set; }
        public string VL_CRED { get; set; }
    }
}
