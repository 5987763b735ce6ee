/*
 * Fixed REG "0205" plus four string fields. DT_INI and DT_FIM are strings, so no date parsing or
 * range check happens here.
 */
namespace EvveTia.Classes.SpedContrib.Registros.Bloco0
{
    public class Reg0205
    {
        public string REG { get { return "0205"; } }
        public string DESCR_ANT_ITEM { get; set; }
        public string DT_INI { get; set; }
        public string DT_FIM { get; set; }
        public string COD_ANT_ITEM { get; set; }
    }
}
