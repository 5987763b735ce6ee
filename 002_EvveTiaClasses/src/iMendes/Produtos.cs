/*
 * A product id entry in a RemoveDevolvidos product list.
 */
namespace EvveTia.Classes.iMendes
{
    public class Produtos
    {
        public int Id { get; set; }
    }
}
