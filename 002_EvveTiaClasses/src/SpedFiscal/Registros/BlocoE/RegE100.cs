namespace EvveTia.Classes.SpedFiscal.Registros.BlocoE
{
    /// <summary>
    /// SPED Fiscal record E100, with the fixed code in REG.
    /// </summary>
    public class RegE100
    {
        public string REG { get { return "E100"; } }
        public string DT_INI { get; set; }
        public string DT_FIN { get; set; }
    }
}
