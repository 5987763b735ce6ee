using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Text;

namespace Max.Tests
{
    /// <summary>
    /// Stand-in of the tax authority's SOAP services on 127.0.0.1: records each request and answers
    /// with the XML that resposta gives for it, inside a SOAP 1.2 envelope in the shape of its service:
    /// the distribution service's nfeDistDFeInteresseResponse/nfeDistDFeInteresseResult, else the 4.00 nfeResultMsg.
    /// </summary>
    public sealed class SefazLocal : IDisposable
    {
        private readonly HttpListener ouvinte = new HttpListener();
        public readonly List<string> Pedidos = new List<string>();
        private readonly string Url;

        public SefazLocal(Func<string, string> resposta)
        {
            Url = Ambiente.SefazUrl;
            ouvinte.Prefixes.Add(Url);
            ouvinte.Start();
            ouvinte.BeginGetContext(Atender, resposta);
        }

        private void Atender(IAsyncResult ar)
        {
            HttpListenerContext ctx;
            try { ctx = ouvinte.EndGetContext(ar); } catch { return; }
            ouvinte.BeginGetContext(Atender, ar.AsyncState);
            var pedido = new StreamReader(ctx.Request.InputStream).ReadToEnd();
            lock (Pedidos) Pedidos.Add(pedido);
            var ret = ((Func<string, string>)ar.AsyncState)(pedido);
            var (abre, fecha) = ret.StartsWith("<retDistDFeInt")
                ? ("<nfeDistDFeInteresseResponse xmlns=\"http://www.portalfiscal.inf.br/nfe/wsdl/NFeDistribuicaoDFe\"><nfeDistDFeInteresseResult>", "</nfeDistDFeInteresseResult></nfeDistDFeInteresseResponse>")
                : ("<nfeResultMsg>", "</nfeResultMsg>");
            var corpo = Encoding.UTF8.GetBytes("<soap12:Envelope xmlns:soap12=\"http://www.w3.org/2003/05/soap-envelope\"><soap12:Body>" + abre + ret + fecha + "</soap12:Body></soap12:Envelope>");
            ctx.Response.ContentType = "application/soap+xml; charset=utf-8";
            ctx.Response.OutputStream.Write(corpo, 0, corpo.Length);
            ctx.Response.Close();
        }

        public void Dispose() => ouvinte.Close();
    }
}
