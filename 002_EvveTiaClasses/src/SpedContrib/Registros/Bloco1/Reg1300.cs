/*
 * Record with constant REG "1300" and seven settable strings, with fields identical to Reg1700.
 * SLD_RET is stored, not calculated from the VL_RET_ values.
 */
namespace EvveTia.Classes.SpedContrib.Registros.Bloco1
{
    public class Reg1300
    {
        public string REG { get { return "1300"; } }
        public string IND_NAT_RET { get; set; }
        public string PR_REC_RET { get; set; }
        public string VL_RET_APU { get; set; }
        public string VL_RET_DED { get; set; }
        public string VL_RET_PER { get; set; }
        public string VL_RET_DCOMP { get; set; }
        public string SLD_RET { get; set; }
    }
}
