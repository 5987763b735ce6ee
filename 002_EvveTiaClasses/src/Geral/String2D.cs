/*
 * Holds one key object paired with two value objects, all typed as object.
 */
namespace EvveTia.Classes.Geral
{
    public class String2D
    {
        public object Chave { get; set; }
        public object Valor1 { get; set; }
        public object Valor2 { get; set; }
    }
}
