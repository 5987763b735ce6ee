/*
 * Holds the opening record's fields as nullable strings with the record code fixed; nothing here
 * formats, validates or writes them, so each value appears exactly as the filler set it.
 */
namespace EvveTia.Classes.SpedContrib.Registros.Bloco0
{
    /// <summary>
    /// SPED Contribuições record 0000, with the fixed code in REG.
    /// </summary>
    public class Reg0000
    {
        public string REG { get { return "0000"; } }
        public string COD_VER { get; set; }
        public string TIPO_ESCRIT { get; set; }
        public string IND_SIT_ESP { get; set; }
        public string NUM_REC_ANTERIOR { get; set; }
        /// <summary>
        /// Dates are plain text; their format is the filler's choice.
        /// </summary>
        public string DT_INI { get; set; }
        public string DT_FIN { get; set; }
        public string NOME { get; set; }
        public string CNPJ { get; set; }
        public string UF { get; set; }
        public string COD_MUN { get; set; }
        public string SUFRAMA { get; set; }
        public string IND_NAT_PJ { get; set; }
        public string IND_ATIV { get; set; }
    }
}
