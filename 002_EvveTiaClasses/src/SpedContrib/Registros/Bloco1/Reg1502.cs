/*
 * Fixed REG "1502" and three VL_CRED_COFINS_ strings, mirroring Reg1102's VL_CRED_PIS_ fields.
 */
namespace EvveTia.Classes.SpedContrib.Registros.Bloco1
{
    public class Reg1502
    {
        public string REG { get { return "1502"; } }
        public string VL_CRED_COFINS_TRIB_MI { get; set; }
        public string VL_CRED_COFINS_NT_MI { get; set; }
        public string VL_CRED_COFINS_EXP { get; set; }
    }
}
