/*
 * Holds a 1925 record: a fixed REG code with COD_INF_ADIC, VL_INF_ADIC and DESCR_COMPL_AJ strings.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.Bloco1
{
    public class Reg1925
    {
        public string REG { get { return "1925"; } }
        public string COD_INF_ADIC { get; set; }
        public string VL_INF_ADIC { get; set; }
        public string DESCR_COMPL_AJ { get; set; }
    }
}
