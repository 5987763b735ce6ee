/*
 * Holds only the constant REG "A010" and a settable CNPJ string.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoA
{
    public class RegA010
    {
        public string REG { get { return "A010"; } }
        public string CNPJ { get; set; }
    }
}
