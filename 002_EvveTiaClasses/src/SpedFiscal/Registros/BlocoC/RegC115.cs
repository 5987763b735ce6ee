/*
 * Data holder for record "C115", with two parallel groups, the _COL and _ENTG fields. Each group
 * has CNPJ, IE, CPF and COD_MUN as strings, and the class does no length or format checks.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.BlocoC
{
    public class RegC115
    {
        public string REG { get; } = "C115";
        public string IND_CARGA { get; set; }
        public string CNPJ_COL { get; set; }
        public string IE_COL { get; set; }
        public string CPF_COL { get; set; }
        public string COD_MUN_COL { get; set; }
        public string CNPJ_ENTG { get; set; }
        public string IE_ENTG { get; set; }
        public string CPF_ENTG { get; set; }
        public string COD_MUN_ENTG { get; set; }
    }
}
