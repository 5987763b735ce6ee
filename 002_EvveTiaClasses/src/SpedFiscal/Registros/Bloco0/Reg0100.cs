/*
 * Holds the 0100 record as thirteen settable strings plus the fixed REG; nothing here formats or
 * checks them, and unassigned ones remain null.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.Bloco0
{
    /// <summary>
    /// SPED Fiscal record 0100, with the fixed code in REG.
    /// </summary>
    public class Reg0100
    {
        /// <summary>
        /// Getter-only, so REG is never null even when every other field is.
        /// </summary>
        public string REG { get { return "0100"; } }
        public string BAIRRO { get; set; }
        public string CEP { get; set; }
        public string CNPJ { get; set; }
        public string COD_MUN { get; set; }
        public string COMPL { get; set; }
        public string CPF { get; set; }
        public string CRC { get; set; }
        public string EMAIL { get; set; }
        public string END { get; set; }
        public string FAX { get; set; }
        public string FONE { get; set; }
        public string NOME { get; set; }
        public string NUM { get; set; }
    }
}
