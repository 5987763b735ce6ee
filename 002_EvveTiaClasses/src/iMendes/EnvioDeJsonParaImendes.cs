/*
 * Posts a service request object as JSON to one of two iMendes endpoints and deserializes the
 * reply into the caller's type. EnviarJsonParaIMendes validates the store's company data first,
 * selects the URL from the object's consultation type, writes the UTF-8 body and reads the whole
 * response. When the S_SALVEARQUIVOSIMENDES setting is "1", the request and reply texts are also
 * saved to disk.
 */
using DalviZa.Util;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Text;

namespace EvveTia.Classes.iMendes
{
    public class EnvioDeJsonParaIMendes
    {             
        /// <summary>
        /// The base address comes from the "iMendes.Url" app setting. When the key is absent, the
        /// built-in default is used.
        /// </summary>
        private static readonly string _urlBase = System.Configuration.ConfigurationManager.AppSettings["iMendes.Url"] ?? @"http://consultatributos.com.br:8080";
        /// <summary>
        /// Maps each consultation type to its endpoint path. A type missing from this map throws
        /// KeyNotFoundException when its URL is looked up.
        /// </summary>
        private static readonly Dictionary<EnumTipoDeConsultaIMendes, string> _dicionarioUrlDeServicos = new Dictionary<EnumTipoDeConsultaIMendes, string>
        {
            { EnumTipoDeConsultaIMendes.ConsultaEnviaRecebeDados, _urlBase + @"/api/v1/public/EnviaRecebeDados"},
            { EnumTipoDeConsultaIMendes.ConsultaRegrasFiscais, _urlBase + @"/api/v1/public/RegrasFiscais" }            
        };

        public TTipoDeRetorno EnviarJsonParaIMendes<TTipoDeRetorno>(IServicoImendes objetoParaEnvio)
        {
            TTipoDeRetorno retorno = default(TTipoDeRetorno);
            try
            {
                // Validation throws ValidacaoImendesException before any JSON is built or any
                // request is made.
                ValidadorDeDadosImendes.ValideDadosParaConsultarImendes();

                string jsonEnvio = ConvertaObjetoParaJson(objetoParaEnvio);
                byte[] bytesDoJsonDeEnvio = Encoding.UTF8.GetBytes(jsonEnvio);                                

                WebRequest request = ConfigureRequisicaoWeb(objetoParaEnvio.enumTipoDeConsultaImendes);

                using (Stream stream = request.GetRequestStream())
                {
                    stream.Write(bytesDoJsonDeEnvio, 0, bytesDoJsonDeEnvio.Length);
                    stream.Close();
                }
                

                string jsonDoRetorno = string.Empty;
                // HttpWebRequest.GetResponse throws WebException for error status codes, so only
                // successful replies reach deserialization.
                using (WebResponse response = request.GetResponse())
                {
                    Stream stream = response.GetResponseStream();
                    StreamReader leitorDoRetorno = new StreamReader(stream);

                    jsonDoRetorno = leitorDoRetorno.ReadToEnd();
                    retorno = JsonConvert.DeserializeObject<TTipoDeRetorno>(jsonDoRetorno);

                    stream.Close();
                    response.Close();
                }

                // The files are written only after a reply has been read, so failed requests leave
                // no files.
                if (ConfiguracaoGeral.S_SALVEARQUIVOSIMENDES == "1")
                {
                    SalvadorDeArquivosImendes.SalveArquivosEmJson(jsonEnvio, jsonDoRetorno, objetoParaEnvio.enumTipoDeServicoImendes);
                }

                return retorno;
            }
            catch (Exception exc)
            {
                throw exc;
            }
        }
             

        private WebRequest ConfigureRequisicaoWeb(EnumTipoDeConsultaIMendes enumTipoServico)
        {      
            HttpWebRequest requisicao = WebRequest.CreateHttp(ObtenhaUrlDoServicoIMendes(enumTipoServico));

            requisicao.Method = "POST";
            // Authentication travels in the login and senha headers rather than in the JSON body.
            requisicao.Headers.Add("login", "<LOGIN_IMENDES>");
            requisicao.Headers.Add("senha", "<SENHA_IMENDES>");
            requisicao.ContentType = "application/json";

            return requisicao;
        }

        private string ObtenhaUrlDoServicoIMendes(EnumTipoDeConsultaIMendes enumTipoDeServicoIMendes)
        {
            return _dicionarioUrlDeServicos[enumTipoDeServicoIMendes];
        }      

        public string ConvertaObjetoParaJson(object objeto)
        {
            return JsonConvert.SerializeObject(objeto);
        }        
    }
}
