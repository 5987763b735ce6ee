namespace EvveTia.Classes.SpedFiscal.Registros.BlocoC
{
    /// <summary>
    /// SPED Fiscal record C197, with the fixed code in REG.
    /// </summary>
    public class RegC197
    {
        public string REG { get { return "C197"; } }
        public string COD_AJ { get; set; }
        public string DESCR_COMPL_AJ { get; set; }
        public string COD_ITEM { get; set; }
        public string VL_BC_ICMS { get; set; }
        public string ALIQ_ICMS { get; set; }
        public string VL_ICMS { get; set; }
        public string VL_OUTROS { get; set; }
    }
}
