/*
 * Holds an M215 record as nine settable strings. REG uses an expression-bodied getter but, like
 * the block-bodied ones, returns a constant. M615 has the same field list.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoM
{
    public class RegM215
    {
        public string REG { get => "M215"; }
        public string IND_AJ_BC { get; set; }
        public string VL_AJ_BC { get; set; }
        public string COD_AJ_BC { get; set; }
        public string NUM_DOC { get; set; }
        public string DESCR_AJ_BC { get; set; }
        public string DT_REF { get; set; }
        public string COD_CTA { get; set; }
        public string CNPJ { get; set; }
        public string INFO_COMPL { get; set; }
    }
}
