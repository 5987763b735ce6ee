/*
 * Fixed REG "1102" with three VL_CRED_PIS_ strings; Reg1502 mirrors them with COFINS names.
 */
namespace EvveTia.Classes.SpedContrib.Registros.Bloco1
{
    public class Reg1102
    {
        public string REG { get { return "1102"; } }
        public string VL_CRED_PIS_TRIB_MI { get; set; }
        public string VL_CRED_PIS_NT_MI { get; set; }
        public string VL_CRED_PIS_EXP { get; set; }
    }
}
