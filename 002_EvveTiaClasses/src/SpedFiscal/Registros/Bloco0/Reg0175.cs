/*
 * Holds a 0175 record with a fixed REG code; DT_ALT is a DateTime that stays DateTime.MinValue if
 * never set.
 */
using System;

namespace EvveTia.Classes.SpedFiscal.Registros.Bloco0
{
    public class Reg0175
    {
        public string REG { get { return "0175"; } }
        public DateTime DT_ALT { get; set; }     
        public string NR_CAMPO { get; set; }     
        public string CONT_ANT { get; set; }     
    }
}
