/*
 * Holds the 0005 record's fields as plain strings; no property has logic, and unassigned ones stay
 * null.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.Bloco0
{
    /// <summary>
    /// SPED Fiscal record 0005, with the fixed code in REG.
    /// </summary>
    public class Reg0005
    {
        /// <summary>
        /// Read-only record code.
        /// </summary>
        public string REG { get { return "0005"; } }
        public string BAIRRO { get; set; }
        public string CEP { get; set; }
        public string COMPL { get; set; }
        public string EMAIL { get; set; }
        public string END { get; set; }
        public string FANTASIA { get; set; }
        public string FAX { get; set; }
        public string FONE { get; set; }
        public string NUM { get; set; }
    }
}
