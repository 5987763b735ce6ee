/*
 * Runs every in-process routine in the list on a one-second timer until stopped. Each tick stops
 * the timer, starts one task per routine (only ValidarCliente is added) and hands all of them the
 * same Servicos instance created in IniciarTarefa. It waits for all of them, then restarts the
 * timer. PararTarefa cancels the token and blocks until a tick has seen the cancellation.
 */
using SolraRex.WsMaximus;
using System;
using System.Collections.Generic;
using System.Threading;
using System.Threading.Tasks;

namespace SolraRex.TarefasAgendada
{
    public class GerenciadorTarefaInterna
    {
        #region Atributos da Classe

        /// <summary>
        /// Filled once by the constructor through AdicionarTarefas, so IniciarTarefa can rely on it
        /// not being null.
        /// </summary>
        private List<ITarefaInterna> _listaTarefasInternas;
        private System.Timers.Timer _timerTarefas;
        private bool _pararTarefa;
        private CancellationTokenSource _cancellationTokenSource = new CancellationTokenSource();
        private CancellationToken _cancelationToken;

        #endregion Atributos da Classe

        #region Construtor

        public GerenciadorTarefaInterna()
        {
            _cancelationToken = _cancellationTokenSource.Token;
            AdicionarTarefas();
        }

        #endregion Construtor

        #region Métodos
        public void IniciarTarefa()
        {
            // Captured by the handler and shared by all ticks, which is why it is cleared at the
            // end of each tick.
            List<Task> listaTarefas = new List<Task>();
            Servicos servico = new Servicos();

            _timerTarefas = new System.Timers.Timer(1000)
            {
                Enabled = true
            };

            _timerTarefas.Start();

            _timerTarefas.Elapsed += async (source, eventArgs) =>
            {
                // Stopping first keeps ticks from overlapping while the routines run.
                _timerTarefas.Stop();

                foreach (var tarefaInterna in _listaTarefasInternas)
                {
                    if (_cancelationToken.IsCancellationRequested)
                    {
                        break;
                    }

                    // Exceptions thrown by a routine are swallowed, so one failing routine never
                    // stops the others or faults WhenAll.
                    listaTarefas.Add(Task.Factory.StartNew((servicos) =>
                    {
                        try
                        {
                            Servicos servico = (Servicos)servicos;
                            tarefaInterna.ExecutarRotina(servico);
                        }
                        catch
                        {
                        }
                    }, servico));
                }

                await Task.WhenAll(listaTarefas);

                // This is the only place the flag is set, so PararTarefa waits for a tick that
                // runs after Cancel.
                if (_cancelationToken.IsCancellationRequested)
                {
                    _pararTarefa = true;
                }

                listaTarefas.Clear();
                // The timer restarts even after cancellation. Later ticks find the token cancelled
                // and start no routines.
                _timerTarefas.Start();
            };
        }

        public bool PararTarefa(bool isIniciado)
        {
            if (isIniciado == true)
            {
                _cancellationTokenSource.Cancel();

                // Polls every 100 ms. If isIniciado is true but no tick ever completes, this loop
                // never ends.
                while (!_pararTarefa)
                {
                    Thread.Sleep(100);
                }

                return true;
            }
            else
            {
                return true;
            }
        }

        private void AdicionarTarefas()
        {
            _listaTarefasInternas = new List<ITarefaInterna>();
            _listaTarefasInternas.Add(new ValidarCliente());
        }

        #endregion Métodos
    }
}
