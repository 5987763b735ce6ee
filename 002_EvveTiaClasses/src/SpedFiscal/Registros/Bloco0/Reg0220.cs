/*
 * Holds a 0220 record; FAT_CONV is kept as a string, not a number.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.Bloco0
{
    public class Reg0220
    {
        public string REG { get { return "0220"; } }
        public string UNID_CONV { get; set; }    
        public string FAT_CONV { get; set; }  
    }
}
