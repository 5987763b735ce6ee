/*
 * Fixed REG "C110" holding COD_INF and TXT_COMPL, as RegA110 does.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoC
{
    public class RegC110
    {
        public string REG { get { return "C110"; } }
        public string COD_INF { get; set; }
        public string TXT_COMPL { get; set; }
    }
}
