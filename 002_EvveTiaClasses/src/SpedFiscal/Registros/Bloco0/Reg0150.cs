/*
 * Holds one 0150 record as twelve settable strings plus the fixed REG; RegC100 and RegC500 have a
 * COD_PART of their own, and nothing in these classes links them.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.Bloco0
{
    /// <summary>
    /// SPED Fiscal record 0150, with the fixed code in REG.
    /// </summary>
    public class Reg0150
    {
        /// <summary>
        /// Constant code with no setter.
        /// </summary>
        public string REG { get { return "0150"; } }
        public string BAIRRO { get; set; }
        public string COD_MUN { get; set; }
        public string COD_PAIS { get; set; }
        public string COD_PART { get; set; }
        public string COMPL { get; set; }
        public string CPF { get; set; }
        public string CNPJ { get; set; }
        public string END { get; set; }
        public string IE { get; set; }
        public string NOME { get; set; }
        public string NUM { get; set; }
        public string SUFRAMA { get; set; }
    }
}
