namespace EvveTia.Classes.SpedFiscal.Registros.BlocoE
{
    /// <summary>
    /// SPED Fiscal record E001, with the fixed code in REG.
    /// </summary>
    public class RegE001
    {
        public string REG { get { return "E001"; } }
        public string IND_MOV { get; set; }
    }
}
