/*
 * Loads the terminal configuration once, on first use of the class, and exposes its store,
 * terminal, server and theme settings as static fields.
 */
using mx_domain_util.utils;

namespace mx_domain_util
{
    public static class GerenciadorStatico
    {
        /// <summary>
        /// Must stay above the fields that read it, because static initializers run in text order.
        /// </summary>
        private static readonly ArquivoConfiguracao _terminal = ArquivoConfiguracao.LerArquivoConfigTerminal();

        public static readonly int NumeroLoja = _terminal.NumeroLoja;
        public static readonly int NumeroTerminal = _terminal.NumeroTerminal;
        public static readonly int PortaServidor = _terminal.PortaServidor;
        public static readonly string IpServidor = _terminal.EnderecoServidor;
        public static readonly string SenhaServidor = _terminal.SenhaServidor;
        public static readonly string UsuarioServidor = _terminal.UsuarioServidor;
        public static string Tema = _terminal.Tema;
    }
}
