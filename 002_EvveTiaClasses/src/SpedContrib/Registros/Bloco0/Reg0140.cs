namespace EvveTia.Classes.SpedContrib.Registros.Bloco0
{
    /// <summary>
    /// SPED Contribuições record 0140, with the fixed code in REG.
    /// </summary>
    public class Reg0140
    {
        public string REG { get { return "0140"; } }
        public string COD_EST { get; set; }
        public string NOME { get; set; }
        public string CNPJ { get; set; }
        public string UF { get; set; }
        public string IE { get; set; }
        public string COD_MUN { get; set; }
        public string IM { get; set; }
        public string SUFRAMA { get; set; }
    }
}
