/*
 * Gathers the enums and plain data classes used to report controlled-product movements and build
 * the balance reports. TipoMov numbers are explicit, so casting to or from int maps straight to
 * the stored codes, while the other enums here have no members. The classes are mutable property
 * bags, mostly text, filled by callers and read by reports.
 */
namespace EvveTia.Classes.Sngpc
{
    /// <summary>Kind of a controlled-product movement (Tipo_Mov: 1 invoice in, 2 prescription, 3 loss).</summary>
    public enum TipoMov { Entrada = 1, Saida = 2, Perda = 3, NotaSaida = 4, Inventario = 5 }

    /// <summary>
    /// No members: only casts give values, and ToString of any value prints its digits.
    /// </summary>
    public enum TipoReceita { }

    public enum TipoUnidade { }

    public enum TipoSexo { }

    public enum TipoClasseTerapeutica { }

    /// <summary>Stock movement of a controlled product to report.</summary>
    public class InfoMovimentacoes
    {
        public int Aconfirmar { get; set; }
        public string CodProduto { get; set; }
        public string DataMov { get; set; }
        public int Id { get; set; }
        public string Lote { get; set; }
        public string NomeProduto { get; set; }
        public string NumDocumento { get; set; }
        public string Pessoa { get; set; }
        public string Quantidade { get; set; }
        /// <summary>
        /// (TipoMov)6 still casts but matches no named member.
        /// </summary>
        public TipoMov TipoMov { get; set; }
    }
}

namespace EvveTia.Classes.Sngpc.Relatorios.Modelos
{
    /// <summary>One purchase line of the quarterly balance.</summary>
    public class ProdutoAquisicao
    {
        public string Apresentacao { get; set; }
        public string CNPJ { get; set; }
        public string CodDCB { get; set; }
        public string DescricaoDCB { get; set; }
        public string DescricaoProduto { get; set; }
        public string NomeEmpresa { get; set; }
        public string NumeroNotaFiscal { get; set; }
        /// <summary>
        /// The quantity is text, so totals must parse it first.
        /// </summary>
        public string QuantidadeCompra { get; set; }
    }

    /// <summary>One movement line of the balance and error reports.</summary>
    public class ProdutoMovimentacao
    {
        public string CodEmpresa { get; set; }
        public string DataMov { get; set; }
        public string DescErro { get; set; }
        public string NumDocumentoMov { get; set; }
        public string TipoErro { get; set; }
    }
}

namespace EvveTia.Classes.Sngpc.Helpers { }
