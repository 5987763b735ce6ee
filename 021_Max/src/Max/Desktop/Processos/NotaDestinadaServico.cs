/*
 * Records the destinated NF-e summaries returned by a SEFAZ query for one store and lists the ones
 * still pending. The public Gravar copies the notes into _lstNFDest. The private Gravar turns each
 * note not yet stored for the store into INSERT text, plus a replication script when asked. The
 * public Gravar then runs all of that text as one batch in one transaction.
 * NFeDestinadasUltimos90Dias returns keys with cSitNFe '1' that have no entry record yet, and
 * AtualizarStatusNFe sets a key to '2', which drops it from that list.
 */
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Config;
using NFeLib.NFE.BaseNF.Servicos.DistribuicaoDFe;
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;
using Max.Desktop.Dados;
using Max.Desktop.Utils;
using DalviZa.Db;

namespace Max.Desktop.Processos
{
    /// <summary>
    /// Classe encapsulada: Processo de reatoria de gravar a Nota destinda para a loja.
    /// </summary>
    public class NotaDestinadaServico
    {
        // codigo da loja
        private readonly int _codEmpresa;

        // lista das notas destinadas
        private List<resNFe> _lstNFDest;

        /// <summary>
        /// The store code is used three ways: to look for an existing row, as CodEmpresa in each
        /// INSERT, and as the store number in each replication script.
        /// </summary>
        public NotaDestinadaServico(int codEmpresa)
        {
            _codEmpresa = codEmpresa;
        }

        /// <summary>
        /// Busca as ultimos ultimos 90dias de NFe Destinadas para a loja.
        /// Notas que devem ser requisariadas Evento Manifestação Destinatario.
        /// Notas que já foram gravadas no banco da Loja precisa ser evitado.
        /// </summary>
        /// <returns></returns>
        public List<string> NFeDestinadasUltimos90Dias()
        {
            // The cutoff is today at midnight minus 90 days, round-tripped through a dd/MM/yyyy
            // string; a run on day 100 of a year keeps notes emitted on day 10 or later.
            var dataMin90Dias = DateTime.Today;
            dataMin90Dias = dataMin90Dias.AddDays(-90);
            var dataEmissao = dataMin90Dias.ToString("dd/MM/yyyy").ToDateTime();
            var lstChaveNFe = new List<string>();

            var sqlSelect = new StringBuilder();
            // Only rows still marked '1' are kept, and any key that already has a row in the
            // entry-header table is dropped, so notes already booked as entries never come back.
            sqlSelect.Append("Select ND.chNFe ");
            sqlSelect.Append("From SoldarenNew..NFeDestinadas ND ");
            sqlSelect.Append("Where ND.dEmi >= @dataEmissao ");
            sqlSelect.Append("And ND.cSitNFe = '1' ");
            sqlSelect.Append("And Not Exists(Select ChaveNFe From SoldarenNew..NfEntradaCab NE Where ND.chNFe = NE.ChaveNFe) ");
            var cmdSelect = DAL.ObjectCommand(sqlSelect.ToString());
            cmdSelect.Parameters.Add(DAL.ObjectParameter("@dataEmissao", dataEmissao));

            using (var drd = DAL.GetDataReader(cmdSelect))
            {
                // A null reader gives an empty list rather than an exception.
                if (drd != null)
                {
                    while (drd.Read())
                    {
                        lstChaveNFe.Add(drd.GetString(0));
                    }
                }
            }
            return lstChaveNFe;
        }
        
        /// <summary>
        /// Gravar a lista de Nfe destinadas recebidas na consulta Sefaz.
        /// Gerar script e envio para replicação.
        /// </summary>
        /// <param name="lstNFDest"></param>
        /// <param name="replicacao"></param>
        public void Gravar(List<resNFe> lstNFDest, string replicacao)
        {
            // The private overload reads the notes from this field, so the field must be set
            // before that call.
            _lstNFDest = lstNFDest;
            var scriptList = Gravar(replicacao);

            // When there is nothing new to insert, no connection is opened.
            if (scriptList == null || scriptList.Count == 0) return;
            // All scripts become one batch; two new notes with replication give four statements
            // joined by three semicolons.
            string str = string.Join(";", scriptList);

            // A connection string without 'data source' (in any case) is logged, and the batch is
            // dropped.
            if (!ValidarStringConnection())
                return;

            IDbConnection con;
            IDbTransaction tran;
            try
            {
                // A failure while opening or starting the transaction is logged, and the method
                // returns without throwing.
                con = Util.ConnectionEvveTia();
                con.Open();
                tran = con.BeginTransaction();
            }
            catch (Exception ex)
            {
                LogErros.GravarLogErros("GravarNotaDestinada", ex.Message);
                return;
            }

            try
            {
                // The whole batch runs as one command inside the transaction, so it is stored
                // completely or not at all.
                var cmd = DAL.ObjectCommand(str);
                cmd.Connection = con;
                cmd.Transaction = tran;
                cmd.ExecuteNonQuery();
                cmd.Dispose();

                tran.Commit();
                con.Close();
                con.Dispose();
            }
            catch (Exception ex)
            {
                // Any failure rolls back every statement, including the replication rows, and is
                // only logged; callers get no exception.
                tran.Rollback();
                con.Close();
                con.Dispose();
                LogErros.GravarLogErros("GravarNotaDestinada", ex.Message);
            }
        }

        /// <summary>
        /// Monta uma lista com os scripts de Insert na Loja e scripts de replicação
        /// </summary>
        /// <param name="replicacao"></param>
        /// <returns></returns>
        private List<string> Gravar(string replicacao)
        {
            var lstScript = new List<string>();
            var commandText = new StringBuilder();
            commandText.Append("Insert Into SoldarenNew..NFeDestinadas ");
            commandText.Append("(CodEmpresa,NSU,chNFe,CNPJ,");
            commandText.Append("xNome,IE,dEmi,tpNF,vNF, ");
            commandText.Append("digVal,dhRecbto,cSitNFe,cSitConf) ");
            commandText.Append("Values ");
            commandText.Append("(");
            commandText.Append("@CodEmpresa,@NSU,@chNFe,@CNPJ,");
            commandText.Append("@xNome,@IE,@dEmi,@tpNF,@vNF, ");
            commandText.Append("@digVal,@dhRecbto,@cSitNFe,@cSitConf ");
            commandText.Append(") ");

            var commandCount = new StringBuilder();
            commandCount.Append("Select Isnull(Count(*),0) ");
            commandCount.Append("From SoldarenNew..NFeDestinadas ");
            commandCount.Append("Where CodEmpresa = @codEmpresa ");
            commandCount.Append("And chNFe = @chNFe ");

            foreach(var nFeDest in _lstNFDest)
            {
                var commandTextCount = DAL.ObjectCommand(commandCount.ToString());
                commandTextCount.Parameters.Add(DAL.ObjectParameter("@codEmpresa", _codEmpresa));
                commandTextCount.Parameters.Add(DAL.ObjectParameter("@chNFe", nFeDest.chNFe));

                // Existence is checked per note against the store's stored rows; a count above
                // zero means the note produces no script.
                var result = Convert.ToInt32(DAL.ExecuteScalar(commandTextCount));
                if (result > 0) //Já existe nota idêntica este banco de dados...
                    continue;

                var cmd = DAL.ObjectCommand(commandText.ToString());
                cmd.Parameters.Add(DAL.ObjectParameter("@CodEmpresa", _codEmpresa));
                // Text fields that are null are stored as empty strings; chNFe, dEmi, vNF and
                // dhRecbto go in as received.
                cmd.Parameters.Add(DAL.ObjectParameter("@NSU", nFeDest.NSU ?? ""));
                cmd.Parameters.Add(DAL.ObjectParameter("@chNFe", nFeDest.chNFe));
                cmd.Parameters.Add(DAL.ObjectParameter("@CNPJ", nFeDest.CNPJ ?? ""));
                cmd.Parameters.Add(DAL.ObjectParameter("@xNome", nFeDest.xNome ?? ""));
                cmd.Parameters.Add(DAL.ObjectParameter("@IE", nFeDest.IE ?? ""));
                cmd.Parameters.Add(DAL.ObjectParameter("@dEmi", nFeDest.dEmi));
                cmd.Parameters.Add(DAL.ObjectParameter("@tpNF", nFeDest.tpNF ?? ""));
                cmd.Parameters.Add(DAL.ObjectParameter("@vNF", nFeDest.vNF));
                cmd.Parameters.Add(DAL.ObjectParameter("@digVal", nFeDest.digVal ?? ""));
                cmd.Parameters.Add(DAL.ObjectParameter("@dhRecbto", nFeDest.dhRecbto));
                cmd.Parameters.Add(DAL.ObjectParameter("@cSitNFe", nFeDest.cSitNFe ?? ""));
                cmd.Parameters.Add(DAL.ObjectParameter("@cSitConf", nFeDest.cSitConf ?? ""));

                // The command is only turned into SQL text here; it runs later in the public
                // Gravar.
                lstScript.Add(Util.ConvertIDbCommandToStringSql(cmd));
                // The comparison is exact and case-sensitive: only 'SIM' adds a replication
                // script, so each new note yields one or two scripts.
                if (replicacao == "SIM")    //Verificar se o cliente tem para ter replicação...
                {
                    lstScript.Add(Util.GerarScriptReplicacao(cmd, _codEmpresa));
                }
            }
            return lstScript;
        }
        
        /// <summary>
        /// Atualiza o status da Nota Destinada para o Usuario ser avisar para fazer a Manifestação na Tela da NFe Destinadas
        /// </summary>
        /// <param name="chaveNFe"></param>
        public static void AtualizarStatusNFe(string chaveNFe)
        {
            var str = new StringBuilder();
            str.Append("Update SoldarenNew..NFeDestinadas Set ");
            str.Append("cSitNFe = '2' ");
            // Single quotes in the key are doubled before it goes inside the literal, and a null
            // key becomes an empty string.
            str.AppendFormat("Where chNFe = '{0}' ", (chaveNFe ?? "").Replace("'", "''"));

            var dbNfe = new DbHelper();
            // This reads the store number from ConfigGeral.Config, so a ConfigGeral must have been
            // built first; otherwise Config is null here.
            dbNfe.ExecuteNonQuery(DbHelper.CriarComando(str.ToString(), 120, CommandType.Text), eTipoReplicacao.Favoritos, new int[] { Max.Desktop.Utils.ConfigGeral.Config.NumeroLoja }, true);
        }
        
        /// <summary>
        /// Valida a string de conexão com o banco de dados
        /// </summary>
        /// <returns></returns>
        private bool ValidarStringConnection()
        {
            if (!DAL.StringConnection.ToLower().Contains("data source"))
            {
                LogErros.GravarLogErros("GravarNotaDestinada", "String Conexão inválida");
                return false;
            }
            return true;
        }
    }
}
