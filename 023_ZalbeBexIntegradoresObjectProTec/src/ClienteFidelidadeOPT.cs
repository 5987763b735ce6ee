/*
 * Carries the customer record that GetClienteAsync deserializes from the service's JSON reply,
 * each lowercase property filled from the JSON key of the same name.
 */
namespace ZalbeBex.Integradores.ObjectProTecnologia
{
	public class ClienteFidelidadeOPT
	{
		public int id { get; set; }
		public string cnpj { get; set; }
		public string cpf { get; set; }
		public string cartao { get; set; }
		public string nome { get; set; }
		public int sexo { get; set; }
		/// <summary>
		/// Not nullable, so a reply without nascimento leaves DateTime.MinValue.
		/// </summary>
		public System.DateTime nascimento { get; set; }
		public string email { get; set; }
		public string fone1 { get; set; }
		public string fone2 { get; set; }
		public string fone3 { get; set; }
		public string tlog { get; set; }
		public string logradouro { get; set; }
		public string num { get; set; }
		public string compl { get; set; }
		public string bairro { get; set; }
		public string cidade { get; set; }
		public string uf { get; set; }
		public string cpf_vend { get; set; }
	}
}
