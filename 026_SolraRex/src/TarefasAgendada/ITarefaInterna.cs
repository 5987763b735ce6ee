using SolraRex.WsMaximus;

namespace SolraRex.TarefasAgendada
{
    /// <summary>A routine GerenciadorTarefaInterna runs on each tick, given the licence service proxy.</summary>
    public interface ITarefaInterna
    {
        void ExecutarRotina(Servicos servicos = null);
    }
}
