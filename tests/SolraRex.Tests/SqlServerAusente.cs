using System;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using DalviZa.Db;

namespace SolraRex.Tests
{
    /// <summary>
    /// Where the program's SQL Server would be: a port on 127.0.0.1 that counts the connection attempts
    /// and closes them (this machine has no SQL Server). DataBaseHelper.UrlBanco points there.
    /// </summary>
    public sealed class SqlServerAusente : IDisposable
    {
        private readonly TcpListener _tcp = new TcpListener(IPAddress.Loopback, 0);
        private int _tentativas;

        public SqlServerAusente()
        {
            _tcp.Start();
            DataBaseHelper.UrlBanco = $"Data Source=127.0.0.1,{((IPEndPoint)_tcp.LocalEndpoint).Port};User ID=sa;Password=sa;Connect Timeout=3";
            new Thread(() =>
            {
                try { while (true) { _tcp.AcceptTcpClient().Close(); Interlocked.Increment(ref _tentativas); } }
                catch (SocketException) { }
            }) { IsBackground = true }.Start();
        }

        /// <summary>Waits up to 15 s for a first connection attempt.</summary>
        public bool Tentado()
        {
            for (int i = 0; i < 150 && _tentativas == 0; i++) Thread.Sleep(100);
            return _tentativas > 0;
        }

        public void Dispose() => _tcp.Stop();
    }
}
