/*
 * Plain record with fixed REG "0145". COD_INC_TRIB, the three VL_ values and INFO_COMPL are
 * unvalidated strings, null until set.
 */
namespace EvveTia.Classes.SpedContrib.Registros.Bloco0
{
    public class Reg0145
    {
        public string REG { get { return "0145"; } }
        public string COD_INC_TRIB { get; set; }
        public string VL_REC_TOT { get; set; }
        public string VL_REC_ATIV { get; set; }
        public string VL_REC_DEMAIS_ATIV { get; set; }
        public string INFO_COMPL { get; set; }
    }
}
