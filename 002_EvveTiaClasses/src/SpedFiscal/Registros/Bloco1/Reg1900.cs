/*
 * Holds a 1900 record: a fixed REG code with IND_APUR_ICMS and DESCR_COMPL_OUT_APUR strings.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.Bloco1
{
    public class Reg1900
    {
        public string REG { get { return "1900"; } }
        public string IND_APUR_ICMS { get; set; }
        public string DESCR_COMPL_OUT_APUR { get; set; }
    }
}
