/*
 * Gathers one company's daily closing figures from its store databases, shapes them into a Dados
 * object with per-payment Vendas entries and a Colaborador list, and either returns that object or
 * posts it to a configured URL. BuscarDados runs two T-SQL batches, one for seller metrics and one
 * for company indicators. Each batch loads month-to-date sales and returns into a temp table,
 * computes named metrics mostly for the reference day, and pivots the metric names into columns.
 * The C# side then reads those columns by name and falls back to defaults when a metric produced
 * no column. EnviarFechamentoRedePrecoBaixo and ConsultarDados are the public entry points; they
 * differ only in the estaEnviando flag and in whether the result is posted.
 */
using EvveTia.Classes.Config;
using DalviZa.Db;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Linq;

namespace EvveTia.Classes.Integracoes.PrecoBaixo
{
    /// <summary>
    /// Payload for one company and reference day. Newtonsoft serializes every public property
    /// except the two marked JsonIgnore, using the property names exactly as written, lowercase
    /// included.
    /// </summary>
    public class Dados
    {
        /// <summary>
        /// Newtonsoft leaves this out of the JSON output.
        /// </summary>
        [JsonIgnore]
        public int CodEmpresa { get; set; }
        /// <summary>
        /// Copied as text from the pivot's Cnpj column, which every indicator section takes from
        /// detnew..EmpresaNf. It is an empty string when that column is absent.
        /// </summary>
        public string cnpj { get; set; }
        /// <summary>
        /// Taken from the pivot's Data column when one exists, otherwise from the date passed to
        /// BuscarDados.
        /// </summary>
        public DateTime referencia { get; set; }
        /// <summary>
        /// The ATENDIMENTOS column: distinct cupons of the reference day, excluding returns. The
        /// SQL counts them per seller and the pivot adds those counts into one value.
        /// </summary>
        public float atendimentos { get; set; }
        /// <summary>
        /// Copied from the DINHEIRO entry's devolucao, which is the DEVOLUCAO column: the sum of
        /// movements with Codigo_cov 5 on the reference day.
        /// </summary>
        public float devolucao { get; set; }
        /// <summary>
        /// Margin percentage for the reference day, (sales - cost) / sales × 100, over items whose
        /// pricing description does not contain USO E CONSUMO. Sales of 200 with cost of 150 give
        /// 25. Days whose sales sum to zero produce no row, which avoids dividing by zero.
        /// </summary>
        public float rentabilidadeDia { get; set; }
        /// <summary>
        /// Same margin formula and exclusions, taken over the first of the month through the
        /// reference day.
        /// </summary>
        public float rentabilidadeMes { get; set; }
        /// <summary>
        /// Seven entries at fixed indexes: DINHEIRO, CONVENIO, CREDIARIO, CARTAO, CARTEIRADIGITAL,
        /// CHEQUE AVISTA, CHEQUEPRE.
        /// </summary>
        public Vendas[] vendas { get; set; }

        /// <summary>
        /// Holds the same Vendas objects as vendas, copied into a new List by ToList, and is kept
        /// out of the JSON.
        /// </summary>
        [JsonIgnore]
        public List<Vendas> listVendas { get; set; }
        /// <summary>
        /// The ATENDIMENTO column, singular and distinct from atendimentos. It is the percentage of
        /// the day's total in #TMPcupomfiscal that comes from products whose line has
        /// GenericoSimilar = 1. The denominator includes the negative return rows.
        /// </summary>
        public float atendimento { get; set; }
        /// <summary>
        /// The COMPRAS column: sum of TotalNF for NfEntradaCab rows with Status 'F' accepted on the
        /// reference day.
        /// </summary>
        public float entrada { get; set; }
        /// <summary>
        /// Built from the seller query, one entry per pivoted row.
        /// </summary>
        public List<Colaborador> colaboradores { get; set; }

        /// <summary>
        /// Initialized once, when the type is first used. The built-in default applies only when
        /// the PrecoBaixo.Url setting is missing, since ?? reacts to null and not to an empty
        /// value.
        /// </summary>
        private static string _url = System.Configuration.ConfigurationManager.AppSettings["PrecoBaixo.Url"] ?? "https://servicos.integracao-rede.example/rmd/importa.php";

        /// <summary>
        /// Runs the seller query and then the indicators query for codEmpresa and data, then maps
        /// the pivoted results into one Dados. Both queries load rows from the first day of data's
        /// month up to the server's current time, so month figures and day figures come from the
        /// same temp table. Item cost is the pre-sale's current cost when one exists, otherwise
        /// ProdPreco's cost, times quantity. When estaEnviando is true, the CARTAO valorInformado
        /// is reduced by the DEVOLUCAOCARTAO amount.
        /// </summary>
        private static Dados BuscarDados(int codEmpresa, DateTime data, bool estaEnviando = false)
        {
            // Quoted day/month/year text spliced into both batches as @DataInicial. A date with
            // day 5 and month 3 yields '05/03/' followed by the four-digit year. @DataInicioMes is
            // then rebuilt in the same shape as '01/' plus the two-digit month plus the year.
            string DataReferenciaQuery = "'" + data.ToString("dd/MM/yyyy") + "'";
            // Indicators batch. It fills #TMPcupomfiscal from three sources: finished cupomfiscal
            // sales (Status F or N), returned pre-sales (Status 'D') with quantity and total
            // negated, and LOGCAIXA rows whose columns are decrypted in place. A line total equal
            // to quantity × 0.01 is replaced by quantity × unit price, and PBM program 5 adds the
            // discount back. Every section emits Tipo, company, Cnpj, Valor and Data rows into
            // #ResFinal. A dynamic PIVOT then sums Valor per distinct Tipo, so a metric with no
            // rows produces no column at all.
            string indicadoresCmd = $@" IF OBJECT_ID('tempdb..#TMPcupomfiscal') IS NOT NULL
								begin
									drop table #TMPcupomfiscal
								end

								create table #TMPcupomfiscal(Tipo Varchar(20), CodEmpresa int,Cnpj varchar(20), NroCupom int, NumPrevenda int, CodVendedor int, CodProduto int, PrecoTotal numeric(18,2),PrecoCusto numeric(18,2), Data Date, CodPrecificacao int)
								create nonclustered index idx_Vendas on #TMPCupomFiscal(CodEmpresa asc, NroCupom, CodProduto asc, CodVendedor asc) include(PrecoTotal);

								declare @DataInicial date = {DataReferenciaQuery}

								declare @DataInicioMes as date = '01/' + cast( (select RIGHT ('0' + (CONVERT (VARCHAR, MONTH (@DataInicial))), 2)) as varchar) + '/' + cast(year(@DataInicial) as varchar) 

								declare @DataFinal date = GetDate()
								declare @CodEmpresa int = {codEmpresa}

								insert into #TMPcupomfiscal
								select Tipo, CodEmpresa_cf, Cnpj, NroCupom_cf, Prevenda_cf, NroVendedor_Cf, CodProduto_Cf, CASE WHEN PreVendaPBM.NumPrevenda IS NOT NULL AND PreVendaPBM.CodPrograma = 5 THEN Desconto_cf + PrecoTotal_cf ELSE PrecoTotal_cf END AS PrecoTotal_cf, cast((COALESCE(PreVendaProdPrecoAtual.PrecoCusto, ProdPreco.PrecoCusto) * Quantidade_cf) as numeric(18,2)) as PrecoCusto, cast(DataHora_Cf as date) as Data, CodPrecificacao_cf from (
								select 'Venda' as Tipo,
								   codempresa_cf,
								   NroCupom_cf,
								   Prevenda_cf,
								   nrovendedor_cf,
								   codproduto_cf,
								   (CASE WHEN PrecoTotal_cf = (Quantidade_cf *0.01) THEN  (Quantidade_Cf * PrecoUnitario_Cf) ELSE PrecoTotal_cf END) as PrecoTotal_cf,
								   Desconto_cf,
								   Quantidade_Cf,
								   DataHora_Cf,
								   CodPrecificacao_cf
								from caixa..cupomfiscal 
								where Status_cf IN('F','N') AND cast(DataHora_Cf as date) BETWEEN @DataInicioMes AND @DataFinal
								and CodEmpresa_cf = @CodEmpresa
								UNION ALL 
								select 'Devolucao' as Tipo,
									   prevenda.codempresa,
									   prevenda.NumPrevenda,
									   CASE WHEN prevenda.NumPrevenda IS NULL THEN prevenda.NumPrevenda ELSE PREVENDADEVOLUCAO.NumPrevendaOriginal END AS NumPrevenda,
									   PreVendaProd.CodVendedor,
									   CodProduto,
									   (QuantSol *Pliquido)*-1,
									   ValorSub,
									   QuantSol * -1,
									   Data,
									   CodPrecificacao 
								from DETNEW..PreVenda 
								inner join DETNEW..PreVendaProd on PreVendaProd.NumPrevenda = PreVenda.NumPrevenda and PrevendaProd.CodEmpresa = Prevenda.CodEmpresa
								LEFT JOIN DETNEW..PREVENDADEVOLUCAO ON PREVENDADEVOLUCAO.CODEMPRESA = Prevenda.CodEmpresa AND PREVENDADEVOLUCAO.NumPrevendaDevolucao =  PreVenda.NumPrevenda AND COALESCE(PREVENDADEVOLUCAO.Concluida, 1) = 1
								where Status ='D' and cast(Data as date) BETWEEN @DataInicioMes AND @DataFinal
								and PreVenda.CodEmpresa = @CodEmpresa

								union all
								SELECT 'Venda' as Tipo,
									   CODEMPRESA_LC,
									   Numero_Lc,
									   cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col7_Lc)) as Numeric(18,0)) as prevenda_cf,
									   cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col1_Lc)) as int) as NroVendedor,
									   cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col2_Lc)) as VARCHAR) as CodProduto,
									   (CASE WHEN cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col4_Lc)) as Numeric(18,2)) = (cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col3_Lc)) as int) *0.01) THEN  (cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col3_Lc)) as int) * ( cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col4_Lc)) as Numeric(18,2)) / cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col3_Lc)) as int))) ELSE cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col4_Lc)) as Numeric(18,2)) END),
									   0 as Desconto,
									   cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col3_Lc)) as int) as quantidade_cf,
									   DATAHORA_LC,
									   cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col9_Lc)) as int) as codprecificacao_cf
								FROM CAIXA..LOGCAIXA 
								WHERE cast(DataHora_Lc as date) BETWEEN @DataInicioMes AND @DataFinal
								and CodEmpresa_Lc = @CodEmpresa
								) TmpCupomfiscal
								inner join detnew..EmpresaNf on EmpresaNf.CodEmpresa = CodEmpresa_cf
								left join detnew..PreVendaProdPrecoAtual on PreVendaProdPrecoAtual.NumPrevenda = TmpCupomfiscal.PreVenda_cf
								and PreVendaProdPrecoAtual.CodEmpresa = CodEmpresa_cf
								and PreVendaProdPrecoAtual.CodProduto = TmpCupomfiscal.CodProduto_Cf
								left join detnew..ProdPreco on ProdPreco.codproduto = TmpCupomfiscal.CodProduto_Cf
								AND PRODPRECO.CODEMPRESA = CodEmpresa_cf
								LEFT JOIN soldarenNEW..PreVendaPBM on PreVendaPBM.CodEmpresa = CodEmpresa_cf
								and PreVendaPBM.NumPrevenda = PreVenda_cf
								


								SELECT * INTO #ResFinal from(
								/*--------------------------------------------ATENDIMENTOS---------------------------------------------------*/

								SELECT 'ATENDIMENTOS' as Tipo,
										CodEmpresa,
										Cnpj,
										COUNT(distinct NroCupom) as Valor, 
										@DataInicial as Data
								from #TMPcupomfiscal
								where cast(Data as Date) = @DataInicial
								AND Tipo <> 'Devolucao'
								group by CodEmpresa,Cnpj, CodVendedor
								union all

								/*--------------------------------------------DEVOLUÇÃO---------------------------------------------------*/
								SELECT 'DEVOLUCAO' as Tipo,
										movimentacoes.CodEmpresa_mov,
										Cnpj,
										SUM(Valor_mov),
										cast(Data_mov as date) as Data
								FROM CAIXA..movimentacoes
								inner join CAIXA..cadmovimento on cadmovimento.Codigo_cov = movimentacoes.CodMov_mov
								inner join detnew..EmpresaNf on EmpresaNf.CodEmpresa = movimentacoes.CodEmpresa_mov
								WHERE CAST(Data_mov AS DATE) = @DataInicial
								and CodEmpresa_mov = @CodEmpresa
								and Codigo_Cov = 5
								group by movimentacoes.CodEmpresa_mov, Cnpj, Tipo_cov, cast(Data_mov as date)
								union all
									
								/*--------------------------------------------DEVOLUÇÃO CARTÃO CÓDIGO NÃO UTILIZAO ATÉ TER UMA FORMA DE TRATAR DA MELHOR MANEIRA---------------------------------------------------*/
								--SELECT 'DEVOLUCAOCARTAO',
								--		CodEmpresa_cfp,
								--		Cnpj,
								--		SUM(Valor_Cfp) as ValorDev,
								--		CAST(DataHora_Cfp as date) AS DataHora
								--FROM (
								--SELECT CodEmpresa_cfp,
								--		NroCupom_Cfp, 
								--		Valor_Cfp, 
								--		CodFPagto_Cfp,
								--		DataHora_Cfp 
								--FROM CAIXA..cupomformapagto
								--UNION ALL 
								--SELECT CodEmpresa_Lcf,
								--		Numero_Lcf,
								--		cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col2_Lcf)) as VARCHAR) as valor,
								--		cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col1_Lcf)) as int) as CodFpagto,
								--		DataHora_Lcf
								--FROM CAIXA..LogCaixaSoldaren
								--) AS CFP
								--INNER JOIN(
								--	SELECT DISTINCT NroCupom, Prevenda.CodEmpresa FROM #TMPcupomfiscal AS tmpCf
								--	INNER JOIN DETNEW..PreVenda ON PreVenda.NumPrevenda = tmpCf.NumPrevenda
								--	AND Prevenda.CodEmpresa = tmpCf.CodEmpresa
								--	WHERE Status = 'D'
								--	AND tmpCf.Data = @DataInicial
								--) AS CupomDevolvido on CupomDevolvido.CodEmpresa = cfp.CodEmpresa_cfp
								--and CupomDevolvido.NroCupom = NroCupom_Cfp
								--inner join caixa..formapagto on formapagto.Codigo_fp = cfp.CodFPagto_Cfp
								--inner join detnew..EmpresaNf on Empresanf.CodEmpresa = cfp.CodEmpresa_cfp
								--WHERE CAST(DataHora_Cfp AS DATE) = @DataInicial
								--AND Descricao_fp LIKE '%CARTAO%'
								--or Descricao_fp LIKE '%CART%'
								--AND CFP.CodFPagto_Cfp > 1
								--GROUP BY cfp.CodEmpresa_cfp, CNPJ, cast(cfp.Datahora_cfp as date)
								--union all

								/*--------------------------------------------RENTABILIDADE-DIA---------------------------------------------------*/
								SELECT 'RENTABILIDADE-DIA' as Tipo,
										CodEmpresa,
										Cnpj,
										(sum(PrecoTotal) - sum(PrecoCusto)) / sum(PrecoTotal) * 100 as Rentabilidade,
										Data
								FROM #TMPcupomfiscal
								inner join detnew..prodprecificacao on prodprecificacao.codprecificacao = #TMPcupomfiscal.CodPrecificacao
								where Data = @DataInicial
								AND DescricaoPrecificacao NOT LIKE '%USO E CONSUMO%'
								group by CodEmpresa, Cnpj, Data
								having SUM(PrecoTotal) <> 0
								union all

								/*--------------------------------------------RENTABILIDADE-MÊS---------------------------------------------------*/
								SELECT 'RENTABILIDADE-MES' as Tipo,
										CodEmpresa,
										Cnpj,
										(sum(PrecoTotal) - sum(PrecoCusto)) / sum(PrecoTotal) * 100 as Rentabilidade,
										@DataInicial
								FROM #TMPcupomfiscal
								inner join detnew..prodprecificacao on prodprecificacao.codprecificacao = #TMPcupomfiscal.CodPrecificacao
								WHERE Data between @DataInicioMes and @DataInicial
								AND DescricaoPrecificacao NOT LIKE '%USO E CONSUMO%'
								group by CodEmpresa, Cnpj
								having SUM(PrecoTotal) <> 0
								UNION ALL

								/*--------------------------------------------VENDAS POR FORMA DE PAGAMENTO---------------------------------------------------*/

								SELECT CASE WHEN CODIGO_FP = 1 THEN 'DINHEIRO' ELSE CASE WHEN CODIGO_FP = 3 THEN 'CHEQUE AVISTA' ELSE CASE WHEN Codigo_fp = 15 THEN 'CHEQUEPRE' ELSE 'CARTAO' END END END AS DescricaoFormaPagto,
										CodEmpresa_cfp,
										Cnpj,
										sum(Valor_Cfp) as PrecoTotal,
										DataHora_Cfp as Data
								FROM CAIXA..formapagto
								INNER JOIN (
								SELECT case when CodFPagto_Cfp <= 0 then 1 else CodFPagto_Cfp end as CodigoFp ,
										CodEmpresa_cfp,
										Cnpj,
										Valor_Cfp,
										NroCupom_Cfp,
										CAST(DataHora_Cfp as Date) as DataHora_Cfp
								FROM CAIXA..cupomformapagto
								inner join #TMPcupomfiscal as Cupom on Cupom.NroCupom = cupomformapagto.NroCupom_Cfp
								and Cupom.CodEmpresa = CodEmpresa_cfp
								where CAST(DataHora_Cfp as date) = @DataInicial
								and Data = @DataInicial
								and CodFPagto_Cfp not in (4,5,6,7,8)
								group by CodFPagto_Cfp, CodEmpresa_cfp, Cnpj, Valor_Cfp,NroCupom_Cfp, CAST(DataHora_Cfp as date)
								union all
								SELECT  case when cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col1_Lcf)) as int) < 0 then 1 else cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col1_Lcf)) as int) end as CodFpagto,
										CodEmpresa_Lcf,
										CNPJ,
										cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col2_Lcf)) as numeric(18,2)) AS Valor,
										Numero_Lcf,
										cast(DataHora_Lcf as date) as Data
								FROM CAIXA..LogCaixaSoldaren
								inner join #TMPcupomfiscal as Cupom on Cupom.NroCupom = Numero_Lcf
								and Cupom.CodEmpresa = CodEmpresa_Lcf
								where CAST(DataHora_Lcf as date) = @DataInicial
								and Data = @DataInicial
								and cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col1_Lcf)) as int) <> 4
								group by cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col1_Lcf)) as int), CodEmpresa_Lcf, CNPJ, cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col2_Lcf)) as numeric(18,2)), Numero_Lcf, cast(DataHora_Lcf as date)
								) AS Cfp on Cfp.CodigoFp = Codigo_fp
								WHERE Descricao_fp LIKE '%CARTAO%'
								and IsCarteiraDigital = 0
								or Descricao_fp LIKE '%CART%' and IsCarteiraDigital = 0
								or CODIGO_FP in (1,3,15) and IsCarteiraDigital = 0
								group by Descricao_Fp, CodEmpresa_cfp, Cnpj, cast(DataHora_Cfp as date), Codigo_fp

								union all

								SELECT 'CARTEIRADIGITAL' AS DescricaoFormaPagto,
										CodEmpresa_cfp,
										Cnpj,
										sum(Valor_Cfp) as PrecoTotal,
										DataHora_Cfp as Data
								FROM CAIXA..formapagto
								INNER JOIN (
								SELECT case when CodFPagto_Cfp < 0 then 1 else CodFPagto_Cfp end as CodigoFp ,
										CodEmpresa_cfp,
										Cnpj,
										Valor_Cfp,
										NroCupom_Cfp,
										CAST(DataHora_Cfp as Date) as DataHora_Cfp
								FROM CAIXA..cupomformapagto
								inner join #TMPcupomfiscal as Cupom on Cupom.NroCupom = cupomformapagto.NroCupom_Cfp
								and Cupom.CodEmpresa = CodEmpresa_cfp
								where CAST(DataHora_Cfp as date) = @DataInicial
								and Data = @DataInicial
								group by CodFPagto_Cfp, CodEmpresa_cfp, Cnpj, Valor_Cfp,NroCupom_Cfp, CAST(DataHora_Cfp as date)
								union all
								SELECT  case when cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col1_Lcf)) as int) < 0 then 1 else cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col1_Lcf)) as int) end as CodFpagto,
										CodEmpresa_Lcf,
										CNPJ,
										cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col2_Lcf)) as numeric(18,2)) AS Valor,
										Numero_Lcf,
										cast(DataHora_Lcf as date) as Data
								FROM CAIXA..LogCaixaSoldaren
								inner join #TMPcupomfiscal as Cupom on Cupom.NroCupom = Numero_Lcf
								and Cupom.CodEmpresa = CodEmpresa_Lcf
								where CAST(DataHora_Lcf as date) = @DataInicial
								and Data = @DataInicial
								group by cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col1_Lcf)) as int), CodEmpresa_Lcf, CNPJ, cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col2_Lcf)) as numeric(18,2)), Numero_Lcf, cast(DataHora_Lcf as date)
								) AS Cfp on Cfp.CodigoFp = Codigo_fp
								WHERE IsCarteiraDigital = 1
								group by Descricao_Fp, CodEmpresa_cfp, Cnpj, cast(DataHora_Cfp as date), Codigo_fp

								union all

								/*--------------------------------------------VENDAS DE CONVÊNIO----------------------------------------------------*/
	
								select Tipo,
									CodEmpresa_cfp,
									Cnpj,
									Sum(Valor) as Valor,
									DataHora_Cfp
								from (
									SELECT 'CONVENIO' AS Tipo,
											CodEmpresa_cfp,
											Cnpj,
											Valor_Cfp as Valor,
											CAST(DataHora_Cfp as Date) as DataHora_Cfp
									FROM CAIXA..cupomformapagto
									inner join #TMPcupomfiscal as Cupom on Cupom.NroCupom = cupomformapagto.NroCupom_Cfp
									and Cupom.CodEmpresa = CodEmpresa_cfp
									INNER JOIN DETNEW..PreVendaPBM ON PreVendaPBM.NumPrevenda = Cupom.NumPrevenda
									AND PreVendaPBM.CodEmpresa = Cupom.CodEmpresa
									INNER JOIN DETNEW..PreVendaCupom ON PreVendaCupom.NumPrevenda = Cupom.NumPrevenda
									AND PreVendaCupom.CodEmpresa = Cupom.CodEmpresa
									where CAST(DataHora_Cfp as date) = @DataInicial
									and cupom.Data = @DataInicial
									AND CodFPagto_Cfp IN (SELECT CodFPagto_cpbm FROM CAIXA..ConfigPBM WHERE ConfigPBM.CodPbm_cpbm = PreVendaPBM.CodPrograma)
									group by CodEmpresa_cfp,Cnpj,Valor_Cfp,CAST(DataHora_Cfp as date)
								) as Res
								group by CodEmpresa_cfp,
										 Cnpj,
										 DataHora_Cfp,
										 Tipo

								union all
								/*--------------------------------------------VENDAS DE CREDIÁRIO---------------------------------------------------*/
								select 'CREDIARIO' Tipo,
										COMPRASCONVENIO.CodEmpresa,
										Cnpj,
										SUM(Valor_cfp),
										cast(Data as date)
								from Historico..COMPRASCONVENIO
								left join detnew..conveniados on conveniados.codpessoa  = COMPRASCONVENIO.CodPessoa
								left join detnew..convenio on convenio.codconvenio = conveniados.CodConvenio
								inner join (
									select CodEmpresa_cfp, nsu_cfp, Valor_Cfp from caixa..cupomformapagto
									where CodFPagto_Cfp = 4
									and CodEmpresa_cfp = @CodEmpresa
									and cast(DataHora_Cfp as date) = @DataInicial
									union all
									select CodEmpresa_Lcf, cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col3_Lcf)) as VARCHAR), cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col2_Lcf)) as VARCHAR) from CAIXA..LogCaixaSoldaren
									where cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col1_Lcf)) as int) = 4
									and CodEmpresa_Lcf = @CodEmpresa
									and cast(DataHora_Lcf as date) = @DataInicial
								) as CupomformaPagto on cupomformapagto.CodEmpresa_cfp = CodEmpresa
								and cast(Autorizacao as varchar(50)) = nsu_cfp
								inner join detnew..empresanf on empresanf.codEmpresa = COMPRASCONVENIO.CodEmpresa
								where COMPRASCONVENIO.CodEmpresa = @CodEmpresa
								and cast(Data as date) = @DataInicial
								group by ComprasConvenio.CodEmpresa, Cnpj, Crediario, cast(Data as date)
								union all

								/*--------------------------------------------MOVIMENTOS SANGRIA E RECEBIMENTO---------------------------------------------------*/
								SELECT Nome_cov ,
										CodEmpresa_mov,
										Cnpj,
										sum(Valor_mov),
										Data_mov
								FROM (
									SELECT case when tipo_cov = 0 AND Nome_cov = 'SANGRIA' then 'SANGRIA' WHEN Tipo_cov = 1 then 'RECEBIMENTO' end as Nome_cov ,
											CodEmpresa_mov,
											Cnpj,
											sum(Valor_mov) as Valor_Mov,
											cast(Data_mov as date) as Data_mov 
									FROM CAIXA..movimentacoes
									INNER JOIN CAIXA..CADMOVIMENTO ON CADMOVIMENTO.CODIGO_COV = CodMov_mov
									inner join detnew..EmpresaNf on empresanf.CodEmpresa = CodEmpresa_mov
									WHERE CAST(DATA_mov as date) = @DataInicial
									and isPos = 0
									and CodEmpresa = @CodEmpresa
									group by  Nome_cov, CodEmpresa_mov, Cnpj, cast(Data_mov as date), Tipo_cov, codigo_cov
								) as ResSangRec
								WHERE Nome_cov IS NOT NULL
								group by Nome_cov, CodEmpresa_mov, Cnpj, Data_mov
								union all

								/*--------------------------------------------PERCENTUAL SIMILAR E GENÉRICO SOBRE O TOTAL---------------------------------------------------*/
								SELECT 'ATENDIMENTO' AS TIPO,
										CodEmpresa,
										Cnpj,
										SUM(PrecoTotal) / (select sum(Precototal) from #TMPcupomfiscal as temp where temp.Data = #TMPcupomfiscal.data) * 100 as Valor,
										Data
								from #TMPcupomfiscal
								left join detnew..produto on produto.codproduto = #TMPcupomfiscal.codproduto
								left join detnew..prodlinha on prodlinha.codlinha = produto.codlinha
								where produto.CodLinha in (select codlinha from detnew..ProdLinha where GenericoSimilar = 1)
								AND Data = @DataInicial
								group by CodEmpresa,Cnpj, Data
								UNION ALL 
								/*--------------------------------------------COMPRAS---------------------------------------------------*/
								SELECT 'COMPRAS' as Tipo,
										NfEntradaCab.CodEmpresa,
										Cnpj,
										sum(TotalNF),
										cast(DataHoraAceiteNf as date) as Data
								FROM DETNEW..NfEntradaCab
								inner join detnew..empresanf on empresanf.CodEmpresa = NfEntradaCab.CodEmpresa
								WHERE CAST(DataHoraAceiteNf as date) = @DataInicial
								and NfEntradaCab.CodEmpresa = @CodEmpresa
								AND Status = 'F'
								group by NfEntradaCab.CodEmpresa,Cnpj,  cast(DataHoraAceiteNf as date)
								UNION ALL
								SELECT 'DINHEIROINFORMADO',
										movimentacoes.CodEmpresa_mov,
										Cnpj,
										SUM(Valor_mov),
										cast(Data_mov as date) as Data
								FROM CAIXA..movimentacoes
								inner join CAIXA..cadmovimento on cadmovimento.Codigo_cov = movimentacoes.CodMov_mov
								inner join detnew..EmpresaNf on EmpresaNf.CodEmpresa = movimentacoes.CodEmpresa_mov
								WHERE CAST(Data_mov AS DATE) = @DataInicial
								and CodEmpresa_mov = @CodEmpresa
								and Tipo_cov = 0
								group by movimentacoes.CodEmpresa_mov, Cnpj, Tipo_cov, cast(Data_mov as date)
								) as ResFinal


								declare @colunaTipoPivot as nvarchar(max) =
								stuff(
								(select distinct ',' + QUOTENAME(TIPO)
									from #ResFinal
									for xml path('')
									)
								,1,1,''
								)

								DECLARE @comandoSql as nvarchar(max) = '
								SELECT *
								FROM(
								select * from #ResFinal
								) AS Res
								PIVOT(
								SUM(VALOR)
								FOR TIPO IN (' + @colunaTipoPivot + ')
								) P '

								exec(@comandoSql)

								drop table #ResFinal
								drop table #TMPcupomfiscal ";

            // Seller batch. Here Tipo is an int, 1 for sales and 0 for returns, and only products
            // with a ProdPreco row for the company are kept. For each seller on the reference day
            // it computes three metrics. ATENDIMENTOS counts distinct cupons, without returns.
            // PERFIL is the generic/similar share of the seller's day total, or 0 when that total
            // is not positive. Pontos counts, for each incentive product, whole blocks of Qtdade
            // sold, times ComisValor or times ComisPerc/100; 7 sold in blocks of 3 at 2 each gives
            // 4. TotalVendedor is the seller's day total, and TicketMedio divides it by
            // Atendimentos after the pivot.
            string colaboradoresCmd = $@" IF OBJECT_ID('tempdb..#TMPcupomfiscal') IS NOT NULL
										begin
											drop table #TMPcupomfiscal
										end


										create table #TMPcupomfiscal(Tipo int, CodEmpresa int,Cnpj varchar(20), NroCupom int, CodVendedor int,NomeVendedor varchar(120), CodProduto int, Quantidade int, PrecoTotal numeric(18,2),PrecoCusto numeric(18,2), Cpf varchar(20), Data Date)
										create nonclustered index idx_Vendas on #TMPCupomFiscal(CodEmpresa asc, NroCupom, CodProduto asc, CodVendedor asc) include(PrecoTotal);


										declare @DataInicial date = {DataReferenciaQuery}

										declare @DataInicioMes as date = '01/' + cast( (select RIGHT ('0' + (CONVERT (VARCHAR, MONTH (@DataInicial))), 2)) as varchar) + '/' + cast(year(@DataInicial) as varchar) 


										declare @DataFinal date = GetDate()
										declare @CodEmpresa int = {codEmpresa}

										insert into #TMPcupomfiscal
										select TmpCupomfiscal.Tipo, 
											   CodEmpresa_cf, 
											   Cnpj, 
											   NroCupom_cf, 
											   NroVendedor_Cf,
											   NomeVendedor, 
											   CodProduto_Cf, 
											   Quantidade_cf,
											   PrecoTotal_cf, 
											   PrecoCusto, 
											   cpf, 
											   cast(DataHora_Cf as date) as Data from (
										select 1 as Tipo,
											   codempresa_cf,
											   NroCupom_cf,
											   nrovendedor_cf,
											   codproduto_cf,
											   Quantidade_cf,
											   (CASE WHEN PrecoTotal_cf = (Quantidade_cf *0.01) THEN  (Quantidade_Cf * PrecoUnitario_Cf) ELSE PrecoTotal_cf END) as PrecoTotal_cf,
											   DataHora_Cf
										from caixa..cupomfiscal 
										where Status_cf IN('F','N') AND cast(DataHora_Cf as date) BETWEEN @DataInicioMes AND @DataFinal
										and CodEmpresa_cf = @CodEmpresa
										UNION ALL 
										select 0 as Tipo,
											   prevenda.codempresa,
											   PreVenda.NumPrevenda,
											   prevenda.NumVendedor,
											   CodProduto,
											   QuantSol * -1,
											   (QuantSol *Pliquido)*-1,
											   Data  
										from DETNEW..PreVenda 
										inner join DETNEW..PreVendaProd on PreVendaProd.NumPrevenda = PreVenda.NumPrevenda and PrevendaProd.CodEmpresa = Prevenda.CodEmpresa 
										where Status ='D' and cast(Data as date) BETWEEN @DataInicioMes AND @DataFinal
										and PreVenda.CodEmpresa = @CodEmpresa
										union all
										SELECT 1 as Tipo,
											   CODEMPRESA_LC,
											   Numero_Lc,
											   cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col1_Lc)) as int) as NroVendedor,
											   cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col2_Lc)) as VARCHAR) as CodProduto,
											   cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col3_Lc)) as int) as Quantidade,
											   (CASE WHEN cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col4_Lc)) as Numeric(18,2)) = (cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col3_Lc)) as int) *0.01) THEN  (cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col3_Lc)) as int) * ( cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col4_Lc)) as Numeric(18,2)) / cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col3_Lc)) as int))) ELSE cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col4_Lc)) as Numeric(18,2)) END),
											   DATAHORA_LC
										FROM CAIXA..LOGCAIXA 
										WHERE cast(DataHora_Lc as date) BETWEEN @DataInicioMes AND @DataFinal
										and CodEmpresa_Lc = @CodEmpresa
										) TmpCupomfiscal
										inner join detnew..EmpresaNf on EmpresaNf.CodEmpresa = CodEmpresa_cf
										inner join DETNEW..ProdPreco ON ProdPreco.CodProduto = CodProduto_Cf
										and ProdPreco.CodEmpresa = CodEmpresa_cf
										left join detnew..Vendedor on Vendedor.codVendedor = NroVendedor_Cf

										/*Inserção resultado final temp*/
										Select * into #ResFinal from( 
											SELECT Tipo,
													   CodEmpresa,
													   Cnpj,
													   CodVendedor,
													   NomeVendedor,
													   cpf,
													   Valor,
													   (select sum(PrecoTotal) from #TMPcupomfiscal temp where temp.CodVendedor =  ResAgrupado.CodVendedor and temp.CodEmpresa = ResAgrupado.CodEmpresa and Data = @DataInicial group by CodVendedor ) as TotalVendedor,
													   Data
											FROM(
										/*---------------------------------------Atendimento Vendedor-------------------------------------------------------------------------------*/
												SELECT 'ATENDIMENTOS' as Tipo,
													   CodEmpresa,
													   Cnpj,
													   CodVendedor,
													   NomeVendedor,
													   cpf,
													   count(distinct NroCupom ) as Valor,
													   Data
												from #TMPcupomfiscal
												where Data = @DataInicial
											    and tipo <> 0
												group by CodEmpresa,Cnpj,CodVendedor,NomeVendedor,  Data, cpf
												

											union all
										/*---------------------------------------Perfil Vendedor Similar Genérico-------------------------------------------------------------------------------*/
											SELECT 'PERFIL' AS TIPO,
												   CodEmpresa,
												   Cnpj,
												   CodVendedor,
												   NomeVendedor,
												   cpf,
												   coalesce(SUM(PrecoTotal) / (select sum(Precototal) from #TMPcupomfiscal as temp where temp.Data = #TMPcupomfiscal.data and temp.CodVendedor = #TMPcupomfiscal.CodVendedor having sum(PrecoTotal) > 0) * 100, 0.00) as Valor,
												   Data
											from #TMPcupomfiscal
											inner join detnew..produto on produto.codproduto = #TMPcupomfiscal.codproduto
											inner join detnew..prodlinha on prodlinha.codlinha = produto.codlinha
											where produto.CodLinha in (select codlinha from detnew..ProdLinha where GenericoSimilar = 1)
											AND Data = @DataInicial
											group by CodEmpresa,Cnpj,CodVendedor,NomeVendedor,cpf, Data

											union all 
										/*---------------------------------------Pontos Vendedor seguindo regra procedure-------------------------------------------------------------------------------*/
											SELECT Tipo, 
												   CodEmpresa, 
												   cnpj, 
												   CodVendedor, 
												   NomeVendedor,
												   cpf,
												   sum(cast(case when IncentivoReal > 0 then ( ( QuantidadeVendida - ( QuantidadeVendida%QtdIncentivo ) ) /  QtdIncentivo)  * IncentivoReal 
												   when IncentivoPercentual > 0 then ( ( QuantidadeVendida - ( QuantidadeVendida%QtdIncentivo ) ) /  QtdIncentivo) * (IncentivoPercentual / 100) end as decimal(18,2))) as IncentivoReal,
												   Data 
											from (
												SELECT 'Pontos' as tipo,
													   #TMPcupomfiscal.CodEmpresa,
													   Cnpj,
													   CodVendedor,
													   NomeVendedor,
													   cpf,
													   #TMPcupomfiscal.CodProduto,
													   Sum(Quantidade) as QuantidadeVendida,
													   ProdIncentivo.Qtdade as QtdIncentivo,
													   ProdIncentivo.ComisValor as IncentivoReal,
													   ProdIncentivo.ComisPerc  as IncentivoPercentual,
													   Data
												FROM #TMPcupomfiscal
												INNER JOIN DETNEW..ProdIncentivo ON ProdIncentivo.CodProduto = #TMPcupomfiscal.CodProduto
												and ProdIncentivo.CodEmpresa = #TMPcupomfiscal.CodEmpresa
												WHERE Data = @DataInicial
												group by #TMPcupomfiscal.CodEmpresa,
													   Cnpj,
													   CodVendedor,
													   NomeVendedor,
													   cpf,
													   #TMPcupomfiscal.CodProduto,
													   ProdIncentivo.Qtdade,
													   ProdIncentivo.ComisValor,
													   ProdIncentivo.ComisPerc,
													   Data
											) as ResPonto 
											group by Tipo, 
													   CodEmpresa, 
													   cnpj, 
													   CodVendedor, 
													   NomeVendedor,
													   cpf,
													   Data
										) ResAgrupado
										) as ResultadoFinal

										/*---------------------------------------Pegando os tipos para tranforma as linhas em coluna-------------------------------------------------------------------------------*/
										declare @colunaTipoPivot as nvarchar(max) =
										stuff(
											(select distinct ',' + QUOTENAME(TIPO)
											 from #ResFinal
											 for xml path('')
											 )
										,1,1,''
										)

										DECLARE @comandoSql as nvarchar(max) = '
										SELECT *, cast(TotalVendedor / [Atendimentos] as  numeric(18,2)) as TicketMedio
										FROM(
											select * from #ResFinal
										) AS Res
										PIVOT(
											SUM(VALOR)
											FOR TIPO IN (' + @colunaTipoPivot + ')
										) P '

										exec(@comandoSql)

										DROP TABLE #ResFinal
										DROP TABLE #TMPcupomfiscal ";

            // The seller query runs before the indicators query. Both batches create and drop a
            // temp table named #TMPcupomfiscal, and each begins by dropping a leftover one if it
            // exists, so the order does not clash.
            DbHelper dbHelper = new DbHelper();
            // Which columns this result has depends on which metric names produced rows that day,
            // because the pivot column list is built from the data itself.
            var tableColaboradores = dbHelper.GetDataTable(DbHelper.CriarComando(colaboradoresCmd, 120), false);
            // Same dynamic-column behavior as the seller result, which is why every read below
            // first checks Columns.Contains.
            var tableIndicadores = dbHelper.GetDataTable(DbHelper.CriarComando(indicadoresCmd, 120), false);

            int qtdeColaboradores = tableColaboradores.Rows.Count;
            int qtdeIndicadores = tableIndicadores.Rows.Count;

            var listColaboradores = new List<Colaborador>();

            // One Colaborador per pivot row, that is, per combination of seller, name, cpf, total
            // and date.
            for (int index = 0; index < qtdeColaboradores; index++)
            {
                // DataTable column-name lookups fall back to a case-insensitive match, so PONTOS
                // finds the pivot's Pontos column. A column that is absent takes the default
                // written beside it.
                var colaborador = new Colaborador()
                {
                    colaborador = tableColaboradores.Columns.Contains("NomeVendedor") ? tableColaboradores.Rows[index]["NomeVendedor"].ToString() : "Vendendor não informado",
                    atendimentos = tableColaboradores.Columns.Contains("ATENDIMENTOS") ? tableColaboradores.Rows[index]["ATENDIMENTOS"].ToFloat() : 0,
                    pontos = tableColaboradores.Columns.Contains("PONTOS") ? tableColaboradores.Rows[index]["PONTOS"].ToFloat() : 0,
                    totalVendas = tableColaboradores.Columns.Contains("TotalVendedor") ? tableColaboradores.Rows[index]["TotalVendedor"].ToFloat() : 0,
                    perfil = tableColaboradores.Columns.Contains("PERFIL") ? tableColaboradores.Rows[index]["PERFIL"].ToFloat() : 0,
                    cpf = tableColaboradores.Columns.Contains("cpf") ? tableColaboradores.Rows[index]["cpf"].ToString() : "Cpf Não informado",
                    ticketMedio = tableColaboradores.Columns.Contains("TicketMedio") ? tableColaboradores.Rows[index]["TicketMedio"].ToFloat() : 0,
                };

                // Added in the pivot result's row order; nothing here sorts them.
                listColaboradores.Add(colaborador);
            }

            // Slot array filled inside the loop below. The same array instance is later assigned
            // to vendas, and its contents are copied into listVendas.
            Vendas[] listVendasPagamento = new Vendas[7];

            // The method returns inside the first pass, so only row 0 of the indicators result is
            // mapped. With zero rows the loop body never runs and the method falls through to
            // return null.
            for (int index = 0; index < qtdeIndicadores; index++)
            {
                // DINHEIRO sums payments with code 1 on the reference day's cupons; non-positive
                // codes from cupomformapagto and negative codes from the log also count as 1.
                // DINHEIROINFORMADO sums movements with Tipo_cov 0, SANGRIA sums Tipo_cov 0
                // movements named SANGRIA, and RECEBIMENTO sums Tipo_cov 1 movements.
                var vendaDinheiro = new Vendas()
                {
                    tipoPagamento = "DINHEIRO",
                    valor = tableIndicadores.Columns.Contains("DINHEIRO") ? tableIndicadores.Rows[index]["DINHEIRO"].ToFloat() : 0,
                    valorInformado = tableIndicadores.Columns.Contains("DINHEIROINFORMADO") ? tableIndicadores.Rows[index]["DINHEIROINFORMADO"].ToFloat() : 0,
                    sangria = tableIndicadores.Columns.Contains("SANGRIA") ? tableIndicadores.Rows[index]["SANGRIA"].ToFloat() : 0,
                    recebimento = tableIndicadores.Columns.Contains("RECEBIMENTO") ? tableIndicadores.Rows[index]["RECEBIMENTO"].ToFloat() : 0,
                };

                // Informed cash minus expected cash, where expected cash is sales plus receipts,
                // rounded to two decimals by formatting with F2 and parsing the text back.
                // Informed 500, sales 420 and receipts 50 give 30. Sangria does not enter this
                // formula.
                vendaDinheiro.diferenca = (vendaDinheiro.valorInformado - (vendaDinheiro.valor + vendaDinheiro.recebimento)).ToString("F2").ToFloat();
                // Also becomes Dados.devolucao further down.
                vendaDinheiro.devolucao = tableIndicadores.Columns.Contains("DEVOLUCAO") ? tableIndicadores.Rows[index]["DEVOLUCAO"].ToFloat() : 0;
                // Dados.devolucao reads slot 0 below, so the DINHEIRO entry must stay at this
                // index.
                listVendasPagamento[0] = vendaDinheiro;

                // CONVENIO sums payments on the day's cupons whose pre-sale has both a PBM entry
                // and a PreVendaCupom row, and whose payment code is configured in ConfigPBM for
                // that PBM program. valorInformado simply mirrors valor.
                var vendaConvenio = new Vendas()
                {
                    tipoPagamento = "CONVENIO",
                    valor = tableIndicadores.Columns.Contains("CONVENIO") ? tableIndicadores.Rows[index]["CONVENIO"].ToFloat() : 0,
                    valorInformado = tableIndicadores.Columns.Contains("CONVENIO") ? tableIndicadores.Rows[index]["CONVENIO"].ToFloat() : 0,
                    sangria = 0,
                    recebimento = 0,
                    diferenca = 0,
                    devolucao = 0,
                };

                listVendasPagamento[1] = vendaConvenio;

                // CREDIARIO sums code-4 payments, from cupomformapagto and from the decrypted log,
                // that match a COMPRASCONVENIO row of the same day and company through Autorizacao
                // equal to nsu.
                var vendaCrediario = new Vendas()
                {
                    tipoPagamento = "CREDIARIO",
                    valor = tableIndicadores.Columns.Contains("CREDIARIO") ? tableIndicadores.Rows[index]["CREDIARIO"].ToFloat() : 0,
                    valorInformado = tableIndicadores.Columns.Contains("CREDIARIO") ? tableIndicadores.Rows[index]["CREDIARIO"].ToFloat() : 0,
                    sangria = 0,
                    recebimento = 0,
                    diferenca = 0,
                    devolucao = 0,
                };

                listVendasPagamento[2] = vendaCrediario;

                // CARTAO covers payment codes other than 1, 3 and 15 whose formapagto description
                // contains CART and that are not digital wallets. AND binds tighter than OR, so
                // every branch of that filter requires IsCarteiraDigital = 0. Codes 4 through 8
                // are excluded from cupomformapagto rows and code 4 from log rows.
                var vendaCartao = new Vendas()
                {
                    tipoPagamento = "CARTAO",
                    devolucao = tableIndicadores.Columns.Contains("DEVOLUCAOCARTAO") ? tableIndicadores.Rows[index]["DEVOLUCAOCARTAO"].ToFloat() : 0,
                    
                };

                // When estaEnviando is true, the DEVOLUCAOCARTAO amount read just above is
                // subtracted. A CARTAO of 300 with DEVOLUCAOCARTAO of 20 gives 280 when sending
                // and 300 when only consulting. A missing CARTAO column gives 0 in both modes.
                vendaCartao.valor = tableIndicadores.Columns.Contains("CARTAO") ? tableIndicadores.Rows[index]["CARTAO"].ToFloat() - (estaEnviando ? vendaCartao.devolucao : 0) : 0;
                // valorInformado keeps this deducted amount in the final object.
                vendaCartao.valorInformado = tableIndicadores.Columns.Contains("CARTAO") ? tableIndicadores.Rows[index]["CARTAO"].ToFloat() - (estaEnviando ? vendaCartao.devolucao : 0) : 0;

                // Overwrites valor with the undeducted CARTAO total. After this line only
                // valorInformado reflects estaEnviando; in the example above, valor is 300 in both
                // modes.
                vendaCartao.valor = tableIndicadores.Columns.Contains("CARTAO") ? tableIndicadores.Rows[index]["CARTAO"].ToFloat() : 0;
                // The card entry carries no cash movements and no difference.
                vendaCartao.sangria = 0;
                vendaCartao.recebimento = 0;
                vendaCartao.diferenca = 0;

                listVendasPagamento[3] = vendaCartao;

                // CARTEIRADIGITAL sums the day's payments on any formapagto with IsCarteiraDigital
                // = 1, without the code exclusions applied to CARTAO. Codes below zero count as 1
                // here.
                var vendaCarteira = new Vendas()
                {
                    tipoPagamento = "CARTEIRADIGITAL",
                    valor = tableIndicadores.Columns.Contains("CARTEIRADIGITAL") ? tableIndicadores.Rows[index]["CARTEIRADIGITAL"].ToFloat() : 0,
                    valorInformado = tableIndicadores.Columns.Contains("CARTEIRADIGITAL") ? tableIndicadores.Rows[index]["CARTEIRADIGITAL"].ToFloat() : 0,
                    sangria = 0,
                    recebimento = 0,
                    diferenca = 0,
                    devolucao = 0,
                };

                listVendasPagamento[4] = vendaCarteira;

                // CHEQUE AVISTA is payment code 3 and CHEQUEPRE is code 15. Both are restricted to
                // IsCarteiraDigital = 0 and grouped the same way as CARTAO.
                var vendaCheque = new Vendas()
                {
                    tipoPagamento = "CHEQUE AVISTA",
                    valor = tableIndicadores.Columns.Contains("CHEQUE AVISTA") ? tableIndicadores.Rows[index]["CHEQUE AVISTA"].ToFloat() : 0,
                    valorInformado = tableIndicadores.Columns.Contains("CHEQUE AVISTA") ? tableIndicadores.Rows[index]["CHEQUE AVISTA"].ToFloat() : 0,
                    sangria = 0,
                    recebimento = 0,
                    diferenca = 0,
                    devolucao = 0,
                };

                listVendasPagamento[5] = vendaCheque;

                // Fills index 6, the last slot of the seven-element array.
                var vendaChequePre = new Vendas()
                {
                    tipoPagamento = "CHEQUEPRE",
                    valor = tableIndicadores.Columns.Contains("CHEQUEPRE") ? tableIndicadores.Rows[index]["CHEQUEPRE"].ToFloat() : 0,
                    valorInformado = tableIndicadores.Columns.Contains("CHEQUEPRE") ? tableIndicadores.Rows[index]["CHEQUEPRE"].ToFloat() : 0,
                    sangria = 0,
                    recebimento = 0,
                    diferenca = 0,
                    devolucao = 0,
                };

                listVendasPagamento[6] = vendaChequePre;

                // Fields not read from the pivot come from the slot array: devolucao from slot 0,
                // while vendas and listVendas hold the same seven Vendas objects. The CodEmpresa
                // property is not assigned here.
                var dados = new Dados()
                {
                    cnpj = tableIndicadores.Columns.Contains("Cnpj") ? tableIndicadores.Rows[index]["Cnpj"].ToString() : "",
                    referencia = tableIndicadores.Columns.Contains("Data") ? tableIndicadores.Rows[index]["Data"].ToDateTime() : data,
                    atendimentos = tableIndicadores.Columns.Contains("ATENDIMENTOS") ? tableIndicadores.Rows[index]["ATENDIMENTOS"].ToFloat() : 0,
                    devolucao = listVendasPagamento[0].devolucao,
                    rentabilidadeDia = tableIndicadores.Columns.Contains("RENTABILIDADE-DIA") ? tableIndicadores.Rows[index]["RENTABILIDADE-DIA"].ToFloat() : 0,
                    rentabilidadeMes = tableIndicadores.Columns.Contains("RENTABILIDADE-MES") ? tableIndicadores.Rows[index]["RENTABILIDADE-MES"].ToFloat() : 0,
                    vendas = listVendasPagamento,
                    listVendas = listVendasPagamento.ToList(),
                    atendimento = tableIndicadores.Columns.Contains("ATENDIMENTO") ? tableIndicadores.Rows[index]["ATENDIMENTO"].ToFloat() : 0,
                    entrada = tableIndicadores.Columns.Contains("COMPRAS") ? tableIndicadores.Rows[index]["COMPRAS"].ToFloat() : 0,
                    colaboradores = listColaboradores,
                };

                return dados;
            }

            // Reached only when the indicators query returned no rows.
            return null;
        }

        /// <summary>
        /// Sending path. It builds the data with estaEnviando set, so the card valorInformado is
        /// net of card returns, and passes the result to Internet.PostPrecoBaixo together with
        /// _url.
        /// </summary>
        public static string EnviarFechamentoRedePrecoBaixo(int codEmpresa, DateTime dataReferencia)
        {
            var dados = Dados.BuscarDados(codEmpresa, dataReferencia, true);

            // An empty indicators result is reported as this fixed text, and nothing is posted.
            if (dados == null)
                return "DADOS NÃO ENCONTRADO";

            // Returns the mensagem of the object that Internet.PostPrecoBaixo gives back for
            // dados.
            return Internet.PostPrecoBaixo(_url, dados).mensagem;
        }
        
        /// <summary>
        /// Read-only path. It runs the same queries and mapping with estaEnviando false, so the
        /// card valorInformado is not reduced, and it returns null when no indicators row exists.
        /// </summary>
        public static Dados ConsultarDados(int codEmpresa, DateTime dataReferencia)
        {
            return Dados.BuscarDados(codEmpresa, dataReferencia);
        }
    }
}
