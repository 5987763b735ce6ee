namespace EvveTia.Classes.SpedFiscal.Registros.BlocoG
{
    /// <summary>
    /// SPED Fiscal record G990, with the fixed code in REG.
    /// </summary>
    public class RegG990
    {
        public string REG { get { return "G990"; } }
        public string QTD_LIN_G { get; set; }
    }
}
