/*
 * PISNT group with a single CST string.
 */
namespace EvveTia.Classes.Notas.NFE
{
    public class PISNT
    {
        public string CST { get; set; }
    }
}
