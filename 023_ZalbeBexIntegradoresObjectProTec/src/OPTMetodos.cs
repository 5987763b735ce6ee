/*
 * Calls the loyalty service of one associated network over HTTP: customer lookup, product discount
 * lookup and posting a sold item. Each method resolves the network's base address and bearer token
 * through GetRedeAssociada, opens its own HttpClient with a JSON Accept header and calls a
 * versioned path. It turns an unexpected status into an Exception whose message is that status's
 * description from TrataRetornoErro.
 */
using Newtonsoft.Json;
using System;
using System.Net;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Threading.Tasks;

namespace ZalbeBex.Integradores.ObjectProTecnologia
{
	public class OPTMetodos
	{
        public async Task<ClienteFidelidadeOPT> GetClienteAsync(string cnpjLoja, string numeroCliente, RedeAssociativa redeAssociativa)
        {
            var rede = RedeAssociativaOPT.GetRedeAssociada(redeAssociativa);

            string urlRede = rede.Url;

            // Strips punctuation so the service gets digits only, e.g. 12.345.678/0001-90 becomes
            // 12345678000190 and 123.456.789-09 becomes 12345678909; a null argument throws before
            // any request is sent.
            string parametros = $"cnpj={cnpjLoja.Replace(".", "").Replace("-", "").Replace("/", "")}&numero={numeroCliente.Replace(".", "").Replace("-", "")}";

            using (HttpClient client = new HttpClient())
            {
                client.DefaultRequestHeaders.Accept.Add(new MediaTypeWithQualityHeaderValue("application/json"));

                client.DefaultRequestHeaders.Authorization = new AuthenticationHeaderValue("Bearer", rede.TokenAutorizacao);

                HttpResponseMessage response = await client.GetAsync(urlRede + $"/v3/cliente?{parametros}");
                // Any 2xx status passes here, unlike the other two methods.
                if (!response.IsSuccessStatusCode)
                    throw new Exception(TrataRetornoErro.RetornaErroStatusOPT((StatusCodeRetorno)response.StatusCode));

                string clienteFidelidadeOPT = await response.Content.ReadAsStringAsync();

                // A JSON null body yields a null result rather than an exception.
                return JsonConvert.DeserializeObject<ClienteFidelidadeOPT>(clienteFidelidadeOPT);
            }
        }

        public async Task<ProdutoFidelidadeRetornoDescontoOPT> GetProdutoFidelidadeRetornoDescontoAsync(string cnpjLoja, string numeroCliente, string ean, RedeAssociativa redeAssociativa)
        {
            var rede = RedeAssociativaOPT.GetRedeAssociada(redeAssociativa);
            string urlRede = rede.Url;

            // Same cleaning as the customer lookup, but the customer number is sent as cpf and the
            // EAN goes through unchanged.
            string parametros = $"cnpj={cnpjLoja.Replace(".", "").Replace("-", "").Replace("/", "")}&cpf={numeroCliente.Replace(".", "").Replace("-", "")}&ean={ean}";

            using (HttpClient client = new HttpClient())
            {
                client.DefaultRequestHeaders.Accept.Add(new MediaTypeWithQualityHeaderValue("application/json"));

                client.DefaultRequestHeaders.Authorization = new AuthenticationHeaderValue("Bearer", rede.TokenAutorizacao);

                HttpResponseMessage response = await client.GetAsync(urlRede + $"/v2/produto?{parametros}");
                // Only 200 counts as success, so a 204 with no content throws.
                if (response.StatusCode != HttpStatusCode.OK)
                    throw new Exception(TrataRetornoErro.RetornaErroStatusOPT((StatusCodeRetorno)response.StatusCode));

                string resultado = await response.Content.ReadAsStringAsync();

                return JsonConvert.DeserializeObject<ProdutoFidelidadeRetornoDescontoOPT>(resultado);
            }
        }

        /// <summary>
        /// Being async void, it gives callers no task to await; a non-202 reply raises its
        /// exception outside the caller's try blocks.
        /// </summary>
        public async void GravaVendaProdutoFidelidadeAsync(ProdutoFidelidadeOPT produtoFidelidadeOPT, RedeAssociativa redeAssociativa)
        {
            var rede = RedeAssociativaOPT.GetRedeAssociada(redeAssociativa);
            string urlRede = rede.Url;

            using (HttpClient client = new HttpClient())
            {
                client.DefaultRequestHeaders.Add("Versao", "1.0.0.0");
                client.DefaultRequestHeaders.Accept.Add(new MediaTypeWithQualityHeaderValue("application/json"));

                client.DefaultRequestHeaders.Authorization = new AuthenticationHeaderValue("Bearer", rede.TokenAutorizacao);

                HttpResponseMessage response = await client.PostAsJsonAsync(urlRede + $"/v1/produto?", produtoFidelidadeOPT);

                // Only 202 passes; a 200 or 201 reply still throws.
                if (response.StatusCode != HttpStatusCode.Accepted)
                    throw new Exception(TrataRetornoErro.RetornaErroStatusOPT((StatusCodeRetorno)response.StatusCode));
            }
        }
    }
}
