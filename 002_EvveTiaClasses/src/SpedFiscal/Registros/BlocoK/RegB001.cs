namespace EvveTia.Classes.SpedFiscal.Registros.BlocoK
{
    /// <summary>
    /// SPED Fiscal record B001, with the fixed code in REG.
    /// </summary>
    public class RegB001
    {
        public string REG { get { return "B001"; } }
        public string IND_DAD { get; set; }
    }
}
