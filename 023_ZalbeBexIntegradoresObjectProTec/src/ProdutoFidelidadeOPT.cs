/*
 * One sold item that GravaVendaProdutoFidelidadeAsync posts as the JSON body, property names
 * becoming keys; dtocorrencia goes as a preformatted string.
 */
namespace ZalbeBex.Integradores.ObjectProTecnologia
{
	public class ProdutoFidelidadeOPT
	{
		public string cnpj { get; set; }
		public string cpf_clie { get; set; }
		public string cpf_vend { get; set; }
		public string dtocorrencia { get; set; }
		public int legado { get; set; }
		public string ean { get; set; }
		public decimal quant { get; set; }
		public decimal desco { get; set; }
		public decimal valor { get; set; }
		public string origem { get; set; }
	}
}
