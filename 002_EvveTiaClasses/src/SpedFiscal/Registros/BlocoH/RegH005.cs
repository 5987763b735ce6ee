namespace EvveTia.Classes.SpedFiscal.Registros.BlocoH
{
    /// <summary>
    /// SPED Fiscal record H005, with the fixed code in REG.
    /// </summary>
    public class RegH005
    {
        public string REG { get { return "H005"; } }
        public string DT_INV { get; set; }
        public string VL_INV { get; set; }
        public string MOT_INV { get; set; }
    }
}
