/*
 * Holds a 0500 record; only DT_ALT is a DateTime, defaulting to DateTime.MinValue. The property
 * NÍVEL has an accented name, so code that refers to it must use that exact spelling.
 */
using System;

namespace EvveTia.Classes.SpedFiscal.Registros.Bloco0
{
    public class Reg0500
    {
        public string REG { get { return "0500"; } }
        public DateTime DT_ALT { get; set; }
        public string COD_NAT_CC { get; set; }
        public string IND_CTA { get; set; }
        public string NÍVEL { get; set; }
        public string COD_CTA { get; set; }
        public string NOME_CTA { get; set; }
    }
}
