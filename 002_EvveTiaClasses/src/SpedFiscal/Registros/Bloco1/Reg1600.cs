/*
 * Holds a 1600 record: a fixed REG code with COD_PART, TOT_CREDITO and TOT_DEBITO as strings.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.Bloco1
{
    public class Reg1600
    {
        public string REG { get { return "1600"; } }
        public string COD_PART { get; set; }
        public string TOT_CREDITO { get; set; }
        public string TOT_DEBITO { get; set; }
    }
}
