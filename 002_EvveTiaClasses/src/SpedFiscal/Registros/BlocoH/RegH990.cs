namespace EvveTia.Classes.SpedFiscal.Registros.BlocoH
{
    /// <summary>
    /// SPED Fiscal record H990, with the fixed code in REG.
    /// </summary>
    public class RegH990
    {
        public string REG { get { return "H990"; } }
        public string QTD_LIN_H { get; set; }
    }
}
