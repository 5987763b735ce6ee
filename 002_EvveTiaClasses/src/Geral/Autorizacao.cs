/*
 * Value type carrying an authorization result (allowed flag, number, current balance, name,
 * message and company); assignment copies it.
 */
namespace EvveTia.Classes.Geral
{
    public struct Autorizacao
    {
        public bool Autorizado { get; set; }
        public long Numero { get; set; }
        public decimal SaldoAtual { get; set; }
        public string Nome { get; set; }
        public string Mensagem { get; set; }
        public string Empresa { get; set; }
    }   
}
