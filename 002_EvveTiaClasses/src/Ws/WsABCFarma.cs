/*
 * Asks the ABCFarma service for one page of its product list: an instance keeps the store's
 * credentials, and Consultar posts them with the page number as an HTML form and deserializes the
 * JSON reply into RetornoABCFarma, whose erro or sucesso part holds the outcome. Nothing here
 * walks through pages; to get the whole list, call Consultar once per page up to total_paginas.
 * The address is a static, shared setting.
 */
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Configuration;
using System.Net;
using System.Text;
using Newtonsoft.Json;

namespace EvveTia.Classes.Ws { internal static class NamespaceWs { } }

namespace EvveTia.Classes.Ws.ABCFarma
{
    /// <summary>
    /// Client of the ABCFarma price-list service: posts the store's login and the page wanted and reads
    /// the JSON answer (an error or one page of products). The address comes from the appSettings key
    /// "WsABCFarma.Url".
    /// </summary>
    public class WsABCFarma
    {
        /// <summary>
        /// Set once in the constructor and sent unchanged, without checks, on every Consultar call.
        /// </summary>
        private readonly string cnpjCliente;
        private readonly string senhaCliente;
        private readonly string cnpjSoftwareHouse;

        /// <summary>
        /// Initialized once from appSettings when the class is first used and shared by all
        /// instances; assigning it redirects every client, and it is null if the key is missing.
        /// </summary>
        public static string Url { get; set; } = ConfigurationManager.AppSettings["WsABCFarma.Url"];

        public WsABCFarma(string cnpjCliente, string senhaCliente, string cnpjSoftwareHouse)
        {
            this.cnpjCliente = cnpjCliente;
            this.senhaCliente = senhaCliente;
            this.cnpjSoftwareHouse = cnpjSoftwareHouse;
        }

        public RetornoABCFarma Consultar(short pagina)
        {
            // Checked before any network work, so an unset address fails with this exception.
            if (string.IsNullOrEmpty(Url)) throw new InvalidOperationException("Endereço do serviço ABCFarma não configurado (WsABCFarma.Url).");
            using (var client = new WebClient { Encoding = Encoding.UTF8 })
            {
                // UploadValues sends these as a form-encoded POST body; the page goes as decimal
                // text, e.g. 3 becomes "3".
                var campos = new NameValueCollection
                {
                    { "cnpj_cpf", cnpjCliente }, { "senha", senhaCliente }, { "cnpj_sh", cnpjSoftwareHouse }, { "pagina", pagina.ToString() }
                };
                // The reply is decoded as UTF-8 whatever charset the server declares; HTTP error
                // statuses raise WebException, JSON of the wrong shape throws from Json.NET, and
                // an empty body returns null.
                var json = Encoding.UTF8.GetString(client.UploadValues(Url, "POST", campos));
                return JsonConvert.DeserializeObject<RetornoABCFarma>(json);
            }
        }
    }

    public class RetornoABCFarma
    {
        public ErroABCFarma erro { get; set; }
        public SucessoABCFarma sucesso { get; set; }
    }

    public class ErroABCFarma
    {
        public string error_code { get; set; }
        public string error_message { get; set; }
    }

    public class SucessoABCFarma
    {
        public short total_paginas { get; set; }
        public short pagina { get; set; }
        /// <summary>
        /// Starts as an empty list, so JSON without data keeps it empty; an explicit null in the
        /// JSON replaces it with null.
        /// </summary>
        public List<ProdutoABCFarma> data { get; set; } = new List<ProdutoABCFarma>();
    }

    /// <summary>One product of a page; prices and quantities come as text with a dot decimal separator.</summary>
    public class ProdutoABCFarma
    {
        public string ID_PRODUTO { get; set; }
        public string ID_REGIME_PRECO { get; set; }
        public string ID_FABRICANTE { get; set; }
        public string NOME_FABRICANTE { get; set; }
        public string NOME { get; set; }
        public string DESCRICAO { get; set; }
        public string QTD_EMBALAGEM { get; set; }
        public string PERCENTUAL_IPI { get; set; }
        public string DATA_VIGENCIA { get; set; }
        public string EAN { get; set; }
        public string ID_LCCT { get; set; }
        public string COMPOSICAO { get; set; }
        public string REGISTRO_ANVISA { get; set; }
        public string PF_17 { get; set; }
        public string PMC_17 { get; set; }
        public string PF_18 { get; set; }
        public string PMC_18 { get; set; }
        public string PF_20 { get; set; }
        public string PMC_20 { get; set; }
        public string ID_TIPO_PRODUTO { get; set; }
        public string NCM { get; set; }
        public string DCB { get; set; }
        public string CAS { get; set; }
        public string ATC_CODE { get; set; }
        public string CLASSE_TERAPEUTICA { get; set; }
        public string ID_TARJA { get; set; }
        public string PORTARIA_344_98 { get; set; }
        public string TISS_TUSS { get; set; }
        public string CONFAZ_87 { get; set; }
        public string CAP { get; set; }
    }
}
