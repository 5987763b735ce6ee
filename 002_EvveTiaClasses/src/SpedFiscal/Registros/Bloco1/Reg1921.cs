/*
 * Holds a 1921 record: a fixed REG code with COD_AJ_APUR, DESCR_COMPL_AJ and VL_AJ_APUR strings.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.Bloco1
{
    public class Reg1921
    {
        public string REG { get { return "1921"; } }
        public string COD_AJ_APUR { get; set; }
        public string DESCR_COMPL_AJ { get; set; }
        public string VL_AJ_APUR { get; set; }
    }
}
