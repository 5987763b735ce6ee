/*
 * Drives a store's mobile top-up and bill-slip operations against a remote service whose address
 * and credentials come from the DETNEW..ConfigCarga row of the current store (Geral.NumeroLoja).
 * The constructor loads that row into the public properties. Every request method builds a
 * form-style query string from those properties plus a codigo_transacao number, passes it with Url
 * to Comunicacao.RealizaSolicitacao, and deserializes the returned text into a cellcard-family
 * object. Sale methods keep a local ledger in CAIXA..Recargas keyed by store and a per-store
 * sequential Id, and Consulta and ConfirmCanc later rewrite that ledger's Status. Errors are shown
 * through Geral.Message.Show and signalled to the caller by null, false, 0 or an empty string,
 * depending on the method.
 */
using DalviZa.Db;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Geral;

namespace EvveTia.Classes.Recarga
{
    using Geral = EvveTia.Classes.Geral.Geral;

    public class Recarga
    {
        public string LoginEmpresa { get; set; }
        public string LoginUsr { get; set; }
        public string SenhaUsr { get; set; }
        public string Versao { get; set; }
        public string Uf { get; set; }
        public string DDD { get; set; }
        /// <summary>
        /// Product data parsed from the XmlCarga column at construction; stays null when the row is
        /// missing or that XML cannot be parsed.
        /// </summary>
        public cellcard DadosProdutos { get; set; }
        public int TipoOper { get; set; }
        public string Url { get; set; }
        public Recarga()
        {
            // Only the first row read is used. With no row for the store, every property keeps its
            // default (null strings, TipoOper 0), and later requests are built from those empty
            // values.
            var dr = DAL.GetDataReader(CommandSql.Select($"Select LoginEmpresa,LoginUsr,SenhaUsr,Versao,XmlCarga,UF,DDD,TipoOper,Url FROM DETNEW..ConfigCarga where CodEmpresa = {Geral.NumeroLoja}"));
            if (dr.Read())
            {
                LoginEmpresa = Convert.ToString(dr.GetValue(0));
                LoginUsr = Convert.ToString(dr.GetValue(1));
                SenhaUsr = Convert.ToString(dr.GetValue(2));
                Versao = Convert.ToString(dr.GetValue(3));
                Uf = Convert.ToString(dr.GetValue(5));
                DDD = Convert.ToString(dr.GetValue(6));
                // Prefixing "0" turns a DBNull or empty value into "0", so it converts to 0, while
                // a stored 7 becomes "07" and still converts to 7.
                TipoOper = Convert.ToInt32("0" + dr.GetValue(7));
                Url = Convert.ToString(dr.GetValue(8));
                try
                {
                    // Column 4 (XmlCarga) is parsed last and inside its own try, so bad or empty
                    // XML leaves DadosProdutos null without losing the settings already read.
                    DadosProdutos = cellcard.Deserialize(Convert.ToString(dr.GetValue(4)));
                }
                catch { }
            }
        }

        /// <summary>
        /// Doubles each single quote so a value can sit inside a quoted SQL literal: D'Avila
        /// becomes D''Avila. A null input returns null, which string interpolation renders as
        /// nothing, so the literal becomes ''.
        /// </summary>
        private static string EscapaSql(string valor)
        {
            return valor?.Replace("'", "''");
        }

        /// <summary>
        /// Carga de produdos
        /// </summary>
        public bool Carga()
        {
            // Asks the service for the product catalogue (transaction 1) and stores the raw reply
            // in XMLCarga for this store, so the next Recarga constructed parses it into
            // DadosProdutos; this instance's DadosProdutos is not reassigned.
            DataBaseHelper db = new DataBaseHelper();
            db.LimparParametros();
            try
            {
                // Only the password goes through UrlEncode; the other values are placed into the
                // query string unchanged.
                string p = $"codigo_transacao=1&loja_primaria={LoginEmpresa}&nome_primario={LoginUsr}&senha_primaria={System.Net.WebUtility.UrlEncode(SenhaUsr)}&versao={Versao}";
                string dados = Comunicacao.RealizaSolicitacao(Url, p);
                cellcard c = cellcard.Deserialize(dados);
                // A reply counts as failed only when codigoTransacao is 0 and an erro element is
                // present; a reply with any other codigoTransacao is accepted even if it carries
                // erro. Every request method below uses this same two-part check.
                if (c.codigoTransacao == 0)
                {
                    if (c.erro != null)
                    {
                        Geral.Message.Show(c.erro.mensagem);
                        return false;
                    }
                }
                // The whole reply text is stored rather than a re-serialized object, and the
                // update is not replicated. Network, parsing or database exceptions all land in
                // the catch and return false.
                db.ExecuteNonQuery($"UPDATE DETNEW..Configcarga set XMLCarga = '{EscapaSql(dados)}' WHERE CodEmpresa = {Geral.NumeroLoja}", eTipoReplicacao.NaoReplicar, null, true, CommandType.Text);
                return true;
            }
            catch (Exception ex)
            {
                Geral.Message.Show(ex.Message);
                return false;
            }
        }
        /// <summary>
        /// Grava dados da empresa
        /// </summary>
        public bool Gravar(int codEmpresa)
        {
            // Replaces the configuration row of codEmpresa: the DELETE and the INSERT travel in
            // one command text with replication, and the new row has no XMLCarga until Carga fills
            // it.
            DataBaseHelper db = new DataBaseHelper();
            db.LimparParametros();
            string sql = $"DELETE FROM detnew..configcarga WHere CodEmpresa = {codEmpresa};insert into detnew..configcarga(codempresa,loginempresa,LoginUsr,SenhaUsr,Uf,DDD,TipoOper,Url,versao)  VALUES ({codEmpresa},'{EscapaSql(LoginEmpresa)}','{EscapaSql(LoginUsr)}','{EscapaSql(SenhaUsr)}','{EscapaSql(Uf)}','{EscapaSql(DDD)}',{TipoOper},'{EscapaSql(Url)}','{EscapaSql(Versao)}')";
            // This call is outside the try, so a database error here reaches the caller instead of
            // returning false.
            db.ExecuteNonQuery(sql, eTipoReplicacao.Replicar, null, true, CommandType.Text);
            try
            {
                // Carga uses the in-memory properties, not the values just saved, and writes
                // XMLCarga to the row of Geral.NumeroLoja, which is the row just inserted only
                // when codEmpresa equals Geral.NumeroLoja.
                return Carga();
            }
            catch
            {
                return false;
            }

        }
        /// <summary>
        /// Venda de produto pin
        /// </summary>
        public cellcard VendaPin(string operadora, string codProduto, int nroTerminal, int nroOperador, double valor)
        {
            // Sells a PIN product (transaction 3, ledger tipo 3). Returns the parsed reply on
            // acceptance, or null on a service error or any exception. Whenever a reply is parsed,
            // a ledger row is inserted: Status 'N' for a rejection and 'A' for an acceptance.
            DataBaseHelper db = new DataBaseHelper();
            db.LimparParametros();
            try
            {
                // Next ledger Id for this store: with no rows COALESCE gives 0, so the first Id is
                // 1; with Ids up to 41 it is 42. The same number is sent as compra, tying the
                // remote sale to the local row.
                int nroProx = Convert.ToInt32(DAL.ExecuteScalar(CommandSql.Select($"SELECT COALESCE(MAX(Id),0)+1 FROM CAIXA..Recargas where CodEmpresa = {Geral.NumeroLoja}")));
                string p = $"codigo_transacao=3&loja_primaria={LoginEmpresa}&nome_primario={LoginUsr}&senha_primaria={System.Net.WebUtility.UrlEncode(SenhaUsr)}&versao={Versao}&compra={nroProx}&produto={codProduto}&uf_terminal={Uf}&id_terminal={nroTerminal}&bitBoleto=0&usuario_local={nroOperador}";
                string dados = Comunicacao.RealizaSolicitacao(Url, p);
                cellcard c = cellcard.Deserialize(dados);
                if (c.codigoTransacao == 0)
                {
                    if (c.erro != null)
                    {
                        Geral.Message.Show(c.erro.mensagem);
                        // The amount gets two decimals with any comma turned into a dot, so 12.5
                        // becomes 12.50 whether the current culture writes 12,50 or 12.50. The
                        // date is stored as dd/MM/yyyy HH:mm:ss text, and CodTrans is 0 because
                        // the service returned no code.
                        db.ExecuteNonQuery(
                              $"insert into Caixa..Recargas(CodEmpresa,id,NroOperador,Data,Operadora,Valor,Status,CodTrans,Nsu,ddd,fone,tipo) VALUES({Geral.NumeroLoja},{nroProx},{nroOperador},'{DateTime.Now.ToString("dd/MM/yyyy HH:mm:ss")}','{EscapaSql(operadora)}',{(valor.ToString("F").Replace(",", "."))},'N',0,'','','',3)",
                              eTipoReplicacao.NaoReplicar, null, true, CommandType.Text);
                        return null;
                    }
                }
                // An exception from this insert after the service accepted the sale is caught
                // below, so the caller gets null even though the remote sale was accepted.
                db.ExecuteNonQuery(
                                         $"insert into Caixa..Recargas(CodEmpresa,id,NroOperador,Data,Operadora,Valor,Status,CodTrans,Nsu,ddd,fone,tipo) VALUES({Geral.NumeroLoja},{nroProx},{nroOperador},'{DateTime.Now.ToString("dd/MM/yyyy HH:mm:ss")}','{EscapaSql(operadora)}',{(valor.ToString("F").Replace(",", "."))},'A','{EscapaSql(c.cod_online)}','','','',3)",
                                         eTipoReplicacao.NaoReplicar, null, true, CommandType.Text);
                return c;
            }
            catch (Exception ex)
            {
                Geral.Message.Show(ex.Message);
                return null;
            }
        }
        /// <summary>
        /// Venda recarga online
        /// </summary>
        public cellcard VendaOnline(string operadora, string codProduto, int nroTerminal, int nroOperador, double valor, string dddCli, string fone, double valorVar, string codAssinante = "")
        {

            try
            {
                // Same Id numbering as VendaPin, but the ledger rows are written through DAL
                // instead of DataBaseHelper and carry tipo 5.
                int nroProx = Convert.ToInt32(DAL.ExecuteScalar(CommandSql.Select($"SELECT COALESCE(MAX(Id),0)+1 FROM CAIXA..Recargas where CodEmpresa = {Geral.NumeroLoja}")));
                // The valor parameter is added only when valorVar is positive: valorVar 25 adds
                // &valor=25.00, while 0 leaves it out. codigoAssinante is always sent, empty by
                // default.
                string p = $"codigo_transacao=5&loja_primaria={LoginEmpresa}&nome_primario={LoginUsr}&senha_primaria={System.Net.WebUtility.UrlEncode(SenhaUsr)}&versao={Versao}&compra={nroProx}&produto={codProduto}{(valorVar > 0 ? "&valor=" + valorVar.ToString("F").Replace(",", ".") : "")}&ddd={dddCli}&fone={fone}&codigoAssinante={codAssinante}&id_terminal={nroTerminal}&bitBoleto=0&usuario_local={nroOperador}";
                string dados = Comunicacao.RealizaSolicitacao(Url, p);
                cellcard c = cellcard.Deserialize(dados);
                if (c.codigoTransacao == 0)
                {
                    if (c.erro != null)
                    {
                        Geral.Message.Show(c.erro.mensagem);
                        // The fone column takes the entered phone, or codAssinante when the phone
                        // is empty; ddd comes from the caller's dddCli.
                        DAL.ExecuteNonQuery(CommandSql.Select($@"insert into Caixa..Recargas(CodEmpresa,id,NroOperador,Data,Operadora,Valor,Status,CodTrans,Nsu,ddd,fone,tipo) VALUES({Geral.NumeroLoja},{nroProx},{nroOperador},'{DateTime.Now.ToString("dd/MM/yyyy HH:mm:ss")}','{EscapaSql(operadora)}',{valor.ToString("F").Replace(",", ".")},'N',0,'','{EscapaSql(dddCli)}','{EscapaSql(!String.IsNullOrEmpty(fone) ? fone : codAssinante)}',5)"));
                        return null;
                    }
                }
                // On acceptance, ddd, phone or subscriber code, and nsu are taken from the reply
                // instead of from the arguments.
                DAL.ExecuteNonQuery(CommandSql.Select($@"insert into Caixa..Recargas(CodEmpresa,id,NroOperador,Data,Operadora,Valor,Status,CodTrans,Nsu,ddd,fone,tipo) VALUES({Geral.NumeroLoja},{nroProx},{nroOperador},'{DateTime.Now.ToString("dd/MM/yyyy HH:mm:ss")}','{EscapaSql(operadora)}',{valor.ToString("F").Replace(",", ".")},'A','{EscapaSql(c.cod_online)}','{EscapaSql(c.nsu.ToString())}','{EscapaSql(c.ddd)}','{EscapaSql(!String.IsNullOrEmpty(c.fone) ? c.fone : c.codigoAssinante)}',5)"));
                return c;
            }
            catch (Exception ex)
            {
                Geral.Message.Show(ex.Message);
                return null;
            }
        }
        /// <summary>
        /// Venda recarga online balcao
        /// </summary>
        public cellcard VendaOnlineBalcao(int nroProx, string operadora, string codProduto, int nroTerminal, int nroOperador, double valor, string dddCli, string fone, double valorVar)
        {
            try
            {
                // No Id is allocated here: nroProx must be the Id of a row that already exists,
                // such as the value returned by VendaBalcao, because both outcomes only UPDATE
                // that row. No codigoAssinante is sent.
                string p = $"codigo_transacao=5&loja_primaria={LoginEmpresa}&nome_primario={LoginUsr}&senha_primaria={System.Net.WebUtility.UrlEncode(SenhaUsr)}&versao={Versao}&compra={nroProx}&produto={codProduto}{(valorVar > 0 ? "&valor=" + valorVar.ToString("F").Replace(",", ".") : "")}&ddd={dddCli}&fone={fone}&id_terminal={nroTerminal}&bitBoleto=0&usuario_local={nroOperador}";
                string dados = Comunicacao.RealizaSolicitacao(Url, p);
                cellcard c = cellcard.Deserialize(dados);
                if (c.codigoTransacao == 0)
                {
                    if (c.erro != null)
                    {
                        Geral.Message.Show(c.erro.mensagem);
                        // A rejection marks the existing row 'N' and records the phone that was
                        // tried.
                        DAL.ExecuteNonQuery(CommandSql.Select($"UPDATE Caixa..Recargas SET Status = 'N',Fone ='{EscapaSql(fone)}' WHERE Id ={nroProx} and CodEmpresa = {Geral.NumeroLoja}"));
                        return null;
                    }
                }
                // An acceptance leaves Status as the earlier insert set it ('A' when the row came
                // from VendaBalcao) and fills Fone, CodTrans and Nsu.
                DAL.ExecuteNonQuery(CommandSql.Select($"UPDATE Caixa..Recargas SET Fone ='{EscapaSql(fone)}',CodTrans='{EscapaSql(c.cod_online)}',Nsu ='{EscapaSql(c.nsu.ToString())}'  WHERE Id ={nroProx} and CodEmpresa = {Geral.NumeroLoja}"));
                return c;
            }
            catch (Exception ex)
            {
                Geral.Message.Show(ex.Message);
                return null;
            }
        }
        /// <summary>
        /// Venda de balcao 
        /// </summary>
        public int VendaBalcao(string operadora, string codProduto, int nroTerminal, int nroOperador, double valor, string ddd)
        {
            try
            {
                // Records a counter sale locally only, with no request to the service: Status 'A',
                // CodTrans 0, empty phone, tipo 6. Returns the new Id, or 0 when anything throws;
                // a computed Id is at least 1 while stored Ids are not negative, so 0 does not
                // collide with a real Id.
                int nroProx = Convert.ToInt32(DAL.ExecuteScalar(CommandSql.Select($"SELECT COALESCE(MAX(Id),0)+1 FROM CAIXA..Recargas where CodEmpresa = {Geral.NumeroLoja}")));
                DAL.ExecuteNonQuery(CommandSql.Select($@"insert into Caixa..Recargas(CodEmpresa,id,NroOperador,Data,Operadora,Valor,Status,CodTrans,Nsu,ddd,fone,tipo) VALUES({Geral.NumeroLoja},{nroProx},{nroOperador},'{DateTime.Now.ToString("dd/MM/yyyy HH:mm:ss")}','{EscapaSql(operadora)}',{valor.ToString("F").Replace(",", ".")},'A',0,'','{EscapaSql(ddd)}','',6)"));
                return nroProx;
            }
            catch (Exception ex)
            {
                Geral.Message.Show(ex.Message);
                return 0;
            }
        }



        /// <summary>
        /// Consultar o status da transacao
        /// </summary>
        public string Consulta(string id)
        {
            // Asks the service for a sale's status (transaction 6), sending the local Id as
            // compra. It maps the two-digit status to a ledger letter and updates the row with
            // that Id. Nothing here catches exceptions, so communication or parsing failures reach
            // the caller.
            string result = "";

            int nroProx = Convert.ToInt32(DAL.ExecuteScalar(CommandSql.Select($"SELECT COALESCE(MAX(Id),0)+1 FROM CAIXA..Recargas where CodEmpresa = {Geral.NumeroLoja}")));
            string p = $"codigo_transacao=6&loja_primaria={LoginEmpresa}&nome_primario={LoginUsr}&senha_primaria={System.Net.WebUtility.UrlEncode(SenhaUsr)}&versao={Versao}&compra={id}";
            string dados = Comunicacao.RealizaSolicitacao(Url, p);
            cellcard c = cellcard.Deserialize(dados);
            if (c.codigoTransacao == 0)
            {
                if (c.erro != null)
                {
                    // The error is only shown. Execution continues, and the row is still updated
                    // if the reply carries a status.
                    Geral.Message.Show(c.erro.mensagem);
                }
            }
            if (!String.IsNullOrEmpty(c.status))
            {
                //result
                //00 – TRANSACAO APROVADA;
                //01 - PENDENTE; 
                //02 – TRANSACAO DESFAZIDA(NAO COBRADA); 
                //03 – TRANSACAO INDETERMINADA(NECESSITA CONSULTA); 
                if (c.status == "00")
                {
                    result = "B";
                }
                if (c.status == "01")
                {
                    result = "C";
                }
                if (c.status == "02")
                {
                    result = "A";
                }
                if (c.status == "03")
                {
                    result = "C";
                }

                // Mapping: 00 gives B, 01 and 03 give C, and 02 gives A. Any other non-empty
                // status leaves result empty, and the row's Status is then set to an empty string.
                // CodTrans is overwritten with the reply's cod_online.
                DAL.ExecuteNonQuery(CommandSql.Select($"UPDATE CAIXA..Recargas set Status ='{result}',CodTrans ='{EscapaSql(c.cod_online)}' WHERE CodEmpresa = {Geral.NumeroLoja} AND Id ='{EscapaSql(id)}'"));
            }
            // Returns the letter written, or an empty string when the reply had no status.
            return result;
        }

        /// <summary>
        /// Consultar o status da transacao
        /// </summary>
        public string Consulta(int idInt)
        {
            // Same request and status mapping as the string overload, but the argument is sent as
            // cod_online. The row is found by CodTrans = idInt, so this overload works from the
            // service's transaction code instead of the local Id.
            string result = "";
            int nroProx = Convert.ToInt32(DAL.ExecuteScalar(CommandSql.Select($"SELECT COALESCE(MAX(Id),0)+1 FROM CAIXA..Recargas where CodEmpresa = {Geral.NumeroLoja}")));
            string p = $"codigo_transacao=6&loja_primaria={LoginEmpresa}&nome_primario={LoginUsr}&senha_primaria={System.Net.WebUtility.UrlEncode(SenhaUsr)}&versao={Versao}&cod_online={idInt}";
            string dados = Comunicacao.RealizaSolicitacao(Url, p);
            cellcard c = cellcard.Deserialize(dados);
            if (c.codigoTransacao == 0)
            {
                if (c.erro != null)
                {
                    Geral.Message.Show(c.erro.mensagem);
                }
            }
            if (!String.IsNullOrEmpty(c.status))
            {
                //result
                //00 – TRANSACAO APROVADA;
                //01 - PENDENTE; 
                //02 – TRANSACAO DESFAZIDA(NAO COBRADA); 
                //03 – TRANSACAO INDETERMINADA(NECESSITA CONSULTA); 
                if (c.status == "00")
                {
                    result = "B";
                }
                if (c.status == "01")
                {
                    result = "C";
                }
                if (c.status == "02")
                {
                    result = "A";
                }
                if (c.status == "03")
                {
                    result = "C";
                }

                // CodTrans is compared with an unquoted number here, while the string overload
                // matches Id with a quoted value.
                DAL.ExecuteNonQuery(CommandSql.Select($"UPDATE CAIXA..Recargas set Status ='{result}',CodTrans ='{EscapaSql(c.cod_online)}' WHERE CodEmpresa = {Geral.NumeroLoja} AND CodTrans ={idInt}"));
            }
            return result;
        }

        /// <summary>
        /// Sends transaction 7 with confCanc as cod_retorno for the sale whose local Id is id. It
        /// returns false only for a service error and lets exceptions propagate.
        /// </summary>
        public bool ConfirmCanc(string id, int confCanc)
        {
            int nroProx = Convert.ToInt32(DAL.ExecuteScalar(CommandSql.Select($"SELECT COALESCE(MAX(Id),0)+1 FROM CAIXA..Recargas where CodEmpresa = {Geral.NumeroLoja}")));
            string p = $"codigo_transacao=7&loja_primaria={LoginEmpresa}&nome_primario={LoginUsr}&senha_primaria={System.Net.WebUtility.UrlEncode(SenhaUsr)}&versao={Versao}&compra={id}&cod_retorno={confCanc}";
            string dados = Comunicacao.RealizaSolicitacao(Url, p);
            cellcard c = cellcard.Deserialize(dados);
            if (c.codigoTransacao == 0)
            {
                if (c.erro != null)
                {
                    Geral.Message.Show(c.erro.mensagem);
                    return false;
                }
            }
            // A reply cod_retorno of 0 writes B and any other value, such as 1, writes C, the same
            // letters Consulta writes for statuses 00 and 01.
            string st = Convert.ToInt32(c.cod_retorno) == 0 ? "B" : "C";
            DAL.ExecuteNonQuery(CommandSql.Select($"UPDATE CAIXA..Recargas set Status ='{st}' WHERE CodEmpresa = {Geral.NumeroLoja} AND Id ='{EscapaSql(id)}'"));
            return true;
        }
        /// <summary>
        /// consulta dos recargas pendentes de confirmacao
        /// </summary>
        public cellcardPendentes ConsultaPendentes(DateTime data)
        {
            // The date is sent as year, month and day digits with no separators (yyyyMMdd).
            string p = $"codigo_transacao=8&loja_primaria={LoginEmpresa}&nome_primario={LoginUsr}&senha_primaria={System.Net.WebUtility.UrlEncode(SenhaUsr)}&versao={Versao}&dataConsulta={data.ToString("yyyyMMdd")}";
            string dados = Comunicacao.RealizaSolicitacao(Url, p);
            cellcard c = cellcard.Deserialize(dados);
            if (c.codigoTransacao == 0)
            {
                if (c.erro != null)
                {
                    // This method shows the error with a Windows Forms MessageBox directly instead
                    // of Geral.Message.
                    System.Windows.Forms.MessageBox.Show(c.erro.mensagem);
                }
            }
            // The pendentes part is returned even when the reply carried an error.
            return c.pendentes;
        }
        /// <summary>
        /// consultar de lLimite de credito
        /// </summary>
        public double ConsultaLimite()
        {
            // Transaction 9. A service error returns 0, which the caller cannot tell apart from a
            // zero limit. Like the query methods that follow, it has no try, so exceptions reach
            // the caller.
            string p = $"codigo_transacao=9&loja_primaria={LoginEmpresa}&nome_primario={LoginUsr}&senha_primaria={System.Net.WebUtility.UrlEncode(SenhaUsr)}&versao={Versao}";
            string dados = Comunicacao.RealizaSolicitacao(Url, p);
            cellcard c = cellcard.Deserialize(dados);
            if (c.codigoTransacao == 0)
            {
                if (c.erro != null)
                {
                    Geral.Message.Show(c.erro.mensagem);
                    return 0;
                }
            }
            return Convert.ToDouble(c.limite_disponivel);
        }
        /// <summary>
        /// consulta de boletos
        /// </summary>
        public System.Collections.Generic.List<cellcardBolBoleto> ConsultaBoletos()
        {
            string p = $"codigo_transacao=10&loja_primaria={LoginEmpresa}&nome_primario={LoginUsr}&senha_primaria={System.Net.WebUtility.UrlEncode(SenhaUsr)}&versao={Versao}";
            string dados = Comunicacao.RealizaSolicitacao(Url, p);
            // cellcardBol.Deserialize expects a root element named cellcardBol, so <cellcard> and
            // </cellcard> are renamed by replacing the text cellcard> with cellcardBol>. Any other
            // tag name ending in cellcard is renamed too, and an opening tag carrying attributes
            // does not match.
            cellcardBol c = cellcardBol.Deserialize(dados.Replace("cellcard>", "cellcardBol>"));
            if (c.codigoTransacao == 0)
            {
                if (c.erro != null)
                {
                    Geral.Message.Show(c.erro.mensagem);
                }
            }
            // The list is returned even after an error; with no boletos element it is the empty
            // list created by the cellcardBol constructor.
            return c.boletos;
        }
        public cellcardBol ConsultaBoleto(int codBoleto)
        {
            // Transaction 11 fetches one slip by number. The whole object is returned even after
            // an error, so callers must check erro themselves.
            string p = $"codigo_transacao=11&loja_primaria={LoginEmpresa}&nome_primario={LoginUsr}&senha_primaria={System.Net.WebUtility.UrlEncode(SenhaUsr)}&versao={Versao}&boleto={codBoleto}";
            string dados = Comunicacao.RealizaSolicitacao(Url, p);
            cellcardBol c = cellcardBol.Deserialize(dados.Replace("cellcard>", "cellcardBol>"));
            if (c.codigoTransacao == 0)
            {
                if (c.erro != null)
                {
                    Geral.Message.Show(c.erro.mensagem);
                }
            }
            return c;
        }
        public cellcardBol EmitirBolAnt(double valor)
        {
            // Transaction 12, with the amount formatted like the sale amounts: 150 becomes 150.00.
            string p = $"codigo_transacao=12&loja_primaria={LoginEmpresa}&nome_primario={LoginUsr}&senha_primaria={System.Net.WebUtility.UrlEncode(SenhaUsr)}&versao={Versao}&valor={valor.ToString("F").Replace(",", ".")}";
            string dados = Comunicacao.RealizaSolicitacao(Url, p);
            cellcardBol c = cellcardBol.Deserialize(dados.Replace("cellcard>", "cellcardBol>"));
            if (c.codigoTransacao == 0)
            {
                if (c.erro != null)
                {
                    Geral.Message.Show(c.erro.mensagem);
                }
            }
            return c;
        }
        /// <summary>
        /// consulta do resumo do dia
        /// </summary>
        public cellcardR ConsultaTotalDia(DateTime data)
        {
            string p = $"codigo_transacao=13&loja_primaria={LoginEmpresa}&nome_primario={LoginUsr}&senha_primaria={System.Net.WebUtility.UrlEncode(SenhaUsr)}&versao={Versao}&dataConsulta={data.ToString("yyyyMMdd")}";
            string dados = Comunicacao.RealizaSolicitacao(Url, p);
            // Same root renaming, this time to cellcardR, for the day summary reply of transaction
            // 13.
            cellcardR c = cellcardR.Deserialize(dados.Replace("cellcard>", "cellcardR>"));
            if (c.codigoTransacao == 0)
            {
                if (c.erro != null)
                {
                    Geral.Message.Show(c.erro.mensagem);
                }
            }
            return c;
        }
        /// <summary>
        /// consulta vendas do dia
        /// </summary>
        public cellcardRVendas ConsultaDetalheDia(DateTime data)
        {
            // This method and the next two differ only in codigo_transacao (15, 16, 17). Each
            // returns just the vendas part of a cellcardR reply, even after an error.
            string p = $"codigo_transacao=15&loja_primaria={LoginEmpresa}&nome_primario={LoginUsr}&senha_primaria={System.Net.WebUtility.UrlEncode(SenhaUsr)}&versao={Versao}&dataConsulta={data.ToString("yyyyMMdd")}";
            string dados = Comunicacao.RealizaSolicitacao(Url, p);
            cellcardR c = cellcardR.Deserialize(dados.Replace("cellcard>", "cellcardR>"));
            if (c.codigoTransacao == 0)
            {
                if (c.erro != null)
                {
                    Geral.Message.Show(c.erro.mensagem);
                }
            }
            return c.vendas;
        }
        public cellcardRVendas ConsultaResumoDia(DateTime data)
        {
            string p = $"codigo_transacao=16&loja_primaria={LoginEmpresa}&nome_primario={LoginUsr}&senha_primaria={System.Net.WebUtility.UrlEncode(SenhaUsr)}&versao={Versao}&dataConsulta={data.ToString("yyyyMMdd")}";
            string dados = Comunicacao.RealizaSolicitacao(Url, p);
            cellcardR c = cellcardR.Deserialize(dados.Replace("cellcard>", "cellcardR>"));
            if (c.codigoTransacao == 0)
            {
                if (c.erro != null)
                {
                    Geral.Message.Show(c.erro.mensagem);
                }
            }
            return c.vendas;
        }
        public cellcardRVendas Relvendas(DateTime data)
        {
            string p = $"codigo_transacao=17&loja_primaria={LoginEmpresa}&nome_primario={LoginUsr}&senha_primaria={System.Net.WebUtility.UrlEncode(SenhaUsr)}&versao={Versao}&dataConsulta={data.ToString("yyyyMMdd")}";
            string dados = Comunicacao.RealizaSolicitacao(Url, p);
            cellcardR c = cellcardR.Deserialize(dados.Replace("cellcard>", "cellcardR>"));
            if (c.codigoTransacao == 0)
            {
                if (c.erro != null)
                {
                    Geral.Message.Show(c.erro.mensagem);
                }
            }
            return c.vendas;
        }

    }
}
