/*
 * Holds the SPED Fiscal 0000 record as fourteen settable strings plus the fixed REG, with no
 * logic; nothing here relates CNPJ to CPF or DT_INI to DT_FIN, so such rules are left to the
 * caller.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.Bloco0
{
    /// <summary>
    /// SPED Fiscal record 0000, with the fixed code in REG.
    /// </summary>
    public class Reg0000
    {
        /// <summary>
        /// Getter-only, so the code is the same for every instance.
        /// </summary>
        public string REG { get { return "0000"; } }
        public string CNPJ { get; set; }
        public string COD_FIN { get; set; }
        public string COD_MUN { get; set; }
        public string COD_VER { get; set; }
        public string CPF { get; set; }
        public string DT_INI { get; set; }
        public string DT_FIN { get; set; }
        public string IE { get; set; }
        public string IM { get; set; }
        public string IND_ATIV { get; set; }
        public string IND_PERFIL { get; set; }
        public string NOME { get; set; }
        public string SUFRAMA { get; set; }
        public string UF { get; set; }
    }
}
