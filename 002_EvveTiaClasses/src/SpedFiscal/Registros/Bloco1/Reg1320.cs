/*
 * Holds a 1320 record of ten settable strings. CNPJ_INTERV and CPF_INTERV are independent
 * properties, and this class does not check their content or how they relate to each other.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.Bloco1
{
    public class Reg1320
    {
        public string REG { get { return "1320"; } }
        public string NUM_BICO { get; set; }        
        public string NR_INTERV { get; set; }
        public string MOT_INTERV { get; set; }
        public string NOM_INTERV { get; set; }
        public string CNPJ_INTERV { get; set; }
        public string CPF_INTERV { get; set; }
        public string VAL_FECHA { get; set; }
        public string VAL_ABERT { get; set; }
        public string VOL_AFERI { get; set; }
        public string VOL_VENDAS { get; set; }
    }
}
