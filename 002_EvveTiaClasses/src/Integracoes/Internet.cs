/*
 * Sends data by HTTP POST and turns the JSON reply into a result object. PostPrecoBaixo serializes
 * its payload to JSON, saves a copy to a text file on disk, then sends the JSON as the single form
 * field dados and maps the reply to MensagemRetorno. The second method runs in one of two modes.
 * With no payload it asks for a token using cnpj and password form fields; otherwise it posts the
 * payload as JSON under a releases key. In both modes it returns RetornoApiToken with the HTTP
 * status filled in. Neither method keeps state between calls.
 */
using EvveTia.Classes.Integracoes.ClienteMelhorCompra;
using Newtonsoft.Json;
using System;
using System.IO;
using System.Net;
using System.Text;

namespace EvveTia.Classes.Integracoes
{
    public class Internet
    {
        public static MensagemRetorno PostPrecoBaixo<T>(string url, T dadosPost)
        {
            string dados = JsonConvert.SerializeObject(dadosPost);

            try
            {
                string strCaminhoSalvar = @"C:\SOLDAREN\ArquivosRmd";
                // The dd-MM-yyyy date in the name gives one file per day, so a later call on the
                // same day replaces the earlier copy.
                string strNomeArquivo = @"\Rmd " + DateTime.Now.ToString("dd-MM-yyyy") + ".txt";

                if (!Directory.Exists(strCaminhoSalvar))
                {
                    Directory.CreateDirectory(strCaminhoSalvar);
                }
                if (File.Exists(strCaminhoSalvar + strNomeArquivo))
                {
                    File.Delete(strCaminhoSalvar + strNomeArquivo);
                }

                File.WriteAllText(strCaminhoSalvar + strNomeArquivo, dados);
            }
            catch { }

            try
            {
                // The JSON is URL-encoded and sent as the value of one form field, matching the
                // form-urlencoded content type set below.
                byte[] parameters = Encoding.UTF8.GetBytes($"dados={WebUtility.UrlEncode(dados)}");

                var request = WebRequest.CreateHttp(url);

                if (request != null)
                {
                    request.Method = "POST";
                    request.ContentType = "application/x-www-form-urlencoded";
                    request.ContentLength = parameters.Length;
                    request.Accept = "application/json";

                    using (var stream = request.GetRequestStream())
                    {
                        stream.Write(parameters, 0, parameters.Length);
                        stream.Close();
                    }

                    // These HTTP status codes are handed to IN with the response code; for them
                    // the else branch returns MensagemRetorno.Erro built from the code instead of
                    // parsing the body.
                    var validaRetorno = new int[] { 302, 400, 403, 404, 408 };

                    using (var response = request.GetResponse())
                    {
                        var responseStream = response.GetResponseStream();
                        var enc = new StreamReader(responseStream, Encoding.GetEncoding("UTF-8"));
                        var responseString = enc.ReadToEnd();
                        // The body is read to a string before the status is checked, so both
                        // branches work from an already consumed stream.
                        responseStream.Close();

                        HttpWebResponse resp = (HttpWebResponse)response;

                        if (!DalviZa.Util.Extensoes.IN((int)resp.StatusCode, validaRetorno))
                        {
                            MensagemRetorno resultado = JsonConvert.DeserializeObject<MensagemRetorno>(responseString.ToString());
                            return resultado;
                        }
                        else
                        {
                            resp.Close();
                            return MensagemRetorno.Erro((int)resp.StatusCode);
                        }
                    }
                } else
                {
                    // Callers get null, not a MensagemRetorno, when CreateHttp gives no request.
                    return null;
                }
            }
            catch (Exception)
            {
                // Every exception in the request or parsing ends here with only a fixed message;
                // no status code is filled in.
                return new MensagemRetorno()
                {
                    mensagem = "OCORREU UM PROBLEMA AO TENTAR ENVIAR DADOS RMD"
                };
            }
        }

        public static RetornoApiToken PostClienteMelhorCompra<T>(string url, T dadosPost, string cnpj = "", string password = "", string token = "")
        {
            try
            {
                byte[] parameters;

                // A null payload switches the call to token mode, which needs both cnpj and
                // password; each missing value returns a message without any network call.
                if (dadosPost == null)
                {
                    if (String.IsNullOrEmpty(cnpj))
                    {
                        return new RetornoApiToken()
                        {
                            mensage = "Cnpj deve ser preenchido para buscar token"
                        };
                    }

                    if (String.IsNullOrEmpty(password))
                    {
                        return new RetornoApiToken()
                        {
                            mensage = "Senha deve ser preenchido para buscar token"
                        };
                    }

                    parameters = Encoding.UTF8.GetBytes($"cnpj={WebUtility.UrlEncode(cnpj)}&password={WebUtility.UrlEncode(password)}");
                }
                else
                {
                    string dados = JsonConvert.SerializeObject(dadosPost);
                    // The serialized payload is wrapped by hand, so a list of two items is sent as
                    // {"releases" : [ ... , ... ]}.
                    parameters = Encoding.UTF8.GetBytes("{\"releases\" : " + dados + "}");
                }

                var request = WebRequest.CreateHttp(url);

                if (request != null)
                {
                    request.Method = "POST";
                    // The content type follows whether a token was given, not which body was built
                    // above.
                    request.ContentType = String.IsNullOrEmpty(token) ? "application/x-www-form-urlencoded" : "application/json; charset=utf-8";
                    request.ContentLength = parameters.Length;
                    request.Accept = "application/json; charset=utf-8";
                    request.Headers.Add("Authorization", "Bearer " + token);

                    using (var stream = request.GetRequestStream())
                    {
                        stream.Write(parameters, 0, parameters.Length);
                        stream.Close();
                    }

                    var validaRetorno = new int[] { 302, 400, 403, 404, 408 };

                    using (var response = request.GetResponse())
                    {
                        var responseStream = response.GetResponseStream();
                        var enc = new StreamReader(responseStream, Encoding.GetEncoding("UTF-8"));
                        var responseString = enc.ReadToEnd();
                        responseStream.Close();

                        HttpWebResponse resp = (HttpWebResponse)response;
                        RetornoApiToken resultado = JsonConvert.DeserializeObject<RetornoApiToken>(responseString.ToString());

                        // The HTTP status is copied into the parsed reply, so callers can read it
                        // alongside the fields from the body.
                        resultado.status = (int)resp.StatusCode;

                        return resultado;
                    }
                }
                else
                {
                    return null;
                }
            }
            catch (WebException e)
            {
                // When the server answered, its HTTP status code is used; otherwise the
                // WebExceptionStatus value is cast to int, so a timeout with no response gives
                // that enum's number rather than an HTTP code.
                return new RetornoApiToken()
                {
                    status = e.Response is HttpWebResponse ? (int)((HttpWebResponse)e.Response).StatusCode : (int)e.Status,
                    mensage = e.Message
                };
            }
        }
    }
}
