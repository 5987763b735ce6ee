/*
 * Declares financial types: the origin and transaction-type enums, Saldo, a holder of
 * double-valued totals for a period, and EnumDadosBancarios, whose values index the columns of a
 * bank-data row.
 */
namespace EvveTia.Classes.Financeiro
{
    public enum EnumOrigemConta { }

    public enum EnumTipoDeTransacao { }

    /// <summary>Balance of the accounts over a period.</summary>
    public class Saldo
    {
        public double CreditoReal { get; set; }
        public double CreditosVencidos { get; set; }
        public double DebitoReal { get; set; }
        public double DebitosVencidos { get; set; }
        public double SaldoAnterior { get; set; }
        public double SaldoAtual { get; set; }
        public double SaldoRAnterior { get; set; }
        public double SaldoReal { get; set; }
        public double TotalCreditos { get; set; }
        public double TotalDebitos { get; set; }
    }
}

namespace EvveTia.Classes.Financeiro
{
    /// <summary>Column positions of the DadosBancarios select (CarregarDadosBancarios).</summary>
    public enum EnumDadosBancarios
    {
        /// <summary>
        /// Values are ordinal positions in the select's column list, so reordering that select
        /// means renumbering these. For example, AGENCIA = 2 reads the third column.
        /// </summary>
        CODIGO = 0, BANCO = 1, AGENCIA = 2, AG_DIGITO = 3, CONTA = 4, CONTA_DIGITO = 5, CONVENIOPAG = 6, CARTEIRA = 7,
        NOSSO_INI = 8, NOSSO_FIM = 9, NOSSO_ATU = 10, TIPO_EMISSAO_REC = 11, DIGITO_AGCONTA = 12, CONVENIOREC = 13
    }
}
