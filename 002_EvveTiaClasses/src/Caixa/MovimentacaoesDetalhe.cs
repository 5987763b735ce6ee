using DalviZa.Db;
using System;

namespace EvveTia.Classes.Caixa
{
    /// <summary>
    /// Maps this record to the cash entries table Caixa.[lancamentoscaixa], so property names
    /// should match its columns.
    /// </summary>
    [DataBase(NOME = "Caixa.[lancamentoscaixa]")]
    public class MovimentacaoesDetalhe
    {
        /// <summary>
        /// Codigo de Lançamento de Caixa
        /// </summary>
        public int CodMovimentacao { get; set; }
        /// <summary>
        /// Loja onde o lançamento foi efetuado
        /// </summary>
        public int CodLoja { get; set; }
        /// <summary>
        /// Data onde o lançamento foi efetuado
        /// </summary>
        public DateTime Data { get; set; }
        /// <summary>
        /// Pessoa que efetuou o lançamento
        /// </summary>
        public int? CodPessoa { get; set; }

        /// <summary>
        /// Name of the person in CodPessoa, which is nullable, so an entry may have no person.
        /// </summary>
        public string NomePessoa { get; set; }
        /// <summary>
        /// Forma de Pagamento do lançamento
        /// </summary>
        public int CodFormaPagamento { get; set; }

        /// <summary>
        /// Name of the payment method in CodFormaPagamento.
        /// </summary>
        public string NomeFormaPagamento { get; set; }

        public int CodOperador { get; set; }

        public MovimentacaoesDetalhe()
        {
        }
    }
}
