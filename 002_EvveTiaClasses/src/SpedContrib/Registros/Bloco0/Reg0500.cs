/*
 * Record with read-only REG "0500" and eight settable strings, including DT_ALT, all kept
 * unparsed.
 */
namespace EvveTia.Classes.SpedContrib.Registros.Bloco0
{
    public class Reg0500
    {
        public string REG { get { return "0500"; } }
        public string DT_ALT { get; set; }
        public string COD_NAT_CC { get; set; }
        public string IND_CTA { get; set; }
        /// <summary>
        /// NIVEL is a string too, so any numeric comparison of levels needs parsing by the caller.
        /// </summary>
        public string NIVEL { get; set; }
        public string COD_CTA { get; set; }
        public string NOME_CTA { get; set; }
        public string COD_CTA_REF { get; set; }
        public string CNPJ_EST { get; set; }
    }
}
