/*
 * Holds a C490 record. Unlike C180 and C380, COD_MOD is declared after the two date fields here.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoC
{
    public class RegC490
    {
        public string REG { get { return "C490"; } }

        public string DT_DOC_INI { get; set; }
        public string DT_DOC_FIN { get; set; }
        public string COD_MOD { get; set; }

    }
}
