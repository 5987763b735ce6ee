/*
 * Holds a 1310 record: NUM_TANQUE, followed by the same eight string fields in the same order as
 * the last eight of Reg1300. All values are kept as text, with no numeric checks.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.Bloco1
{
    public class Reg1310
    {
        public string REG { get { return "1310"; } }
        public string NUM_TANQUE { get; set; }        
        public string ESTQ_ABERT { get; set; }
        public string VOL_ENTR { get; set; }
        public string VOL_DISP { get; set; }
        public string VOL_SAIDAS { get; set; }
        public string ESTQ_ESCR { get; set; }
        public string VAL_AJ_PERDA { get; set; }
        public string VAL_AJ_GANHO { get; set; }
        public string FECH_FISICO { get; set; }
    }
}
