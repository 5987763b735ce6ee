/*
 * Constant REG "1700" with seven strings that match Reg1300 field for field. None of them, SLD_RET
 * included, is computed from another.
 */
namespace EvveTia.Classes.SpedContrib.Registros.Bloco1
{
    public class Reg1700
    {
        public string REG { get { return "1700"; } }
        public string IND_NAT_RET { get; set; }
        public string PR_REC_RET { get; set; }
        public string VL_RET_APU { get; set; }
        public string VL_RET_DED { get; set; }
        public string VL_RET_PER { get; set; }
        public string VL_RET_DCOMP { get; set; }
        public string SLD_RET { get; set; }
    }
}
