namespace EvveTia.Classes.SpedFiscal.Registros.BlocoK
{
    /// <summary>
    /// SPED Fiscal record K001, with the fixed code in REG.
    /// </summary>
    public class RegK001
    {
        public string REG { get { return "K001"; } }
        public string IND_MOV { get; set; }
    }
}
