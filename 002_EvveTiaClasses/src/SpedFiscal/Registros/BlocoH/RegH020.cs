namespace EvveTia.Classes.SpedFiscal.Registros.BlocoH
{
    /// <summary>
    /// SPED Fiscal record H020, with the fixed code in REG.
    /// </summary>
    public class RegH020
    {
        public string REG { get { return "H020"; } }
        public string CST_ICMS { get; set; }
        public string BC_ICMS { get; set; }
        public string VL_ICMS { get; set; }
    }
}
