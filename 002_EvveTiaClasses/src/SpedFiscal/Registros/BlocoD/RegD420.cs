/*
 * Holds one D420 record: a fixed REG code and four unchecked strings named like those in RegD310.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.BlocoD
{
    public class RegD420
    {
        public string REG { get => "D420"; }

        public string COD_MUN_ORIG { get; set; }
        public string VL_SERV { get; set; }
        public string VL_BC_ICMS { get; set; }
        public string VL_ICMS { get; set; }
    }
}
