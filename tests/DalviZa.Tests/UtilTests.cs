using System;
using System.Globalization;
using System.Threading;
using DalviZa;
using DalviZa.Util;
using Xunit;

namespace DalviZaTests
{
    public class UtilTests
    {
        public UtilTests()
        {
            Thread.CurrentThread.CurrentCulture = new CultureInfo("pt-BR");
        }

        [Fact]
        public void Converte_texto_na_cultura_do_programa()
        {
            Assert.Equal(1234.56m, Extensoes.ToDecimal("1.234,56"));
            Assert.Equal(new DateTime(2024, 12, 31), Extensoes.ToDateTime("31/12/2024"));
        }

        [Fact]
        public void Nulo_DBNull_e_texto_invalido_dao_zero()
        {
            Assert.Equal(0, Extensoes.ToInt32(null));
            Assert.Equal(0m, Extensoes.ToDecimal(DBNull.Value));
            Assert.Equal(0L, Extensoes.ToInt64("abc"));
            Assert.Equal(DateTime.MinValue, Extensoes.ToDateTime("x"));
        }

        [Fact]
        public void Arredonda_metade_para_longe_do_zero()
        {
            Assert.Equal(3, Extensoes.ToInt32(2.5m));
            Assert.Equal(0.13m, Extensoes.RoundDecimal(0.125m));
        }

        [Fact]
        public void Booleano_aceita_S_e_numero()
        {
            Assert.True(Extensoes.ToBoolean("S"));
            Assert.False(Extensoes.ToBoolean("N"));
        }

        [Fact]
        public void IN_procura_na_lista()
        {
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
