/*
 * Data holder for record "C175": CNPJ and CHASSI_VEIC are stored as given, with no length or
 * format check.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.BlocoC
{
    public class RegC175
    {
        public string REG { get; } = "C175";
        public string IND_VEIC_OPER { get; set; }
        public string CNPJ { get; set; }
        public string UF { get; set; }
        public string CHASSI_VEIC { get; set; }
    }
}
