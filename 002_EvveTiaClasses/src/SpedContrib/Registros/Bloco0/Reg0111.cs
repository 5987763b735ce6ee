/*
 * Carries five REC_BRU_ fields as strings beside the fixed REG "0110"'s neighbour code "0111".
 * Nothing here parses or totals them, so any numeric formatting is left to whoever sets them.
 */
namespace EvveTia.Classes.SpedContrib.Registros.Bloco0
{
    public class Reg0111
    {
        public string REG { get { return "0111"; } }
        public string REC_BRU_NCUM_TRIB_MI { get; set; }
        public string REC_BRU_NCUM_NT_MI { get; set; }
        public string REC_BRU_NCUM_EXP { get; set; }
        public string REC_BRU_CUM { get; set; }
        public string REC_BRU_TOTAL { get; set; }
    }
}
