namespace EvveTia.Classes.SpedFiscal.Registros.BlocoK
{
    /// <summary>
    /// SPED Fiscal record K990, with the fixed code in REG.
    /// </summary>
    public class RegK990
    {
        public string REG { get { return "K990"; } }
        public string QTD_LIN_K { get; set; }
    }
}
