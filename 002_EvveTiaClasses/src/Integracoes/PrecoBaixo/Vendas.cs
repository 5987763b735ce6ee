/*
 * Two data shapes: payment totals per payment type and per-employee sales figures.
 */
using Newtonsoft.Json;

namespace EvveTia.Classes.Integracoes.PrecoBaixo
{
    public class Vendas
    {
        public string tipoPagamento { get; set; }
        public float valor { get; set; }
        public float valorInformado { get; set; }
        public float sangria { get; set; }
        public float recebimento { get; set; }
        public float diferenca { get; set; }
        /// <summary>
        /// JsonIgnore leaves devolucao out of the JSON text built by Json.NET, though it remains
        /// usable in code.
        /// </summary>
        [JsonIgnore]
        public float devolucao { get; set; }
    }

    public class Colaborador
    {
        public string colaborador { get; set; }
        public float atendimentos { get; set; }
        public float pontos { get; set; }
        public float totalVendas { get; set; }
        public float perfil { get; set; }
        public string cpf { get; set; }
        public float ticketMedio { get; set; }
    }
}
