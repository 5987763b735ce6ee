namespace EvveTia.Classes.Recarga {
    using System.IO;
    using System.Net;
    using System.Text;

    /// <summary>
    /// Sends form data by HTTP POST and returns the reply body as text.
    /// </summary>
    public class Comunicacao {
        public static string RealizaSolicitacao(string strURL, string Parametros) {
            WebRequest requisicaoWeb = WebRequest.Create(strURL);

            requisicaoWeb.Method = "POST";

            byte[] byteArray = null;

            // The body is sent as UTF-8, so Parametros must already be URL-encoded as name=value
            // pairs. A null Parametros throws here.
            byteArray = Encoding.UTF8.GetBytes(Parametros);


            // setando o tamanho da string que deseja enviar
            requisicaoWeb.ContentLength = byteArray.Length;

            // setando o tipo do conteúdo
            requisicaoWeb.ContentType = "application/x-www-form-urlencoded";

            // 60000 ms, that is one minute, for getting the request stream and the response.
            // Exceeding it throws WebException.
            requisicaoWeb.Timeout = 60000;

            // All headers, including ContentLength, must be set before this call, because they
            // cannot be changed once the request stream is open.
            Stream dataStream = requisicaoWeb.GetRequestStream();

            //com os dados já convertidos no array de bytes, daí é só gravar este array no objeto da solicitação
            dataStream.Write(byteArray, 0, byteArray.Length);
            dataStream.Close();

            //pegando a resposta do servidor
            using (WebResponse resposta = requisicaoWeb.GetResponse()) {

                // The reply is decoded with the machine's default code page, not UTF-8, so it matches
                // the request encoding only if the two agree.
                using (StreamReader sr = new System.IO.StreamReader(resposta.GetResponseStream(), Encoding.Default)) {

                    //lendo a resposta
                    return sr.ReadToEnd();
                }
            }
        }
    }
}
