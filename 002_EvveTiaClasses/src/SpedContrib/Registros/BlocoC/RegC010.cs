/*
 * Fixed REG "C010" with CNPJ and IND_ESCRI, both settable and null by default.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoC
{
    public class RegC010
    {
        public string REG { get { return "C010"; } }
        public string CNPJ { get; set; }
        public string IND_ESCRI { get; set; }
    }
}
