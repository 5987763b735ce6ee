/*
 * Plain holder of five strings, cUF through IE, with no serialization attributes.
 */
namespace EvveTia.Classes.Notas.NFE
{
    public class ideDec
    {
        public string cUF { get; set; }
        public string tpAmb { get; set; }
        public string verProc { get; set; }
        public string CNPJ { get; set; }
        public string IE { get; set; }
    }
}
