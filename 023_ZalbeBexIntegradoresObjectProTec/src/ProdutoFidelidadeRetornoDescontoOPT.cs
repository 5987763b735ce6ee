/*
 * Discount reply for one EAN that GetProdutoFidelidadeRetornoDescontoAsync fills from same-named
 * JSON keys.
 */
namespace ZalbeBex.Integradores.ObjectProTecnologia
{
	public class ProdutoFidelidadeRetornoDescontoOPT
	{
		public string ean { get; set; }
		public string produto { get; set; }
		public decimal desconto { get; set; }
		public decimal pmc { get; set; }
		public string origem { get; set; }
	}
}
