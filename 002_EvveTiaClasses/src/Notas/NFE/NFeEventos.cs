/*
 * Stores and queries NF-e events in the NFeEventos table, keyed by access key, event code and
 * sequence. It also sends events to the Sefaz event-reception web service. RegistrarManifDest
 * builds one batch for a list of access keys and signs each event with the configured certificate.
 * It then submits the batch, inserts a row for each event the service answers with status 135, and
 * collects messages for the rest. The lookups read single rows by key and code or by key and
 * sequence. SeqEventoCCe gives the next sequence for code 110110, ConsultaCCe lists those events
 * with invoice, company and person data, and ExistEvento checks whether an event exists.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Text;
using System.Xml;
using NFeLib.NFE.BaseNF.Servicos.RecepcaoEvento;
using NFeLib.NFE.Utils;
using NFeLib.NFE.WebServices;

namespace EvveTia.Classes.Notas.NFE
{
	using Classes.AcessoDados;
	using Config;
	using EvveTia.Classes.Notas.NFE.FuncoesDiversas;
	using Geral;
	using DalviZa.Db;

	#region CLASS: NFeEventos
	[DataBase(NOME = "DETNEW..")]
    public class NFeEventos : Gerenciador
    {
	    public class CCeItens
	    {
            public string Descricao { get; set; }
	    }
	    #region CCe

	    /// <summary>
	    /// When RegistrarManifDest inserts a row, this holds only the date part, and ConsultaCCe's
	    /// Between filter compares against it.
	    /// </summary>
	    public DateTime DataEvento { get; set; }
        public string ChaveNFe { get; set; }
        public int CodEvento { get; set; }
        public int SeqEvento { get; set; }
        public string NumProtocolo { get; set; }
        public string Status { get; set; }
        public string DataHoraRecEvento { get; set; }
        public string SignatureAut { get; set; }
        public string InfProtAut { get; set; }
        public string Texto { get; set; }

        /// <summary>
        /// Looks up by access key and event code; SeqEvento is not part of the filter.
        /// </summary>
        public static NFeEventos Buscar(string chaveNFe, int codEvento)
        {
            StringBuilder sql = new StringBuilder();
            sql.Append("Select DataEvento,ChaveNFe,CodEvento, ");
            sql.Append("SeqEvento,NumProtocolo,Status,DataHoraRecEvento, ");
            sql.Append("Texto,SignatureAut,InfProtAut ");
            sql.Append("From NFeEventos ");
            sql.Append("Where ChaveNFe = @chaveNFe ");
            sql.Append("And CodEvento = @codEvento ");

            IDbCommand com = DAL.ObjectCommand(sql.ToString());
            com.Parameters.Add(DAL.ObjectParameter("@chaveNFe", chaveNFe));
            com.Parameters.Add(DAL.ObjectParameter("@codEvento", codEvento));

            return Find<NFeEventos>(com);
        }

        /// <summary>
        /// Filters on key and sequence but not on event code, so a row of any event type with that
        /// sequence can match.
        /// </summary>
        public static NFeEventos FindCCe(string chaveNFe, int seqEvento)
        {
            StringBuilder sql = new StringBuilder();
            sql.Append("Select DataEvento,ChaveNFe,CodEvento, ");
            sql.Append("SeqEvento,NumProtocolo,Status,DataHoraRecEvento, ");
            sql.Append("Texto,SignatureAut,InfProtAut ");
            sql.Append("From NFeEventos ");
            sql.Append("Where ChaveNFe = @chaveNFe ");
            sql.Append("And SeqEvento = @seqEvento ");

            IDbCommand com = DAL.ObjectCommand(sql.ToString());
            com.Parameters.Add(DAL.ObjectParameter("@chaveNFe", chaveNFe));
            com.Parameters.Add(DAL.ObjectParameter("@seqEvento", seqEvento));

            return Find<NFeEventos>(com);
        }

        public static int SeqEventoCCe(string chaveNFe)
        {
            StringBuilder sql = new StringBuilder();
            // The inner Isnull treats null sequences as 0, and the outer one turns the Max of an
            // empty set into 0.
            sql.Append("Select Isnull(Max(Isnull(SeqEvento,0)),0) ");
            sql.Append("From NFeEventos ");
            sql.Append("Where ChaveNFe = @chaveNFe ");
            sql.Append("And CodEvento = 110110 ");

            IDbCommand com = DAL.ObjectCommand(sql.ToString());
            com.Parameters.Add(DAL.ObjectParameter("@chaveNFe", chaveNFe));

            int seqEvento = Convert.ToInt32(DAL.ExecuteScalar(com));
            // The next sequence is the highest stored one plus one. With no 110110 rows this gives
            // 1; with stored sequences 1 and 2 it gives 3.
            return seqEvento + 1;
        }

        /// <summary>
        /// numNF and nomePessoa are used with LIKE, so callers supply their own wildcards, and
        /// Between includes both dates. Only event code 110110 rows joined to an invoice of the
        /// given company are returned, ordered by issue date and then person name.
        /// </summary>
        public static DataTable ConsultaCCe(DateTime dataInicial, DateTime dataFinal, int codigoEmpresa, string numNF, string nomePessoa)
        {
            StringBuilder sql = new StringBuilder();
            IDbCommand com = DAL.ObjectCommand();

            sql.Append("Select ");
            sql.Append("NC.CodPessoa,NC.CodEmpresa,");
            sql.Append("NC.NumNF,NC.DataEmissao, ");
            sql.Append("PE.Nome NomePessoa,EM.RazaoSocial NomeEmpresa, ");
            sql.Append("NE.DataEvento,NE.ChaveNFe,NE.CodEvento,NE.SeqEvento, ");
            sql.Append("NE.NumProtocolo,NE.DataHoraRecEvento,NE.Texto,  ");
            sql.Append("NE.SignatureAut,NE.InfProtAut  ");
            sql.Append("From NFSaidaCab NC ");
            sql.Append("Inner Join EmpresaNf EM ");
            sql.Append("On NC.CodEmpresa = EM.CodEmpresa ");
            sql.Append("Inner Join Pessoa PE ");
            sql.Append("On NC.CodPessoa = PE.CodPessoa ");
            sql.Append("Inner Join NFeEventos NE ");
            sql.Append("On NC.ChaveNFe = NE.ChaveNFe ");
            sql.Append("And NE.CodEvento = 110110 ");
            sql.Append("Where NE.DataEvento Between @dataInicial And @dataFinal ");
            sql.Append("And NC.NumNF Like @numNF ");
            sql.Append("And NC.CodEmpresa = @codigoEmpresa ");
            sql.Append("And PE.Nome Like @nomePessoa ");
            sql.Append("Order By NC.DataEmissao,PE.Nome ");

            com.CommandText = sql.ToString();
            com.Parameters.Add(DAL.ObjectParameter("@dataInicial", dataInicial));
            com.Parameters.Add(DAL.ObjectParameter("@dataFinal", dataFinal));
            com.Parameters.Add(DAL.ObjectParameter("@numNF", numNF));
            com.Parameters.Add(DAL.ObjectParameter("@nomePessoa", nomePessoa));
            com.Parameters.Add(DAL.ObjectParameter("@codigoEmpresa", codigoEmpresa));
            return DAL.GetDataTable(com);
        }
        /// <summary>
        /// Returns a builder of error text that stays empty when every key in the batch is
        /// accepted. Each event carries seqEvento as text.
        /// </summary>
        public static StringBuilder RegistrarManifDest(NFeConfig nfeConfig, List<string> lstChaveNFe, EmpresaNf empresa, string descricaoEvento, TipoEvento tipoEvento, int seqEvento)
        {
            StringBuilder sb = new StringBuilder();

            try
            {
                var cert = NFeLib.NFE.Utils.CertificadoDigital.BuscaCertificado(out string subjectName, nfeConfig.CertificadoDigital,
                    nfeConfig.SenhaCertificadoDigital, nfeConfig.IsA3,
                    nfeConfig.SerieCertificado
                );
                // The endpoint is chosen from the company's UF, TipoAmbiente, model "55" and the
                // event-reception service. The 200000 timeout is passed to WebRequestWS unchanged.
                IWebService webserviceEvento = new WebRequestWS(
                    ConfigWsUrls.ConfigServico("1", empresa.UF, nfeConfig.TipoAmbiente, "55", TipoServico.NFeRecepcaoEvento),
                    cert, "NFeRecepcaoEvento4"
                )
                {
                    Timeout = 200000
                };

                // Gerando o arquivo XML de solicitação de execução do evento de acordo com o tipo escolhido
                XmlDocument loteEvento = FuncoesNFe.GeraLoteEventoNFe(1);

                var tipoEventoInt = (int) tipoEvento;
                CertificadoDigital cert_NFe = new CertificadoDigital();

                // Builds one event per access key, all sharing seqEvento, descricaoEvento and
                // tipoEvento. The first two characters of the company's city code are passed to
                // EventoNFe, so a city code shorter than two characters throws and ends in the
                // catch below.
                foreach (evento evento in lstChaveNFe.Select(chaveNFe =>
                    FuncoesNFe.EventoNFe(nfeConfig, chaveNFe, empresa.CodCidade.ToString().Substring(0, 2),
                        empresa.Cnpj, seqEvento.ToString(),
                        descricaoEvento, tipoEvento)))
                {
                    // Fields that belong to other event types are cleared before the event is
                    // turned into XML.
                    evento.infEvento.soldarenEvento.nProt = null;
                    evento.infEvento.soldarenEvento.xJust = null;
                    evento.infEvento.soldarenEvento.xCorrecao = null;
                    evento.infEvento.soldarenEvento.xCondUso = null;
                    XmlElement elemento = null;

                    // Only the infEvento element is signed; the returned document is then copied
                    // into the batch.
                    var doc = NFeLib.NFE.Utils.CertificadoDigital.Assinar(
                        FuncoesNFe.GeraXMLEventoNFe(evento), "infEvento", cert, out elemento,
                        out var msg);

                    // A node from the signed document must be imported into the batch document
                    // before it can be appended there.
                    var nodoEvento = loteEvento.ImportNode(doc.DocumentElement, true);
                    loteEvento.DocumentElement.AppendChild(nodoEvento);
                }

                // All events in the list are sent in a single request.
                retEnvEvento retCancelamento = webserviceEvento.RecepcaoEvento(loteEvento);

                if (retCancelamento != null)
                {
                    if (retCancelamento.retEvento.Count > 0)
                    {
                        foreach (var retEvento in retCancelamento.retEvento)
                        {
                            // Only status 135 counts as success. Any other status adds that key
                            // and its xMotivo to the result instead of saving a row.
                            if (retEvento.infEvento.cStat == 135)
                            {
                                // The saved row takes the key from the response, not the request.
                                // Its date is built from the current date formatted as dd/MM/yyyy,
                                // so the time of day is dropped.
                                NFeEventos newEvento = new NFeEventos()
                                {
                                    ChaveNFe = retEvento.infEvento.chNFe,
                                    CodEvento = tipoEventoInt,
                                    DataEvento = System.DateTime.Now.ToString("dd/MM/yyyy").ToDateTime(),
                                    SeqEvento = 1,
                                    Status = retEvento.infEvento.cStat.ToString(),
                                    NumProtocolo = retEvento.infEvento.nProt,
                                    DataHoraRecEvento = retEvento.infEvento.dhRegEvento
                                };
                                DbHelper db = new DbHelper();
                                db.ExecuteNonQueryObjeto<NFeEventos>(newEvento, eTipoPersistencia.Inserir);
                            }
                            else
                            {
                                sb.Append("Chave NFe " + retEvento.infEvento.chNFe + Environment.NewLine + " Erro: " +
                                          retEvento.infEvento.xMotivo + Environment.NewLine + Environment.NewLine);
                            }
                        }
                    }
                    else
                    {
                        // The response has no per-event results, so the batch-level reason is
                        // reported.
                        sb.Append("Erro " + retCancelamento.xMotivo);
                    }
                }
                else
                {
                    // A null response is reported as a communication failure.
                    sb.Append("Houve Erros de Comunicação com o Sefaz Tente mais Tarde. ");
                }

                return sb;
            }

            catch (Exception ex)
            {
                // Any exception, from certificate lookup to an insert, ends processing. Its
                // message is appended to what was already collected, and rows inserted for earlier
                // keys are not undone here.
                sb.Append(ex.Message);
                return sb;
            }
            
        }


        public static bool ExistEvento(string chaveNFe, int codEvento)
        {
            StringBuilder sql = new StringBuilder();
            sql.Append("Select Isnull(Count(*),0) ");
            sql.Append("From NFeEventos ");
            sql.Append("Where ChaveNFe = @chaveNFe ");
            sql.Append("And CodEvento = @codEvento ");

            IDbCommand com = DAL.ObjectCommand(sql.ToString());
            com.Parameters.Add(DAL.ObjectParameter("@chaveNFe", chaveNFe));
            com.Parameters.Add(DAL.ObjectParameter("@codEvento", codEvento));

            int rslt = Convert.ToInt32(DAL.ExecuteScalar(com));

            // True when at least one row exists for the key and event code.
            return rslt > 0;
        }
        
		#endregion
    }
	#endregion
}
