namespace EvveTia.Classes.SpedFiscal.Registros.BlocoG
{
    /// <summary>
    /// SPED Fiscal record G001, with the fixed code in REG.
    /// </summary>
    public class RegG001
    {
        public string REG { get { return "G001"; } }
        public string IND_MOV { get; set; }
    }
}
