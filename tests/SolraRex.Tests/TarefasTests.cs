/*
 * Each test creates a SqlServerAusente, so database calls hit its counting port, then starts a
 * task manager and waits for a connection attempt. Two of the tests then check that stopping
 * returns. The "SqlServer" collection keeps these tests from running alongside other classes in
 * that collection, since each fixture rewrites the shared DataBaseHelper.UrlBanco.
 */
using System.Threading.Tasks;
using SolraRex.TarefasAgendada;
using Xunit;

namespace SolraRex.Tests
{
    [Collection("SqlServer")]
    public class TarefasTests
    {
        [Fact]
        public void TarefasSqlDevidasSaoBuscadasNoSqlServer()
        {
            using (var sql = new SqlServerAusente())
            {
                new GerenciadorTarefaSql().IniciarTarefas();
                Assert.True(sql.Tentado());
            }
        }

        [Fact]
        public void TarefasSqlParamMesmoComOBancoFora()
        {
            using (var sql = new SqlServerAusente())
            {
                var gerenciador = new GerenciadorTarefaSql();
                gerenciador.IniciarTarefas();
                // Waiting for the attempt first means the stop happens after a tick has already
                // tried the database. The stop call then runs on a task so that a hang fails after
                // 30 seconds instead of blocking.
                Assert.True(sql.Tentado());
                // each side's tick ends even though the search failed, so both report that they stopped
                Assert.True(Task.Run(() => gerenciador.PararTarefas(true)).Wait(30000));
            }
        }

        [Fact]
        public void TarefaInternaValidarClienteRodaNoTimerEPara()
        {
            using (var sql = new SqlServerAusente())
            {
                var gerenciador = new GerenciadorTarefaInterna();
                gerenciador.IniciarTarefa();
                Assert.True(sql.Tentado());
                // PararTarefa returns its own result, which must be true once the timer's tick has
                // tried the database.
                Assert.True(gerenciador.PararTarefa(true));
            }
        }
    }
}
