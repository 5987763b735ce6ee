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
        public void TarefaInternaValidarClienteRodaNoTimerEPara()
        {
            using (var sql = new SqlServerAusente())
            {
                var gerenciador = new GerenciadorTarefaInterna();
                gerenciador.IniciarTarefa();
                Assert.True(sql.Tentado());
                Assert.True(gerenciador.PararTarefa(true));
            }
        }
    }
}
