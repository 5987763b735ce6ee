/*
 * Holds a 1800 record: a fixed REG code and nine settable strings. All the VL_* amounts and
 * IND_RAT are text, so any arithmetic with them needs parsing first.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.Bloco1
{
    public class Reg1800
    {
        public string REG { get { return "1800"; } }
        public string VL_CARGA { get; set; }
        public string VL_PASS { get; set; }
        public string VL_FAT { get; set; }
        public string IND_RAT { get; set; }
        public string VL_ICMS_ANT { get; set; }
        public string VL_BC_ICMS { get; set; }
        public string VL_ICMS_APUR { get; set; }
        public string VL_BC_ICMS_AP { get; set; }
        public string VL_DIF { get; set; }
    }
}
