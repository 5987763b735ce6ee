/*
 * Holds an integer key paired with one integer value.
 */
namespace EvveTia.Classes.Geral
{
    public class Int2D
    {



        public int Chave
        {
            get;
            set;
        }

        public int Valor1
        {
            get;
            set;
        }

    }
}
