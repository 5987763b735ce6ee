/*
 * Data holder whose REG is fixed to "0110". Its four other fields are plain strings set by callers
 * and stay null until assigned.
 */
namespace EvveTia.Classes.SpedContrib.Registros.Bloco0
{
    public class Reg0110
    {
        public string REG { get { return "0110"; } }
        public string COD_INC_TRIB { get; set; }
        public string IND_APRO_CRED { get; set; }
        public string COD_TIPO_CONT { get; set; }
        public string IND_REG_CUM { get; set; }
    }
}
