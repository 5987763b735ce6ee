/*
 * Chaves holds three string keys, filled through the three-argument constructor or the setters.
 * Struturas has no members.
 */
namespace WsPBM.Gerenciadores
{
    public class Chaves
    {
        public string Chave1 { get; set; }

        public string Chave2 { get; set; }

        public string Chave3 { get; set; }


        public Chaves( string Ch1, string Ch2, string Ch3 )
        {
            Chave1 = Ch1;
            Chave2 = Ch2;
            Chave3 = Ch3;
        }

        public Chaves()
        {
            
        }
    }

    public class Struturas
    {
        
    }
}
