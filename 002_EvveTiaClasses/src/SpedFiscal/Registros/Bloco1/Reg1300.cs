/*
 * Holds a 1300 record as ten settable strings after the fixed REG code. Reg1310 repeats the last
 * eight, from ESTQ_ABERT to FECH_FISICO, and puts NUM_TANQUE in place of COD_ITEM and DT_FECH.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.Bloco1
{
    public class Reg1300
    {
        public string REG { get { return "1300"; } }
        public string COD_ITEM { get; set; }
        public string DT_FECH { get; set; }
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
