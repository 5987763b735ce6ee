namespace EvveTia.Classes.SpedFiscal.Registros.BlocoC
{
    /// <summary>
    /// SPED Fiscal record C400, with the fixed code in REG.
    /// </summary>
    public class RegC400
    {
        public string REG { get { return "C400"; } }
        public string COD_MOD { get; set; }
        public string ECF_MOD { get; set; }
        public string ECF_FAB { get; set; }
        public string ECF_CX { get; set; }
    }
}
