/*
 * Holds a 1010 record: a fixed REG code and fourteen settable strings, thirteen named IND_* plus
 * NRO_RE.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.Bloco1
{
    public class Reg1010
    {
        public string REG { get { return "1010"; } }
        public string IND_EXP { get; set; }
        public string IND_CCRF { get; set; }
        public string IND_COMB { get; set; }
        public string IND_USINA { get; set; }
        /// <summary>
        /// NRO_RE is the only property here without the IND_ prefix; it is a free string like the
        /// rest.
        /// </summary>
        public string NRO_RE { get; set; }
        public string IND_VA { get; set; }
        public string IND_EE { get; set; }
        public string IND_CART { get; set; }
        public string IND_FORM { get; set; }
        public string IND_AER { get; set; }
        /// <summary>
        /// The numbering jumps from IND_GIAF1 to IND_GIAF3, and the class has no IND_GIAF2
        /// property.
        /// </summary>
        public string IND_GIAF1 { get; set; }
        public string IND_GIAF3 { get; set; }
        public string IND_GIAF4 { get; set; }
        public string IND_REST_RESSARC_COMPL_ICMS { get; set; }        
    }
}
