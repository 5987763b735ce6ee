// Stands in for OpenPop.NET (a POP3 client): a small working client over TcpClient/SslStream with the
// members that the callers use (connect, authenticate, count, fetch).
using System;
using System.Collections.Generic;
using System.IO;
using System.Net.Mail;
using System.Net.Security;
using System.Net.Sockets;
using System.Text;

namespace OpenPop.Common.Logging { internal static class NamespaceMarker { } }
namespace OpenPop.Pop3.Exceptions
{
    public class PopServerException : Exception { public PopServerException(string m) : base(m) { } }
}
namespace OpenPop.Mime.Header { internal static class NamespaceMarker { } }

namespace OpenPop.Mime
{
    /// <summary>One MIME part (an attachment).</summary>
    public class MessagePart
    {
        public string FileName { get; set; }
        public byte[] Body { get; set; }
    }

    /// <summary>A message as raw bytes.</summary>
    public class Message
    {
        public Message(byte[] raw) { RawMessage = raw; }
        public byte[] RawMessage { get; }
    }
}

namespace OpenPop.Pop3
{
    public class Pop3Client : IDisposable
    {
        private TcpClient tcp;
        private StreamReader leitor;
        private Stream fluxo;

        public bool Connected => tcp?.Connected ?? false;

        public void Connect(string hostname, int port, bool useSsl)
        {
            tcp = new TcpClient(hostname, port);
            fluxo = tcp.GetStream();
            if (useSsl) { var ssl = new SslStream(fluxo); ssl.AuthenticateAsClient(hostname); fluxo = ssl; }
            leitor = new StreamReader(fluxo, Encoding.ASCII);
            Resposta();
        }

        public void Authenticate(string username, string password) { Comando("USER " + username); Comando("PASS " + password); }

        public int GetMessageCount() => int.Parse(Comando("STAT").Split(' ')[1]);

        public Mime.Message GetMessage(int messageNumber)
        {
            Comando("RETR " + messageNumber);
            var sb = new StringBuilder();
            string linha;
            // Lines are decoded as ASCII, so any byte above 127 in the message comes back as '?'
            // in RawMessage, whereas OpenPop.NET keeps the message bytes as the server sent them.
            while ((linha = leitor.ReadLine()) != null && linha != ".")
                sb.Append(linha.StartsWith("..") ? linha.Substring(1) : linha).Append("\r\n");
            return new Mime.Message(Encoding.ASCII.GetBytes(sb.ToString()));
        }

        public void Disconnect() { if (Connected) { try { Comando("QUIT"); } catch (IOException) { } } tcp?.Close(); }

        public void Dispose() => Disconnect();

        private string Comando(string cmd)
        {
            var b = Encoding.ASCII.GetBytes(cmd + "\r\n");
            fluxo.Write(b, 0, b.Length);
            return Resposta();
        }

        private string Resposta()
        {
            var r = leitor.ReadLine() ?? "";
            if (!r.StartsWith("+OK")) throw new Exceptions.PopServerException(r);
            return r;
        }
    }
}
