/*
 * Holds the certificate text in a single X509Certificate element.
 */
namespace EvveTia.Classes.Notas.NFE
{
    public class X509Data
    {
        public string X509Certificate { get; set; }
    }
}
