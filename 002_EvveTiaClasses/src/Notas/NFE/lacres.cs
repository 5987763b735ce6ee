/*
 * Single-string lacres entry holding nLacre.
 */
namespace EvveTia.Classes.Notas.NFE
{
    public class lacres
    {
        public string nLacre { get; set; }
    }
}
