/*
 * Checks that GerenciadorStatico's static properties return the store, terminal, server and theme
 * values from an XML config file that the test class writes into the application's base directory.
 */
using System;
using System.IO;
using mx_domain_util;
using mx_domain_util.utils;
using Xunit;

namespace mxdomainutil.Tests
{
    public class GerenciadorStaticoTests
    {
        // Written here, not in the test: the runtime may initialise GerenciadorStatico as soon as
        // the test method that reads it is compiled.
        public GerenciadorStaticoTests()
        {
            // xUnit creates a new class instance for each test, so this file is rewritten before
            // every test runs.
            File.WriteAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, ArquivoConfiguracao.NomeArquivo),
                "<ArquivoConfiguracao><NumeroLoja>12</NumeroLoja><NumeroTerminal>3</NumeroTerminal><PortaServidor>1433</PortaServidor>" +
                "<EnderecoServidor>127.0.0.1</EnderecoServidor><UsuarioServidor>caixa</UsuarioServidor><Tema>Escuro</Tema></ArquivoConfiguracao>");
        }

        [Fact]
        public void ReadsTerminalSettingsFromConfigFile()
        {
            Assert.Equal(12, GerenciadorStatico.NumeroLoja);
            Assert.Equal(3, GerenciadorStatico.NumeroTerminal);
            Assert.Equal(1433, GerenciadorStatico.PortaServidor);
            Assert.Equal("127.0.0.1", GerenciadorStatico.IpServidor);
            Assert.Equal("caixa", GerenciadorStatico.UsuarioServidor);
            // The XML has no SenhaServidor element, so this expects an empty string when the
            // password is missing.
            Assert.Equal("", GerenciadorStatico.SenhaServidor);
            Assert.Equal("Escuro", GerenciadorStatico.Tema);
        }
    }
}
