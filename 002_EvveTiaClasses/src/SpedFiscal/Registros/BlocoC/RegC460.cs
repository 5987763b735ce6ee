/*
 * Data holder for record "C460": COD_MOD, COD_SIT, the dates, the values, CPF_CNPJ and NOM_ADQ are
 * strings. This class names its field CPF_CNPJ, whereas RegC350 uses CNPJ_CPF.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.BlocoC
{
    public class RegC460
    {
        public string REG { get; } = "C460";
        public string COD_MOD { get; set; }
        public string COD_SIT { get; set; }
        public string NUM_DOC { get; set; }
        public string DT_DOC { get; set; }
        public string VL_DOC { get; set; }
        public string VL_PIS { get; set; }
        public string VL_COFINS { get; set; }
        public string CPF_CNPJ { get; set; }
        public string NOM_ADQ { get; set; }
    }
}
