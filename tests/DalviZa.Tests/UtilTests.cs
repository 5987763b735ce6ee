/*
 * Checks the conversion and helper extensions under pt-BR: text parsing, the zero fallback for
 * null, DBNull and invalid text, rounding, list membership and the encryption round trip.
 */
using System;
using System.Globalization;
using System.Threading;
using DalviZa;
using DalviZa.Util;
using EvveTia.Classes.Config;
using Xunit;

namespace DalviZaTests
{
    /// <summary>The conversions the callers of DalviZa write as x.ToDecimal() are 002's Extension.</summary>
    public class UtilTests
    {
        public UtilTests()
        {
            // Set in each instance, and xUnit makes one instance per test, so every test runs
            // under pt-BR.
            Thread.CurrentThread.CurrentCulture = new CultureInfo("pt-BR");
        }

        [Fact]
        public void Converte_texto_na_cultura_do_programa()
        {
            // In pt-BR '.' groups thousands and ',' marks decimals, so "1.234,56" is 1234.56, and
            // dates are read day first.
            Assert.Equal(1234.56m, "1.234,56".ToDecimal());
            Assert.Equal(new DateTime(2024, 12, 31), "31/12/2024".ToDateTime());
        }

        [Fact]
        public void Nulo_DBNull_e_texto_invalido_dao_zero()
        {
            Assert.Equal(0, ((object)null).ToInt32());
            Assert.Equal(0m, DBNull.Value.ToDecimal());
            Assert.Equal(0L, "abc".ToInt64());
            Assert.Equal(DateTime.MinValue, "x".ToDateTime());
        }

        [Fact]
        public void Arredonda_metade_para_longe_do_zero()
        {
            // 0.125 rounds to 0.13, where rounding half to even would give 0.12.
            Assert.Equal(0.13m, 0.125m.RoundDecimal());
        }

        [Fact]
        public void IN_procura_na_lista()
        {
            // The first argument is looked up among the rest.
            Assert.True(Extensoes.IN("20", "70", "20"));
            Assert.False(Extensoes.IN(404, 200, 201));
        }

        [Fact]
        public void Cripto_ida_e_volta()
        {
            const string conexao = "Data Source=127.0.0.1;User Id=u;Password=p";
            var cifrado = Cripto.Encrypt(conexao);
            Assert.NotEqual(conexao, cifrado);
            Assert.Equal(conexao, Cripto.Decrypt(cifrado));
        }
    }
}
