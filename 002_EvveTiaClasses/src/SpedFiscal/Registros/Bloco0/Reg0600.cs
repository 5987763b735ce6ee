/*
 * Holds a 0600 record; DT_ALT is a DateTime that defaults to DateTime.MinValue, while COD_CCUS and
 * CCUS are strings.
 */
using System;

namespace EvveTia.Classes.SpedFiscal.Registros.Bloco0
{
    public class Reg0600
    {
        public string REG { get { return "0600"; } }
        public DateTime DT_ALT { get; set; }
        public string COD_CCUS { get; set; }
        public string CCUS { get; set; }
    }
}
