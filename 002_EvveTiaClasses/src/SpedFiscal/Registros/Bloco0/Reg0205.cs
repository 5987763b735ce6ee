/*
 * Holds a 0205 record; DT_INI and DT_FIM are DateTime values that default to DateTime.MinValue,
 * while the other two fields are strings.
 */
using System;

namespace EvveTia.Classes.SpedFiscal.Registros.Bloco0
{
    public class Reg0205
    {
        public string REG { get { return "0205"; } }
        public string DESCR_ANT_ITEM { get; set; }    
        public DateTime DT_INI { get; set; }    
        public DateTime DT_FIM { get; set; }    
        public string COD_ANT_ITEM { get; set; }    
    }
}
