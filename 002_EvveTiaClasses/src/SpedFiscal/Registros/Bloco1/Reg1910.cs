/*
 * Holds a 1910 record; DT_INI and DT_FIN are strings here, not DateTime values as in Reg0205.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.Bloco1
{
    public class Reg1910
    {
        public string REG { get { return "1910"; } }
        public string DT_INI { get; set; }
        public string DT_FIN { get; set; }
    }
}
