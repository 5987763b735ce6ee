/*
 * Data holder for record "C350": all eleven fields after REG, including DT_DOC, CNPJ_CPF and the
 * value fields, are strings stored without parsing or checks.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.BlocoC
{
    public class RegC350
    {
        public string REG { get; } = "C350";
        public string SER { get; set; }
        public string SUB_SER { get; set; }
        public string NUM_DOC { get; set; }
        public string DT_DOC { get; set; }
        public string CNPJ_CPF { get; set; }
        public string VL_MERC { get; set; }
        public string VL_DOC { get; set; }
        public string VL_DESC { get; set; }
        public string VL_PIS { get; set; }
        public string VL_COFINS { get; set; }
        public string COD_CTA { get; set; }
    }
}
