namespace EvveTia.Classes.SpedFiscal.Registros.BlocoH
{
    /// <summary>
    /// SPED Fiscal record H001, with the fixed code in REG.
    /// </summary>
    public class RegH001
    {
        public string REG { get { return "H001"; } }
        public string IND_MOV { get; set; }
    }
}
