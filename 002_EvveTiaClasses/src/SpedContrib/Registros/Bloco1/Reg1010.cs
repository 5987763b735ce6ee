/*
 * Data holder with REG "1010" and six string fields. DT_SENT_JUD is text, so its date format is up
 * to the code that sets it.
 */
namespace EvveTia.Classes.SpedContrib.Registros.Bloco1
{
    public class Reg1010
    {
        public string REG { get { return "1010"; } }
        public string NUM_PROC { get; set; }
        public string ID_SEC_JUD { get; set; }
        public string ID_VARA { get; set; }
        public string IND_NAT_ACAO { get; set; }
        public string DESC_DEC_JUD { get; set; }
        public string DT_SENT_JUD { get; set; }
    }
}
