namespace EvveTia.Classes.SpedFiscal.Registros.BlocoK
{
    /// <summary>
    /// SPED Fiscal record B990, with the fixed code in REG.
    /// </summary>
    public class RegB990
    {
        public string REG { get { return "B990"; } }
        public string QTD_LIN_B { get; set; }
    }
}
