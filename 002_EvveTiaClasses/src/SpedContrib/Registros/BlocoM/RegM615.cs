/*
 * Holds an M615 record with the nine-field layout of M215. REG here uses a block-bodied getter,
 * which returns its constant just as M215's expression-bodied one does.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoM
{
    public class RegM615
    {
        public string REG { get { return "M615"; } }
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
