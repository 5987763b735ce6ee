/*
 * Reads the replication connection list, an XML file of stores with encrypted connection strings.
 * Checks that the replication code really opens connections, either to a port that refuses them or
 * to a local listener that accepts and never answers.
 */
using System.Data.SqlClient;
using System.IO;
using System.Net;
using System.Net.Sockets;
using DalviZa;
using DalviZa.Db;
using Xunit;

// Mono 6.8 crashes natively now and then when a refused SQL connection runs beside the other classes.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace DalviZaTests
{
    public class ReplicacaoTests
    {
        // A port nothing listens on: every connection attempt is refused at once.
        private const string SemServidor = "Data Source=127.0.0.1,1;Initial Catalog=soldarenNEW;User Id=u;Password=p;Connect Timeout=2";

        /// <summary>
        /// Writes store 2 with its encrypted connection string and store 3 with an empty
        /// UrlConexao, then returns the file path.
        /// </summary>
        private static string Amostra(string pasta, string conexao = SemServidor)
        {
            Directory.CreateDirectory(pasta);
            var arquivo = Path.Combine(pasta, "Conexoes.xml");
            File.WriteAllText(arquivo, "<XMLConexoes><Conexao><Loja>2</Loja><UrlConexao>" + Cripto.Encrypt(conexao) +
                                       "</UrlConexao></Conexao><Conexao><Loja>3</Loja><UrlConexao /></Conexao></XMLConexoes>");
            return arquivo;
        }

        [Fact]
        public void Le_as_conexoes_do_arquivo()
        {
            var lista = ConexaoReplicacao.GetListConexaoReplic(Amostra(Path.Combine(Path.GetTempPath(), "dalviza-replic")));
            // Stores come back in file order, and store 3 is included even though it has no
            // connection.
            Assert.Equal(new[] { 2, 3 }, lista.ConvertAll(c => c.IdLoja));
            // UrlConexao stays encrypted in the list.
            Assert.Equal(SemServidor, Cripto.Decrypt(lista[0].UrlConexao));
        }

        [Fact]
        public void Sem_arquivo_nao_ha_conexoes()
        {
            // A missing file gives an empty list rather than an exception.
            Assert.Empty(ConexaoReplicacao.GetListConexaoReplic(Path.Combine(Path.GetTempPath(), "nao-existe.xml")));
        }

        [Fact]
        public void CheckSync_chega_a_conexao_de_cada_loja()
        {
            // The code opens C:\SOLDAREN\Replic\Conexoes.xml; under MONO_IOMAP=all that is
            // C:/SOLDAREN/Replic/Conexoes.xml below the working directory. Store 2's server is a
            // port that takes the connection and never answers.
            var loja = new TcpListener(IPAddress.Loopback, 0);
            // The listener is bound to port 0, so the system picks a free port, which is read back
            // from LocalEndpoint below.
            loja.Start();
            try
            {
                Amostra(Path.GetDirectoryName(ConexaoReplicacao.Arquivo), $"Data Source=127.0.0.1,{((IPEndPoint)loja.LocalEndpoint).Port};User Id=u;Password=p;Connect Timeout=2");
                // The main database points at the refused port, so only store 2's connection can
                // reach the listener.
                DataBaseHelper.UrlBanco = SemServidor;
                CheckSync.ObtemQuantidadesComandosLojas(1);
                Assert.Equal(2, DataBaseHelper._conexoesReplicacoes.Count);
                // Pending shows that a connection attempt arrived at store 2's listener; Connect
                // Timeout=2 bounds the wait for an answer that never comes.
                Assert.True(loja.Pending());
            }
            finally { loja.Stop(); }
        }

        [Fact]
        public void Leitura_do_resumo_chega_a_conexao_e_lanca()
        {
            DataBaseHelper.UrlBanco = SemServidor;
            // Here the connection failure is not swallowed and reaches the caller.
            Assert.Throws<SqlException>(() => CheckSync.GetInfoReplicacaos(1));
        }

        [Fact]
        public void Erro_de_conexao_devolve_menos_um_ou_lanca()
        {
            var db = new DbHelper(SemServidor);
            // By default a failed connection gives -1; with the last argument true, the same call
            // throws instead.
            Assert.Equal(-1, db.ExecuteNonQuery("DELETE FROM DETNEW..Teste WHERE Id = 1"));
            Assert.Throws<SqlException>(() => db.ExecuteNonQuery("DELETE FROM DETNEW..Teste WHERE Id = 1", eTipoReplicacao.Nenhum, null, true));
        }
    }
}
