/*
 * Reply shape for remove-returned calls: a success flag and a message.
 */
namespace EvveTia.Classes.iMendes.Servicos.RemoveDevolvidos
{
    public class Retorno
    {
        public bool sucesso { get; set; }
        public string mensagem { get; set; }
    }
}
