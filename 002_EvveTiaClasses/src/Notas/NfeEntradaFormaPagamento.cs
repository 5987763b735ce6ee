/*
 * Two persistence classes for the payment data of incoming invoices in DETNEW. A payment row is
 * keyed by launch number, company and invoice key, and its fields are tagged with the indPag,
 * tPag, vPag and vTroco NF-e elements. A card row adds integration type, acquirer CNPJ and brand
 * to that key. The classes point at each other: a payment lists its cards, and each card refers
 * back to its payment. No logic lives here.
 */
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Config;
using EvveTia.Classes.Validacoes;
using DalviZa.Db;
using System.Collections.Generic;
using System.Runtime.CompilerServices;

namespace EvveTia.Classes.Notas
{
    [DataBase(NOME = "DETNEW..")]
    public class NfeEntradaFormaPagamento
    {
        [Coluna(CHAVE_PRIMARIA = true)]
        public long NumLanc { get; set; }

        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodEmpresa { get; set; }

        [Coluna(CHAVE_PRIMARIA = true)]
        public string ChaveNfe { get; set; }

        [Coluna(CAMPO_NFE = "indPag")]
        public string IndicadorFormaPagamento { get; set; }

        [Coluna(CAMPO_NFE = "tPag")]
        public string FormaPagamento { get; set; }

        [Coluna(CAMPO_NFE = "vPag")]
        public float Pagamento { get; set; }

        [Coluna(CAMPO_NFE = "vTroco")]
        public float Troco { get; set; }

        /// <summary>
        /// Carries no Coluna attribute and links the card rows belonging to this payment.
        /// </summary>
        public List<NfeEntradaFormaPagamentoCartao> ListaCartoes { get; set; }
    }

    [DataBase(NOME = "DETNEW..")]
    public class NfeEntradaFormaPagamentoCartao
    {
        [Coluna(CHAVE_PRIMARIA = true)]
        public long NumLanc { get; set; }

        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodEmpresa { get; set; }

        [Coluna(CHAVE_PRIMARIA = true)]
        public string ChaveNfe { get; set; }

        /// <summary>
        /// The card key also includes tpIntegra, CNPJ and tBand. Two cards of one payment that
        /// differ only in cAut therefore share a key.
        /// </summary>
        [Coluna(CHAVE_PRIMARIA = true, CAMPO_NFE = "tpIntegra")]
        public string Itegracao { get; set; }

        [Coluna(CHAVE_PRIMARIA = true, CAMPO_NFE = "CNPJ")]
        public string Credenciadora { get; set; }

        [Coluna(CHAVE_PRIMARIA = true, CAMPO_NFE = "tBand")]
        public string Bandeiras { get; set; }

        [Coluna(CAMPO_NFE = "cAut")]
        public string NumeroOperacao { get; set; }

        public NfeEntradaFormaPagamento NfeEntradaFormaPagamento { get; set; }
    }
}
