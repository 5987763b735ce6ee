/*
 * Holds REG "0208", which no setter can change, and three free string fields.
 */
namespace EvveTia.Classes.SpedContrib.Registros.Bloco0
{
    public class Reg0208
    {
        public string REG { get { return "0208"; } }
        public string COD_TAB { get; set; }
        public string COD_GRU { get; set; }
        public string MARCA_COM { get; set; }
    }
}
