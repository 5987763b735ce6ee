/*
 * Gathers one day's sales for one store from the local database and posts them with a bearer token
 * to a remote service, then records the outcome in a history log table. EnviarVendaCliente calls
 * BuscarAutorizacao first. It runs the SQL below, turns each result row into a MelhorCompra, posts
 * the list and writes one log row. MelhorCompra is both the sender and the shape of each posted
 * sale. RetornoApiToken is the reply shape for both calls: sign-in fills token, and the send path
 * reads status and mensage.
 */
using EvveTia.Classes.Geral;
using DalviZa.Db;
using System;
using System.Collections.Generic;
using System.Data;
using System.Net.Http;

namespace EvveTia.Classes.Integracoes.ClienteMelhorCompra
{
    /// <summary>
    /// The lowercase property names match the column aliases of the final SELECT, which the reader
    /// loop reads by name.
    /// </summary>
    public class MelhorCompra
    {
        public string pharmacy { get; set; }
        public string client { get; set; }
        public string sale_id { get; set; }
        public string date_release { get; set; }
        public string canceled { get; set; }
        public string ticket { get; set; }
        public string ecf { get; set; }
        public string value { get; set; }
        /// <summary>
        /// The base address comes from the "MelhorCompra.Url" app setting. When the key is absent,
        /// the built-in default is used.
        /// </summary>
        static readonly string UrlBase = System.Configuration.ConfigurationManager.AppSettings["MelhorCompra.Url"] ?? "http://203.0.113.10:5000";
        /// <summary>
        /// Entry 0 is used for sign-in and entry 1 for posting sales.
        /// </summary>
        string[] _url = new string[]
        {
            UrlBase + "/auth/signin",
            UrlBase + "/releases",
            UrlBase + "/historic/:id"
        };

        /// <summary>
        /// Returns the token stored in general configuration when there is one, without calling the
        /// service. Otherwise it signs in with the company CNPJ as user and the stored password,
        /// and saves the new token for later runs.
        /// </summary>
        private RetornoApiToken BuscarAutorizacao(int codEmpresa)
        {
            string token = DataBaseExtensoes.GetConfiguracaoGeral("W_CLIENTEMELHORCOMPRATOKEN");
            if (string.IsNullOrEmpty(token))
            {
                string senha = DataBaseExtensoes.GetConfiguracaoGeral("W_CLIENTEMELHORCOMPRASENHA");
                // The user name sent to sign-in is the CNPJ of the company with this code.
                string usuario =  EmpresaNf.ConsultarCnpjDaEmpresaPeloCodigo(codEmpresa);
                // Sign-in runs only when a password is stored. With no password and no token, the
                // empty token makes the caller stop.
                if (!string.IsNullOrEmpty(senha))
                {
                    RetornoApiToken retorno = Internet.PostClienteMelhorCompra<RetornoApiToken>(_url[0],null, usuario, senha, "");
                    // Once the token is saved, later runs take the stored-token path and skip
                    // sign-in until the setting is cleared.
                    DataBaseExtensoes.GravarConfigGeral("W_CLIENTEMELHORCOMPRATOKEN", retorno.token);
                    return retorno;
                }                   
            }

            // Only token is set here, so status and the other fields keep their defaults.
            return new RetornoApiToken() { token = token };
        }

        /// <summary>
        /// Sends the sales of dataReferencia for company codEmpresa. Nothing is queried or logged
        /// when no token is available.
        /// </summary>
        public void EnviarVendaCliente(DateTime dataReferencia, int codEmpresa)
        {

            RetornoApiToken retorno = BuscarAutorizacao(codEmpresa);
            if (string.IsNullOrEmpty(retorno.token))
                return;

            // The batch empties caixa..TMPcupomfiscal and refills it from three sources for the
            // day and company: coupon rows with status F or N; returned pre-sales with status D,
            // stored with negated quantity, price and total; and decrypted cash-log rows marked N.
            // It then groups by CNPJ, customer CPF, pre-sale, time, cancel flag and coupon and
            // sums the totals. Only customers whose CPF text has 11 characters are kept. Negative
            // totals are flagged canceled and keep the coupon time; other rows take the first
            // payment time or, failing that, the cash-log detail time.
            string comand = string.Format(@"declare @Data date = '{0}'
                            declare @CodEmpresa as int = {1}

                            truncate table caixa..TMPcupomfiscal;

                            insert into caixa..TMPcupomfiscal( CodEmpresa_cf,Cliente_cf,NroCupom_Cf, NroVendedor_Cf,CodProduto_Cf,Quantidade_Cf,PrecoUnitario_Cf,PrecoTotal_Cf,DataHora_Cf,Status_Cf,PrecoCad_cf,PreVenda_cf ) 
                            select codempresa_cf,Cliente_cf ,NroCupom_cf,nrovendedor_cf,codproduto_cf,Quantidade_Cf,PrecoUnitario_Cf,(CASE WHEN PrecoTotal_cf = (Quantidade_cf *0.01) THEN  (Quantidade_Cf * PrecoUnitario_Cf) ELSE PrecoTotal_cf END) as PrecoTotal_cf ,DataHora_Cf,Status_Cf,PrecoCad_cf,COALESCE(Prevenda_cf,0) as Prevenda_cf from caixa..cupomfiscal 
                            where Status_cf IN('F','N') AND cast(DataHora_Cf as date) = @Data
                            and CodEmpresa_cf = @CodEmpresa
                            UNION ALL 
                            select prevenda.codempresa,CodPessoa,prevenda.numprevenda,prevenda.NumVendedor,CodProduto,QuantSol * -1,Preco*-1,(QuantSol *Pliquido)*-1,Data,'F',PrecoCad,PRevenda.NumPrevenda  from DETNEW..PreVenda 
                            inner join DETNEW..PreVendaProd on PreVendaProd.NumPrevenda = PreVenda.NumPrevenda and PrevendaProd.CodEmpresa = Prevenda.CodEmpresa 
                            where Status ='D' and cast(Data as date) = @Data
                            and PreVenda.CodEmpresa = @CodEmpresa
                            union all
                            SELECT CODEMPRESA_LC,
                            cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col5_Lc)) as Numeric(18,0)) ,
                            numero_lc,
                            cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col1_Lc)) as int),cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col2_Lc)) as VARCHAR),cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col3_Lc)) as int),( cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col4_Lc)) as Numeric(18,2)) / cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col3_Lc)) as int)),(CASE WHEN cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col4_Lc)) as Numeric(18,2)) = (cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col3_Lc)) as int) *0.01) THEN  (cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col3_Lc)) as int) * ( cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col4_Lc)) as Numeric(18,2)) / cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col3_Lc)) as int))) ELSE cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col4_Lc)) as Numeric(18,2)) END),DATAHORA_LC, 'N' as STATUS_CF,cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col8_Lc)) as Numeric(18,2)),COALESCE(cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col7_Lc)) as Numeric(18,0)),0)  FROM CAIXA..LOGCAIXA 
                            WHERE cast(DataHora_Lc as date) = @Data
                            and CodEmpresa_Lc = @CodEmpresa

                            select CNPJ as pharmacy,
	                                Cliente as client,
	                                NumPrevenda as sale_id,
	                                DataHora as date_release,
	                                Cancelado as  canceled,
	                                Cupom as Ticket,
	                                '0001' as ecf,
	                                sum(ValorVenda) as value
                            from (
                            select CNPJ,
	                                (Select top(1) cpf from DETNEW..Pessoa where codpessoa = cliente_cf) as Cliente,
	                                PreVenda_cf as NumPrevenda,
	                                case when PrecoTotal_cf < 0 then DataHora_cf else coalesce((select top(1) DataHora_cfp from caixa..cupomformapagto where nrocupom_cfp = NroCupom_Cf and codempresa_cfp = CodEmpresa),
	                                (select top(1) DataHora_lcf from caixa..logcaixadet where numero_lcf = NroCupom_Cf and codempresa_lcf = CodEmpresa)) end as DataHora,
	                                case when PrecoTotal_cf < 0 then 'true' else 'false' end as cancelado,
	                                PrecoTotal_Cf as ValorVenda,
                                    NroCupom_cf as Cupom
                            from caixa..TMPcupomfiscal as tmp
                            inner join DETNEW..EmpresaNf on EmpresaNf.CodEmpresa = tmp.CodEmpresa_cf
                            ) as Res

                            where len(Cliente) = 11
                            group by CNPJ,
	                                    Cliente,
	                                    NumPrevenda,
	                                    DataHora,
	                                    Cancelado,
	                                    Cupom", dataReferencia.ToString("dd/MM/yyyy"), codEmpresa);

            DbHelper database = new DbHelper();
            // The reader yields only the rows of the final SELECT, because the TRUNCATE and INSERT
            // statements return no result set.
            IDataReader reader = database.GetDataReader(DbHelper.CriarComando(comand), false);
            List<MelhorCompra> lvenda = new List<MelhorCompra>();
            while (reader.Read())
            {
                MelhorCompra melhorCompra = new MelhorCompra();
                // A DBNull column becomes an empty string through ToString, so a row with no time
                // found yields date_release "".
                melhorCompra.pharmacy = reader["pharmacy"].ToString();
                melhorCompra.client = reader["client"].ToString();
                melhorCompra.sale_id = reader["sale_id"].ToString();
                melhorCompra.date_release = reader["date_release"].ToString();
                melhorCompra.canceled = reader["canceled"].ToString();
                melhorCompra.ticket = reader["ticket"].ToString();
                melhorCompra.ecf = reader["ecf"].ToString();
                // The summed value is formatted by ToString, so its decimal separator follows the
                // current culture.
                melhorCompra.value = reader["value"].ToString();

                lvenda.Add(melhorCompra);

            }

            // With no rows, nothing is posted and no log row is written.
            if (lvenda.Count > 0)
            {
                // This call passes only the token and no user or password; the reply's status and
                // mensage decide which log SQL runs.
                RetornoApiToken retornoApp = Internet.PostClienteMelhorCompra<List<MelhorCompra>>(_url[1], lvenda,"", "", retorno.token);
                // Single quotes are doubled so the message can sit inside the SQL string literals
                // below.
                string mensagem = (retornoApp.mensage ?? string.Empty).Replace("'", "''");
      
                // On success, the code inserts a log row when the loyalty log has no row for that
                // day. When one exists, it updates the day's log rows to status 1.
                if (retornoApp.status == 200)
                {
                    // The existence check matches any log row with that date, whatever its company
                    // code. The inserted row holds the company code, the date text, the message
                    // and status 1.
                    string sql = string.Format(
                   @"declare @DataReferencia as date = (select top(1) Data from HISTORICO..LogClienteMelhorCompra where cast(data as date) = '{0}')
                                    if @DataReferencia is null
	                                    begin
		                                    INSERT INTO HISTORICO..LogClienteMelhorCompra VALUES({1}, '{2}', '{3}', 1)
	                                    end 
                                    else
	                                    begin
		                                    UPDATE HISTORICO..LogClienteMelhorCompra set Status = 1, Mensagem = '{4}'  where cast(data as date) = '{5}'
	                                    end", dataReferencia, codEmpresa, dataReferencia.ToString(), mensagem, mensagem, dataReferencia);
                    database.ExecuteNonQuery(DbHelper.CriarComando(sql), eTipoReplicacao.SomenteLocal);
                }
                else
                {
                    // Each non-200 reply adds a new row with status 0, so repeated failures on the
                    // same day add one row per attempt.
                    string sql = string.Format("INSERT INTO HISTORICO..LogClienteMelhorCompra VALUES({0}, '{1}', '{2}', 0)", codEmpresa, dataReferencia.ToString(), mensagem);
                    database.ExecuteNonQuery(DbHelper.CriarComando(sql), eTipoReplicacao.SomenteLocal);
                }
            }

            
        }
    }


    /// <summary>
    /// Reply shape shared by sign-in and sales posting. EnviarVendaCliente reads token from sign-in
    /// and status and mensage from the post.
    /// </summary>
    public class RetornoApiToken
    {
        public int id { get; set; }
        public int status { get; set; }
        public string name { get; set; }
        public string cnpj { get; set; }
        public string iat { get; set; }
        public string token { get; set; }
        public DateTime started_at { get; set; }
        public string mensage { get; set; }
    }

}
