/*
 * Holds a 0190 record: a fixed REG code with settable UNID and DESCR strings.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.Bloco0
{
    public class Reg0190
    {
        public string REG { get { return "0190"; } }
        public string UNID { get; set; }    
        public string DESCR { get; set; }    
    }
}
