/*
 * Holds a 1110 record with string fields only. DT_DOC and QTD are text rather than a date and a
 * number, so this class applies no formatting or parsing to them.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.Bloco1
{
    public class Reg1110
    {
        public string REG { get { return "1110"; } }
        public string COD_PART { get; set; }
        public string COD_MOD { get; set; }
        public string SER { get; set; }        
        public string NUM_DOC { get; set; }
        public string DT_DOC { get; set; }
        public string CHV_NFE { get; set; }
        public string NR_MEMO { get; set; }
        public string QTD { get; set; }
        public string UNID { get; set; }        
    }
}
