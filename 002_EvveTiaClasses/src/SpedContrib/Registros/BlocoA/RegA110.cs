/*
 * Fixed REG "A110" with COD_INF and TXT_COMPL, the same pair as RegC110.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoA
{
    public class RegA110
    {
        public string REG { get { return "A110"; } }
        public string COD_INF { get; set; }
        public string TXT_COMPL { get; set; }
    }
}
