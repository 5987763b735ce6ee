/*
 * Runs SQL commands stored in HISTORICO..TarefaAgendada on two independent one-second timers: one
 * for rows with paralelismo false, run one after another, and one for rows with paralelismo true,
 * run as concurrent tasks. Each tick asks the database which rows are due, executes their
 * ComandoSql and records the outcome through AtualizarTarefa. That outcome feeds back into the
 * next due check through error, tentativas and data_ult_execucao. PararTarefas cancels a shared
 * token and waits until each timer's handler has set its own _stop flag.
 */
using DalviZa;
using DalviZa.Db;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data;
using System.Net.Mail;
using System.Threading;
using System.Threading.Tasks;

namespace SolraRex.TarefasAgendada
{
    public class GerenciadorTarefaSql
    {

        #region Atributos da Classe
        private System.Timers.Timer _timerTarefasSequenciais;
        private System.Timers.Timer _timerTarefasParalelas;
        private readonly DbHelper _db = new DbHelper();
        /// <summary>
        /// Indexed by level: slot 0 holds the sequential batch, slot 1 the parallel batch. Each
        /// timer writes only its own slot.
        /// </summary>
        private List<TarefaSql>[] _listaTarefas = new List<TarefaSql>[2];
        /// <summary>
        /// Tasks started for the current parallel batch, waited on before the next parallel tick.
        /// </summary>
        private List<Task> _tarefasParalelasIniciadas = new List<Task>();
        /// <summary>
        /// _stop[0] is set by the sequential side and _stop[1] by the parallel side. PararTarefas
        /// returns only when both are true.
        /// </summary>
        private bool[] _stop = new bool[2];
        private CancellationTokenSource _cancellationTokenSource = new CancellationTokenSource();
        private CancellationToken _cancelationToken;

        #endregion Atributos da Classe

        #region Construtor
        public GerenciadorTarefaSql()
        {
            _cancelationToken = _cancellationTokenSource.Token;
        }

        #endregion Construtor

        #region Métodos

        /// <summary>
        /// bool is formatted into the query as "True" or "False" and compared with the paralelismo
        /// column. The rows are stored in the slot given by nivel and also returned.
        /// </summary>
        private List<TarefaSql> BuscarTarefasCadastrada(bool paralelismo, byte nivel)
        {

           // A task is due when its interval in the given unit has elapsed since
           // data_ult_execucao, when its last run left an error, or, for 'dias' only, when it has
           // never run. AND binds tighter than OR, so each OR branch is a full condition of its
           // own. With no data_ult_execucao, the COALESCE fakes a last run exactly one interval
           // ago, e.g. value 5 in 'minutos' gives a difference of 5 >= 5. The 'dia_do_mes' branch
           // requires the last run to fall in an earlier calendar month, counting the year as well.
           // Tasks with more than 3 attempts are left out.
           string sql = string.Format(@"SELECT * FROM (
	                            SELECT id as Id, comando_sql as ComandoSql, usar_parametro_empresa_xml as UsarParametroEmpresaXml, paralelismo, tentativas, is_ativo FROM HISTORICO..TarefaAgendada
	                            WHERE DATEDIFF(DAY, COALESCE(data_ult_execucao, DATEADD(DAY, (repetir_tarefa_a_cada_valor* -1), GETDATE())), GETDATE()) >= repetir_tarefa_a_cada_valor
	                            AND repetir_tarefa_a_cada_chave = 'dias'
	                            AND iniciar_em <= GETDATE()
		                    	AND COALESCE(repetir_tarefa_as, '00:00') <= CAST(GETDATE() AS TIME)
		                    	OR repetir_tarefa_a_cada_chave = 'dias'
		                    	AND error IS NOT NULL
		                    	AND iniciar_em <= GETDATE()
                                OR repetir_tarefa_a_cada_chave = 'dias'
		                        AND data_ult_execucao IS NULL
		                        AND iniciar_em <= GETDATE()
	                            UNION ALL
	                            SELECT id, comando_sql, usar_parametro_empresa_xml, paralelismo, tentativas, is_ativo FROM HISTORICO..TarefaAgendada
	                            WHERE DATEDIFF(HOUR, COALESCE(data_ult_execucao, DATEADD(HOUR, (repetir_tarefa_a_cada_valor* -1), GETDATE())), GETDATE()) >= repetir_tarefa_a_cada_valor
	                            AND repetir_tarefa_a_cada_chave = 'horas'
	                            AND iniciar_em <= GETDATE()
		                    	OR repetir_tarefa_a_cada_chave = 'horas'
		                    	AND error IS NOT NULL
		                    	AND iniciar_em <= GETDATE()
	                            UNION ALL
	                            SELECT id, comando_sql, usar_parametro_empresa_xml, paralelismo, tentativas, is_ativo FROM HISTORICO..TarefaAgendada
	                            WHERE DATEDIFF(MINUTE, COALESCE(data_ult_execucao, DATEADD(MINUTE, (repetir_tarefa_a_cada_valor*-1), GETDATE())), GETDATE()) >= repetir_tarefa_a_cada_valor
	                            AND repetir_tarefa_a_cada_chave = 'minutos'
	                            AND iniciar_em <= GETDATE()
		                    	OR repetir_tarefa_a_cada_chave = 'minutos'
		                    	AND error IS NOT NULL
		                    	AND iniciar_em <= GETDATE()
	                            UNION ALL
	                            SELECT id, comando_sql, usar_parametro_empresa_xml, paralelismo, tentativas, is_ativo FROM HISTORICO..TarefaAgendada
	                            WHERE DATEDIFF(SECOND, COALESCE(data_ult_execucao, DATEADD(SECOND, (repetir_tarefa_a_cada_valor*-1), GETDATE())), GETDATE()) >= repetir_tarefa_a_cada_valor
	                            AND repetir_tarefa_a_cada_chave = 'segundos'
	                            AND iniciar_em <= GETDATE()
		                    	OR repetir_tarefa_a_cada_chave = 'segundos'
		                    	AND error IS NOT NULL
		                    	AND iniciar_em <= GETDATE()
	                            UNION ALL
	                            SELECT id, comando_sql, usar_parametro_empresa_xml, paralelismo, tentativas, is_ativo FROM HISTORICO..TarefaAgendada
	                            WHERE DAY(GETDATE()) >= repetir_tarefa_a_cada_valor
	                            AND repetir_tarefa_a_cada_chave = 'dia_do_mes'
	                            AND iniciar_em <= GETDATE()
		                    	AND COALESCE(repetir_tarefa_as, '00:00') <= CAST(GETDATE() AS TIME)
		                    	AND DATEDIFF(MONTH, COALESCE(data_ult_execucao, '01/01/1900'), GETDATE()) > 0
	                            OR repetir_tarefa_a_cada_chave = 'dia_do_mes'
	                            AND iniciar_em <= GETDATE()
	                            AND error IS NOT NULL
                            ) AS Res
                            WHERE paralelismo = '{0}'
							AND tentativas <= 3 
                            AND is_ativo = 'TRUE'
                            ORDER BY id ", paralelismo);

            _listaTarefas[nivel] = _db.GetListaObjetos<TarefaSql>(DbHelper.CriarComando(sql));
            return _listaTarefas[nivel];
        }

        private void ExecutarTarefaCadastrada()
        {
            // Level 0 pairs with paralelismo false, so these rows run one at a time in id order.
            byte nivel = 0;
            BuscarTarefasCadastrada(false, nivel);
            if (_listaTarefas[nivel] != null && _listaTarefas[nivel].Count > 0)
            {
                for (int x = 0; x < _listaTarefas[nivel].Count; x++)
                {
                    // Checked between commands. The slot is not cleared on this path, so a later
                    // call reloads it anyway.
                    if (_cancelationToken.IsCancellationRequested)
                    {
                        _stop[0] = true;
                        return;
                    }
                    try
                    {
                        string userPrepend = "";
                        if (_listaTarefas[nivel][x].UsarParametroEmpresaXml)
                        {
                            // Declares @CodEmpresa so the stored command text can refer to it. For
                            // store 12 the prefix is " DECLARE @CodEmpresa AS INT =  12", and the
                            // command text follows it directly.
                            userPrepend = " DECLARE @CodEmpresa AS INT =  " + GerenciadorStatico.NumeroLoja;
                        }
                        string sql = userPrepend + _listaTarefas[nivel][x].ComandoSql;

                        _db.ExecuteNonQuery(DbHelper.CriarComando(sql));

                        // On success the row gets tentativas = 0 and error NULL.
                        AtualizarTarefa(_listaTarefas[nivel][x].Id);

                    }
                    catch (Exception ex)
                    {                      
                        // Nested so that a failure while recording the error does not leave the
                        // loop; the next row still runs.
                        try
                        {
                            AtualizarTarefa(_listaTarefas[nivel][x].Id, ex.Message);                       
                        }
                        catch { }
                    }

                }
                // Cleared so the finished batch is not held until the next query.
                _listaTarefas[nivel] = null;
            }
        }

        private void ExecutarTarefaCadastradaAsync()
        {
            // Level 1 pairs with paralelismo true.
            byte nivel = 1;

            BuscarTarefasCadastrada(true, nivel);
            if (_listaTarefas[nivel] != null && _listaTarefas[nivel].Count > 0)
            {
                for (int x = 0; x < _listaTarefas[nivel].Count; x++)
                {
                    if (_cancelationToken.IsCancellationRequested)
                    {
                        // Stops starting new commands. Those already started are still awaited
                        // below.
                        break;
                    }

                    // The row is passed as task state, so each task works on its own TarefaSql
                    // instead of reading _listaTarefas with a loop index that keeps changing.
                    _tarefasParalelasIniciadas.Add(Task.Factory.StartNew((tarefa) =>
                    {
                        TarefaSql _tarefa = (TarefaSql)tarefa;

                        try
                        {
                            string userPrepend = "";
                            if (_tarefa.UsarParametroEmpresaXml)
                            {
                                userPrepend = " DECLARE @CodEmpresa AS INT =  " + GerenciadorStatico.NumeroLoja;
                            }
                            string sql = userPrepend + _tarefa.ComandoSql;

                            _db.ExecuteNonQuery(DbHelper.CriarComando(sql));

                            AtualizarTarefa(_tarefa.Id);

                        }
                        catch (Exception ex)
                        {                         
                            try
                            {
                                AtualizarTarefa(_tarefa.Id, ex.Message);                                                              
                            }
                            catch{}
                        }

                    }, _listaTarefas[nivel][x]));
                }

                if (_tarefasParalelasIniciadas.Count > 0)
                {
                    // Blocks the timer thread until every command finishes, so a parallel batch
                    // never overlaps the next tick.
                    Task.WhenAll(_tarefasParalelasIniciadas).Wait();
                }

                _tarefasParalelasIniciadas.Clear();
                _listaTarefas[nivel] = null;
            }
        }

        public void AtualizarTarefa(int idTarefa, string error = null)
        {
            IDbCommand cmdErro = DbHelper.CriarComando($@"UPDATE HISTORICO..TarefaAgendada SET error = @error, data_ult_execucao = GETDATE(), {((error == null)?"tentativas = 0":"tentativas = tentativas + 1")} WHERE id = {idTarefa}");
            IDbDataParameter parametroErro = cmdErro.CreateParameter();
            parametroErro.ParameterName = "@error";
            parametroErro.Value = (error == null) ? (object)DBNull.Value : error.Replace("'", "");
            cmdErro.Parameters.Add(parametroErro);
            _db.ExecuteNonQuery(cmdErro);
        }

        /// <summary>
        /// Each handler stops its own timer before working and restarts it only if cancellation was
        /// not requested. A tick therefore never runs over the previous one, and after cancellation
        /// each timer stays stopped.
        /// </summary>
        public void IniciarTarefas()
        {
            _timerTarefasSequenciais = new System.Timers.Timer(1000)
            {
                Enabled = true
            };

            _timerTarefasParalelas = new System.Timers.Timer(1000)
            {
                Enabled = true
            };

            _timerTarefasSequenciais.Start();
            _timerTarefasParalelas.Start();

            _timerTarefasSequenciais.Elapsed += (source, eventArgs) =>
            {
                _timerTarefasSequenciais.Stop();

                try
                {
                    ExecutarTarefaCadastrada();
                }
                catch { }

                // Cancellation can also arrive after the loop has finished, so the flag is set
                // here as well as inside ExecutarTarefaCadastrada.
                if (_cancelationToken.IsCancellationRequested)
                {
                    _stop[0] = true;
                }
                else
                {
                    _timerTarefasSequenciais.Start();
                }

            };

            _timerTarefasParalelas.Elapsed += (source, eventArgs) =>
            {
                _timerTarefasParalelas.Stop();

                try
                {
                    ExecutarTarefaCadastradaAsync();
                }
                catch { }
                if (_cancelationToken.IsCancellationRequested)
                {
                    // Waits for any tasks still listed before reporting the parallel side as
                    // stopped.
                    if (_tarefasParalelasIniciadas.Count > 0)
                    {
                        Task.WhenAll(_tarefasParalelasIniciadas).Wait();
                    }
                    _tarefasParalelasIniciadas = new List<Task>();
                    _stop[1] = true;
                }
                else
                {
                    // Replaced rather than cleared, starting the next tick with an empty list.
                    _tarefasParalelasIniciadas = new List<Task>();
                    _timerTarefasParalelas.Start();
                }
            };
        }

        /// <summary>
        /// With isIniciado false it returns true at once without cancelling. Otherwise it polls
        /// every 100 ms until both timers' handlers have set their flags.
        /// </summary>
        public bool PararTarefas(bool isIniciado)
        {
            if (isIniciado == true)
            {
                _cancellationTokenSource.Cancel();

                while (_stop.Count(x => !x) > 0)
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

        #endregion Métodos

    }
    /// <summary>
    /// The query aliases its columns as Id, ComandoSql and UsarParametroEmpresaXml to match these
    /// properties.
    /// </summary>
    public class TarefaSql
    {
        public int Id { get; set; }
        public string ComandoSql { get; set; }
        public bool UsarParametroEmpresaXml { get; set; }
    }

}
