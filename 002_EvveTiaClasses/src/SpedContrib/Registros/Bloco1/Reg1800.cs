/*
 * Record with fixed REG "1800" and eight settable strings. ALIQ_RET, the BC_ and VL_ values and
 * DT_REC_UNI are all text, and nothing here converts them.
 */
namespace EvveTia.Classes.SpedContrib.Registros.Bloco1
{
    public class Reg1800
    {
        public string REG { get { return "1800"; } }
        public string INC_IMOB { get; set; }
        public string REC_RECEB_RET { get; set; }
        public string REC_FIN_RET { get; set; }
        public string BC_RET { get; set; }
        public string ALIQ_RET { get; set; }
        public string VL_REC_UNI { get; set; }
        public string DT_REC_UNI { get; set; }
        public string COD_REC { get; set; }
    }
}
