/*
 * Builds and runs SQL for product stock history and writes new history rows. The nested row types
 * are inserted through DbHelper or filled from DataTable and IDataReader results by the private
 * Monta* and DICListaMoviMensal builders. The Monta* builders produce the query text that the
 * public Buscar methods pass to DAL. EstoqueAnterior and BuscarHistoricoProd build their SQL
 * inline and put the literal values straight into the text. ApenasCodigos strips code lists before
 * they are placed in IN lists or equality filters.
 */
using DalviZa.Db;
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Config;
using EvveTia.Classes.Geral;
namespace EvveTia.Classes.Produtos
{
    /// <summary>
    /// The NOME value matches the DETNEW.. database prefix that the transfer and pre-sale queries
    /// below also use.
    /// </summary>
    [DataBase(NOME = "DETNEW..")]
    public class HistoricoProduto
    {
        /// <summary>
        /// One row of the Historico..MovimentacoesProd table, which EstoqueAnterior and the AJUSTE
        /// branch of BuscarHistoricoProd read back.
        /// </summary>
        [DataBase(NOME = "Historico..")]
        public class MovimentacoesProd
        {
            #region propriedades
            public int NumLanc { get; set; }
            public int CodEmpresa { get; set; }
            public long CodProduto { get; set; }
            public DateTime DataHora { get; set; }
            /// <summary>
            /// EstoqueAnterior takes NovoValor as the stock level at DataHora, and the AJUSTE
            /// branch reports NovoValor minus ValorAntigo as the change.
            /// </summary>
            public int ValorAntigo { get; set; }
            public int NovoValor { get; set; }
            public string Tipo { get; set; }
            public string UsrMov { get; set; }
            public string Obs { get; set; }
            /// <summary>
            /// Overwrites any NumLanc the caller set before inserting, so callers only need to fill
            /// the other properties.
            /// </summary>
            public static void Gravar(MovimentacoesProd Mov)
            {
                // Takes the value Gerenciador.MaxValue returns for the NumLanc column of this
                // table, then converts it to int.
                Mov.NumLanc = Convert.ToInt32(Gerenciador.MaxValue(new MovimentacoesProd(), "NumLanc"));
                DbHelper dbH = new DbHelper();
                // Inserts the row as a new record, passing the company code as the only element of
                // the int array, together with the Propria replication mode.
                dbH.ExecuteNonQueryObjeto(Mov, eTipoPersistencia.Inserir, eTipoReplicacao.Propria, new int[] { Mov.CodEmpresa }, true);
            }
            /// <summary>
            /// Asks for the same NumLanc value that Gravar would assign, without writing anything.
            /// </summary>
            public static int ProxLanc()
            {
                return Convert.ToInt32(Gerenciador.MaxValue(new MovimentacoesProd(), "NumLanc"));
            }
            #endregion
        }

        /// <summary>
        /// Row type for field-change history with the same Historico.. prefix; Buscar fills it
        /// through MontaListaAlteracao.
        /// </summary>
        [DataBase(NOME = "Historico..")]
        public class Alteracao
        {
            #region propriedades
            public int NumLanc { get; set; }
            public int CodEmpresa { get; set; }
            public long CodProduto { get; set; }
            public DateTime Data { get; set; }
            public string Campo { get; set; }
            public string ValorAnt { get; set; }
            public string ValorNovo { get; set; }
            public string UsrAlteracao { get; set; }
            /// <summary>
            /// Numbers and inserts the row the same way as MovimentacoesProd.Gravar, taking the
            /// NumLanc value from this type's table.
            /// </summary>
            public static void Gravar(Alteracao Mov)
            {
                Mov.NumLanc = Convert.ToInt32(Gerenciador.MaxValue(new Alteracao(), "NumLanc"));
                DbHelper dbH = new DbHelper();
                dbH.ExecuteNonQueryObjeto(Mov, eTipoPersistencia.Inserir, eTipoReplicacao.Propria, new int[] { Mov.CodEmpresa }, true);

            }
            /// <summary>
            /// Passes an AlteracoesProd instance to MaxValue rather than an Alteracao.
            /// </summary>
            public static int ProxLanc()
            {
                return Convert.ToInt32(Gerenciador.MaxValue(new AlteracoesProd(), "NumLanc"));
            }
            #endregion
        }
        /// <summary>
        /// Holds one month of entries and exits for a company and product, as read from
        /// ProdMovMensal or PedidoHistorico.
        /// </summary>
        public class MovMensal
        {
            public int CodEmpresa { get; set; }
            public long CodProduto { get; set; }
            public DateTime Data { get; set; }
            /// <summary>
            /// Declared as Double, but both readers fill Entradas and Saidas through
            /// Convert.ToInt32, so the stored values are whole numbers.
            /// </summary>
            public Double Entradas { get; set; }
            public Double Saidas { get; set; }
        }

        // historico produto por empresa cadastro de produtos
        public static int EstoqueAnterior(int CodEmpresa, long CodProduto, DateTime DataIni)
        {
            // Finds the most recent MovimentacoesProd timestamp for this company and product
            // strictly before midnight of DataIni; COALESCE turns "no such row" into a fixed
            // fallback date.
            DateTime Data = Convert.ToDateTime(DAL.ExecuteScalar(CommandSql.Select("select COALESCE(MAX(DATAHORA),'01/01/2001') from Historico..MovimentacoesProd where CodEmpresa = "+CodEmpresa.ToString() +" AND CodProduto ="+CodProduto.ToString()+ " AND DataHora <'"+DataIni.ToString("dd/MM/yyyy 00:00:00")+"'")));
            // Matching the fallback date means no earlier adjustment exists, so the previous stock
            // is reported as 0 and no movement query runs.
            if (Data.ToString("dd/MM/yyyy") == "01/01/2001")
                return 0;
            else
            {

                try
                {
                    // Takes the stock recorded at that exact last adjustment; MAX settles ties
                    // when several rows share the same timestamp.
                    int EstoqueAtual = Convert.ToInt32(DAL.ExecuteScalar(CommandSql.Select("select MAX(NovoValor) from Historico..MovimentacoesProd where CodEmpresa = " + CodEmpresa.ToString() + " AND CodProduto =" + CodProduto.ToString() + " AND DataHora ='" + Data.ToString("dd/MM/yyyy HH:mm:ss.fff") + "'")));


                    // Sums signed quantities from each movement source after the adjustment and
                    // before DataIni. Cupom and LogCaixa sales and outgoing notes with nature 1, 4
                    // or 11 are negative. Incoming notes and pre-sales with status D are positive.
                    // A transfer counts negative at its origin, and positive at its destination
                    // only when Status is 3. The outer COALESCE yields 0 when no branch returns a
                    // row.
                    string SqlMovi = "SELECT COALESCE(SUM(quantAtual),0) as quant from (  select CodProduto_Cf,SUM(Quantidade_Cf*-1) as quantAtual FROM( SELECT CodProduto_cf,Quantidade_cf,(SELECT MAX(DataHora_Cfp) from CAIXA..CupomFormaPagto where NroEcf_cfp = NroEcf_cf and NroCupom_cfp = NroCupom_cf and CodEmpresa_cfp = CodEmpresa_Cf) as DataHora  from CAIXA..cupomfiscal   where  CodProduto_cf =[CODPROD] and DataHora_Cf >='" + Data.ToString("dd/MM/yyyy 00:00:00") + "' AND DataHora_Cf <= [DATAINI] and Status_Cf in('F','N') AND CodEmpresa_Cf =[EMP]  ) as Cf WHERE CF.DataHora >[DATAINV] AND CF.DataHora < [DATAINI]   group by CodProduto_Cf   union all  select CodProduto,SUM(Quantidade) from NfEntradaCab inner join NfEntradaItens on NfEntradaCab.ChaveNFE = NfEntradaItens.ChaveNFE  where CAST(datahoraaceitenf as datetime) >[DATAINV] AND CAST(datahoraaceitenf as datetime) <[DATAINI] and CodProduto =[CODPROD] and NfEntradaCab.Status ='F' AND NfEntradaCab.CodEmpresa =[EMP]  group by CodProduto   UNION ALL  select CodProduto,SUM(Quantidade *-1) from NfSaidaItens   inner join NfSaidaCab on NfSaidaCab.ChaveNFE = NfSaidaItens.ChaveNFE and NfSaidaCab.CodEmpresa = NfSaidaItens.CodEmpresa and NfSaidaCab.NumLanc = NfSaidaItens.NumLanc WHERE NfSaidaCab.Status='F' and CodNatOper IN(1, 4,11) and CodProduto = [CODPROD] AND NfSaidaCab.CodEmpresa =[EMP] AND CAST(DataLanc as datetime) >[DATAINV] AND CAST(DataLanc as datetime) <[DATAINI]   Group by CodProduto  union all  select CodProduto,SUM(QuantSol) from PreVenda inner join PreVendaProd on PreVendaProd.NumPrevenda = PreVenda.NumPrevenda and PrevendaProd.CodEmpresa = Prevenda.CodEmpresa  where Data >[DATAINV] and Data < [DATAINI] and Status ='D' and CodProduto =[CODPROD] And Prevenda.CodEmpresa =[EMP]  group by PreVendaProd.CodProduto   UNION ALL  select Transferencia.CodProduto,CASE WHEN CodOrigem="+CodEmpresa.ToString()+" THEN (Quantidade *-1) ELSE CASE WHEN Status=3 THEN Quantidade ELSE 0 END END as Quantidade from DETNEW..Transferencia WHERE Status in(2,3) AND CodProduto = "+CodProduto.ToString()+ " AND Data >[DATAINV] and Data < [DATAINI] AND(Codorigem = "+CodEmpresa.ToString()+ " OR CodDestino = "+CodEmpresa.ToString()+") "+
                        " UNION ALL  select CodProduto_Cf,SUM(Quantidade_Cf*-1) as quantAtual FROM( SELECT cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lc)) as varchar) as CodProduto_cf,cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col3_Lc)) as int) as Quantidade_cf,(SELECT MAX( DataHora_Lcf) FROM CAIXA..LogCaixaSoldaren WHERE Numero_Lcf = Numero_Lc And NroTerminal_Lcf= NroTerminal_Lc) as DataHora  from CAIXA..LogCaixa   where  cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lc)) as varchar) =[CODPROD] and DataHora_Lc >='" + Data.ToString("dd/MM/yyyy 00:00:00") + "' AND DataHora_Lc <= [DATAINI] AND CodEmpresa_Lc =[EMP]  ) as LC WHERE LC.DataHora >[DATAINV] AND LC.DataHora < [DATAINI]   group by CodProduto_Cf   "+
                        ")as res ";
                    // Fills the placeholders. DATAINV becomes the exact adjustment time with
                    // milliseconds, so that same instant is excluded by the strict greater-than.
                    // DATAINI becomes DataIni as a date only, which is midnight, so movements on
                    // DataIni itself are excluded. The passphrase token becomes the value from
                    // Geral.Geral.GetSenha, used by DECRYPTBYPASSPHRASE on the LogCaixa columns.
                    SqlMovi = SqlMovi.Replace("[DATAINV]", "'" + Data.ToString("dd/MM/yyyy HH:mm:ss.fff") + "'").Replace("[CODPROD]", CodProduto.ToString()).Replace("[DATAINI]", "'" + DataIni.ToString("dd/MM/yyyy") + "'").Replace("[EMP]",CodEmpresa.ToString()).Replace("@senhaSoldaren", Geral.Geral.GetSenha("SENHA_PLACEHOLDER"));
                    int EstoqueMov = Convert.ToInt32(DAL.ExecuteScalar(CommandSql.Select(SqlMovi)));
                    // Example: the last adjustment left 50 units; afterwards 8 were sold at the
                    // register and a note brought in 20, giving 50 + (-8) + 20 = 62.
                    return EstoqueAtual + EstoqueMov;
                }
                catch
                {
                    // Any failure in either query or in a conversion is reported as 0 stock, with
                    // nothing logged.
                    return 0;
                }
            }
        }

        //historico produto para pedido
        public static DataTable BuscaProdMovMensalAvaliacaoPedidoFilia(int CodEmpresa, long CodProduto)
        {
            // Ordering puts Ano descending before Mes descending, so TOP (6) takes the most
            // recent months.
            return DAL.GetDataTable(CommandSql.Select(String.Format(@"select top (6) SUM(TotalEntradas) as ENTRADAS, SUM(TotalSaidas) as SAIDAS , MES, ANO from HISTORICO..ProdMovMensal where CodProduto = {0} and CodEmpresa = {1}  group by Mes, Ano order by Ano desc, Mes desc",CodProduto,CodEmpresa)));

        }
        
        //historico produto 2.0
        public static DataTable BuscarHistoricoProd(DateTime dataInicial, DateTime dataFinal, object codEmpresa = null,  object codProduto = null, bool isAdm = true)
        {
            // Only a null argument turns a filter off. Any other value, even one left empty after
            // stripping, is written into the SQL as a filter.
            codEmpresa = ApenasCodigos(codEmpresa?.ToString());
            codProduto = ApenasCodigos(codProduto?.ToString());
            var db = new DbHelper();
            // Gathers every movement type into one result set, then labels it. Each union branch
            // ends its WHERE with the date BETWEEN, so every optional filter ends in " AND " to
            // keep the text valid; the transfer branches instead append their company filter after
            // the date with a leading "and". SET DATEFORMAT DMY matches the dd/MM/yyyy literals.
            // Tipo codes map to labels: 1 entry note, 6 outgoing note, 2 sale from cupom or
            // LogCaixa, 3 pre-sale with status D, 4 MovimentacoesProd adjustment, 5 Transferencia,
            // 7 Transf history. The 120 is passed to CriarComando alongside the text.
            var dt = db.GetDataTable(DbHelper.CriarComando($@"SET DATEFORMAT DMY;
SELECT Movs.CodEmpresa, Movs.DataLanc AS DataMov, Movs.NumNF, 
CASE
		WHEN OBS=''
			THEN Pessoa.Nome
			ELSE OBS
	END AS NomeForn, Movs.CodProduto, Produto.DescricaoProduto, Movs.Quantidade, 
CAST(Movs.ValorUnitario AS NUMERIC(18,2)) AS ValorUnitario,
    CAST(Movs.PrecoTotal AS NUMERIC(18,2)) AS PrecoTotal,    CASE Movs.Tipo
WHEN 1 THEN 'ENTRADA'
WHEN 2 THEN 'VENDA'
WHEN 3 THEN 'DEVOLUCAO'
WHEN 4 THEN 'AJUSTE'
WHEN 5 THEN 'MOV.TRANS'
WHEN '6' THEN 'NOTA.SAIDA'
        WHEN '7'
	THEN 'TRANSF'
END AS TipoMov, NumCupom, CodVendedor, UsrResp FROM
(
SELECT NfEntradaItens.CodEmpresa, CAST(datahoraaceitenf AS DATETIME) AS DataLanc, NfEntradaItens.NumNF, CodPessoa AS CodForn,
 CodProduto, Quantidade, ValorUnitario, (Quantidade * valorUnitario) AS PrecoTotal, 1 AS Tipo, 0 AS NumCupom, 0 AS CodVendedor, '' AS Obs, NfentradaCab.UsuarioLanc AS UsrResp
FROM NfEntradaItens
INNER JOIN NfEntradaCab
ON NfEntradaCab.ChaveNFE = NfEntradaItens.ChaveNFE
AND NfEntradaCab.NumLanc = NfEntradaItens.NumLanc WHERE NfentradaCab.Status ='F'
AND {(codProduto != null ? $"CodProduto = {codProduto} AND " : string.Empty)} {(codEmpresa != null ? $"NfEntradaCab.CodEmpresa = {codEmpresa} AND " : string.Empty)} NfEntradaCab.ConfData BETWEEN '{dataInicial:dd/MM/yyyy 00:00:00}' AND '{dataFinal:dd/MM/yyyy 23:59:59}'
UNION ALL
SELECT NfSaidaItens.CodEmpresa, CAST(DataLanc AS DATETIME) AS DataLanc, NfSaidaItens.NumNF, CodPessoa AS CodForn,
 CodProduto, Quantidade, ValorUnitario, (Quantidade * valorUnitario) AS PrecoTotal, 6 AS Tipo, 0 AS NumCupom, 0 AS CodVendedor, '' AS Obs, NfSaidaCab.UsuarioLanc AS UsrResp
FROM NfSaidaItens
INNER JOIN NfSaidaCab
ON NfSaidaCab.ChaveNFE = NfSaidaItens.ChaveNFE
AND NfSaidaCab.CodEmpresa = NfSaidaItens.CodEmpresa
AND NfSaidaCab.NumLanc = NfSaidaItens.NumLanc
WHERE NfSaidaCab.Status='F'
AND CodNatOper IN(1, 4, 11)
AND {(codProduto != null ? $"CodProduto = {codProduto} AND " : string.Empty)} {(codEmpresa != null ? $"NfSaidaCab.CodEmpresa = {codEmpresa} AND " : string.Empty)} NfSaidaCab.DataEmissao BETWEEN '{dataInicial:dd/MM/yyyy 00:00:00}' AND '{dataFinal:dd/MM/yyyy 23:59:59}'
UNION ALL
SELECT CodEmpresa_cf, (SELECT Top 1 DataHora_Cfp FROM CAIXA..CupomFormaPagto WHERE Nrocupom_cfp = NroCupom_Cf AND NroEcf_cfp = NroEcf_cf AND CodEmpresa_cfp = CodEmpresa_cf) AS DataHora, 
COALESCE(Prevenda_cf, NroCupom_cf), Cliente_cf,CodProduto_Cf, Quantidade_Cf, PrecoUnitario_Cf, PrecoTotal_cf as PrecoTotal, 2 , NroCupom_cf AS NumCupom, NroVendedor_cf AS CodVendedor, '', ''
FROM CAIXA..cupomfiscal WHERE Status_CF IN('F', 'N')
AND {(codProduto != null ? $"CodProduto_Cf = {codProduto} AND " : string.Empty)} {(codEmpresa != null ? $"CodEmpresa_cf = {codEmpresa} AND " : string.Empty)} DataHora_Cf BETWEEN '{dataInicial:dd/MM/yyyy 00:00:00}' AND '{dataFinal:dd/MM/yyyy 23:59:59}'
UNION ALL
SELECT prevenda.codempresa,  prevenda.Data, prevenda.NumPrevenda, prevenda.CodPessoa, CodProduto, QuantSol, Preco,
 (QuantSol * preco) AS pt, 3, 0, NumVendedor, '',  Prevenda.UsrAprovou
FROM DETNEW..PreVenda
INNER JOIN DETNEW..PreVendaProd
ON PreVendaProd.NumPrevenda = PreVenda.NumPrevenda
AND PrevendaProd.CodEmpresa = Prevenda.CodEmpresa WHERE  PreVenda.Status ='D'
AND {(codProduto != null ? $"PrevendaProd.CodProduto = {codProduto} AND " : string.Empty)} {(codEmpresa != null ? $"PreVenda.CodEmpresa = {codEmpresa} AND " : string.Empty)} PreVenda.Data BETWEEN '{dataInicial:dd/MM/yyyy 00:00:00}' AND '{dataFinal:dd/MM/yyyy 23:59:59}'

 
 UNION ALL
    
    SELECT  t.CodLojaOrigem ,
		ht.DataGravacao,0,0,ht.CodProduto,ht.Quantidade, 0,0,7,0,0,
		CASE WHEN HT.StatusTransfProduto=1 THEN 'TRANSF(SAIDA) '+ CAST(t.CodLojaOrigem AS VARCHAR) +' PARA '+ CAST(t.CodLojaDestino AS VARCHAR) +'' 
		WHEN HT.StatusTransfProduto=200 THEN 'TRANSF(PRÉ-VENDA) '+ CAST(t.CodLojaDestino AS VARCHAR) +' PARA '+ CAST(t.CodLojaOrigem AS VARCHAR) +'' 
		ELSE 'TRANSF(NFE) '+ CAST(t.CodLojaDestino AS VARCHAR) +' PARA '+ CAST(t.CodLojaOrigem AS VARCHAR) +''  END,
		t.UsuarioCriador FROM  DETNEW..Transf t INNER JOIN  DETNEW..HistoricoTransf HT ON
        HT.CodLojaDestino = T.CodLojaDestino AND HT.CodLojaOrigem  = T.CodLojaOrigem AND HT.Codtransf      = T.CodTransf 
		WHERE  ht.StatusTransfProduto IN(1 , 200 , 201)
        AND {(codProduto != null ? $" HT.CodProduto = {codProduto} AND " : string.Empty)} ht.DataGravacao BETWEEN '{dataInicial:dd/MM/yyyy 00:00:00}' AND '{dataFinal:dd/MM/yyyy 23:59:59}'
		{(codEmpresa != null ? $" and t.CodLojaOrigem = {codEmpresa}" : string.Empty)}	

UNION ALL
		SELECT 
			  t.CodLojaOrigem ,
		ht.DataGravacao,0,0,ht.CodProduto,
         ht.Quantidade ,0,0,7,0,0,
        CASE  WHEN HT.StatusTransfProduto=101 THEN 'TRANSF(DEVOLVIDA) '+ CAST(t.CodLojaDestino AS VARCHAR) +' PARA '+ CAST(t.CodLojaOrigem AS VARCHAR) +'' 
		ELSE 'TRANSF(ENTRADA) ' + CAST(t.CodLojaOrigem AS VARCHAR) +' PARA '+ CAST(t.CodLojaDestino AS VARCHAR) +'' END ,
        t.UsuarioCriador FROM  DETNEW..Transf t INNER JOIN  DETNEW..HistoricoTransf HT ON
        HT.CodLojaDestino = T.CodLojaDestino AND HT.CodLojaOrigem  = T.CodLojaOrigem 
        AND HT.Codtransf      = T.CodTransf 
		WHERE  ht.StatusTransfProduto = 2 
        AND {(codProduto != null ? $" HT.CodProduto = {codProduto} AND " : string.Empty)} t.DataStatusAtual BETWEEN '{dataInicial:dd/MM/yyyy 00:00:00}' AND '{dataFinal:dd/MM/yyyy 23:59:59}'
		{(codEmpresa != null ? $" and t.CodLojaDestino = {codEmpresa}" : string.Empty)}	
UNION ALL
		SELECT 
			  t.CodLojaOrigem ,
		ht.DataGravacao,0,0,ht.CodProduto,
         ht.Quantidade ,0,0,7,0,0,
        CASE  WHEN HT.StatusTransfProduto=101 THEN 'TRANSF(DEVOLVIDA) '+ CAST(t.CodLojaDestino AS VARCHAR) +' PARA '+ CAST(t.CodLojaOrigem AS VARCHAR) +'' 
		ELSE 'TRANSF(ENTRADA) ' + CAST(t.CodLojaOrigem AS VARCHAR) +' PARA '+ CAST(t.CodLojaDestino AS VARCHAR) +'' END ,
        t.UsuarioCriador FROM  DETNEW..Transf t INNER JOIN  DETNEW..HistoricoTransf HT ON
        HT.CodLojaDestino = T.CodLojaDestino AND HT.CodLojaOrigem  = T.CodLojaOrigem 
        AND HT.Codtransf      = T.CodTransf 
		WHERE  ht.StatusTransfProduto = 101  
        AND {(codProduto != null ? $" HT.CodProduto = {codProduto} AND " : string.Empty)} t.DataStatusAtual BETWEEN '{dataInicial:dd/MM/yyyy 00:00:00}' AND '{dataFinal:dd/MM/yyyy 23:59:59}'
		{(codEmpresa != null ? $" and t.CodLojaOrigem = {codEmpresa}" : string.Empty)}	


UNION ALL
		SELECT
			{codEmpresa ?? " CodOrigem"}, transferencia.DataUltMov, 
			0, 0,Transferencia.CodProduto, {(codEmpresa != null ? $"CASE WHEN CodOrigem={codEmpresa} THEN (Quantidade *-1) ELSE CASE WHEN Status=3 THEN Quantidade ELSE 0 END END AS Quantidade" : "CASE WHEN Status=3 THEN Quantidade ELSE 0 END Quantidade")}, 0 , 0, 5, 0, 0 ,'MOVIMENTACAO '+ CAST(codorigem AS VARCHAR) +' PARA '+ CAST(coddestino AS VARCHAR) +''
		,'' FROM DETNEW..Transferencia
		WHERE Status IN(2, 3) AND {(codProduto != null ? $" CodProduto = {codProduto} AND " : string.Empty)} {(codEmpresa != null ? $" (Codorigem  ={codEmpresa} OR CodDestino = {codEmpresa})  AND " : string.Empty)} Transferencia.DataUltMov BETWEEN 
		'{dataInicial:dd/MM/yyyy 00:00:00}' AND '{dataFinal:dd/MM/yyyy 23:59:59}'
UNION ALL
		SELECT CodEmpresa, DataHora, 0, 0, CodProduto,NovoValor, 0, 0, 4, 0, 0, tipo + ' QUANT ' + CAST((NovoValor - ValorAntigo) AS VARCHAR), UsrMov
FROM Historico..MovimentacoesProd WHERE {(codProduto != null ? $"CodProduto = {codProduto} AND " : string.Empty)} {(codEmpresa != null ? $"Historico..MovimentacoesProd.CodEmpresa = {codEmpresa} AND " : string.Empty)} Historico..MovimentacoesProd.DataHora BETWEEN '{dataInicial:dd/MM/yyyy 00:00:00}' AND '{dataFinal:dd/MM/yyyy 23:59:59}'
UNION ALL
		SELECT CodEmpresa_Lc, (SELECT Top 1 DataHora_Lcf FROM CAIXA..LogCaixaSoldaren WHERE Numero_Lcf = Numero_Lc And 
        NroTerminal_Lcf= NroTerminal_Lc) AS DataHora, COALESCE(CAST( CONVERT(VARCHAR(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col7_Lc)) AS INT ),Numero_Lc),    
        CAST( CONVERT(VARCHAR(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col5_Lc)) AS INT), 
        CAST( CONVERT(VARCHAR(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lc)) AS VARCHAR), 
        CAST( CONVERT(VARCHAR(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col3_Lc)) AS INT),CAST( CONVERT(VARCHAR(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col4_Lc)) AS NUMERIC(18,2))  / CAST( CONVERT(VARCHAR(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col3_Lc)) AS INT),
        CAST( CONVERT(VARCHAR(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col4_Lc)) AS NUMERIC(18,2)),2 , Numero_Lc AS NumCupom, CAST( CONVERT(VARCHAR(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col1_Lc)) AS INT) 
        AS CodVendedor, '', ''
FROM CAIXA..LogCaixa WHERE {(codProduto != null ? $"CAST( CONVERT(VARCHAR(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lc)) AS NUMERIC(18,0)) = {codProduto} AND " : string.Empty)} {(codEmpresa != null ? $"CAIXA..LogCaixa.CodEmpresa_Lc = {codEmpresa} AND " : string.Empty)} CAIXA..LogCaixa.DataHora_Lc BETWEEN '{dataInicial:dd/MM/yyyy 00:00:00}' AND '{dataFinal:dd/MM/yyyy 23:59:59}') AS Movs
LEFT JOIN Produto ON Produto.CodProduto = Movs.CodProduto
LEFT JOIN Pessoa ON Pessoa.CodPessoa = Movs.CodForn
ORDER BY DATALANC".Replace("@senhaSoldaren", Geral.Geral.GetSenha("SENHA_PLACEHOLDER")), 120, CommandType.Text), false);
            
            return dt;
        }

        /// <summary>
        /// On success the list comes from MontaListaAlteracao, which returns null when no rows
        /// match. On an exception the error goes to Erros.ValidaErro and the out list is also null,
        /// so callers must handle null in both cases.
        /// </summary>
        public static void Buscar(int NumEmpresa, string Codigo, DateTime DataI, DateTime DataF, out List<Alteracao> RetHistorico)
        {
            try
            {
                RetHistorico = MontaListaAlteracao(DAL.GetDataTable(CommandSql.Select(MontaSelectAlteracao(NumEmpresa, Codigo, DataI, DataF))));
                // Forces a full garbage collection after each successful load; it does not run on
                // the failure path.
                GC.Collect();
            }
            catch (Exception Ex)
            {
                Erros.ValidaErro(Ex, "HistoricoProdutos - BuscaAlteracoes");
                RetHistorico = null;
            }
        }
        /// <summary>
        /// Reads monthly totals for several companies at once. An empty Codigo drops the product
        /// filter in MontaSelectMoviMensal, and a failure yields a null list after logging.
        /// </summary>
        public static void Buscar(List<int> NumEmpresa, string Codigo, DateTime DataI, DateTime DataF, out List<MovMensal> RetHistorico)
        {
            try
            {
                RetHistorico = MontaListaMoviMensal(DAL.GetDataReader(CommandSql.Select(MontaSelectMoviMensal(NumEmpresa, Codigo, DataI, DataF))));
                GC.Collect();
            }
            catch (Exception Ex)
            {
                Erros.ValidaErro(Ex, "HistoricoProdutos - BuscaMovMensal");
                RetHistorico = null;
            }
        }

        /// <summary>
        /// Uses the same flow as the list overload of Buscar, but with
        /// MontaSelectMoviMensalCompact, so each company and product comes back as a single
        /// aggregated MovMensal.
        /// </summary>
        public static void BuscarCompact(List<int> NumEmpresa, string Codigo, DateTime DataI, DateTime DataF, out List<MovMensal> RetHistorico)
        {
            try
            {
                RetHistorico = MontaListaMoviMensal(DAL.GetDataReader(CommandSql.Select(MontaSelectMoviMensalCompact(NumEmpresa, Codigo, DataI, DataF))));
                GC.Collect();
            }
            catch (Exception Ex)
            {
                Erros.ValidaErro(Ex, "HistoricoProdutos - BuscaMovMensal");
                RetHistorico = null;
            }
        }


        /// <summary>
        /// Wraps the single company in a list so it can reuse MontaSelectMoviMensal. It returns the
        /// list directly instead of using an out parameter, and returns null after logging on
        /// failure.
        /// </summary>
        public static List<MovMensal> Buscar(int CodEmpresa, string Codigo, DateTime DataI, DateTime DataF)
        {
            try
            {
                List<int> CodEmp = new List<int>();
                CodEmp.Add(CodEmpresa);
                return MontaListaMoviMensal(DAL.GetDataReader(CommandSql.Select(MontaSelectMoviMensal(CodEmp, Codigo, DataI, DataF))));
            }
            catch (Exception Ex)
            {
                Erros.ValidaErro(Ex, "HistoricoProdutos - BuscaMovMensal");
                return null;
            }
            finally
            {
                // Runs on both the success and failure paths, unlike the out-parameter overloads.
                GC.Collect();
            }
        }
        /// <summary>
        /// Loads the stored history for a pedido, grouped into one list per company and product.
        /// </summary>
        public static Dictionary<string, List<MovMensal>> BuscarMovPedido( int NumPedido)
        {
            try
            {

                // The ORDER BY is needed: DICListaMoviMensal starts a new group whenever the
                // company or product changes, so unsorted rows would split a pair into several
                // groups and make Dictionary.Add throw.
                return DICListaMoviMensal(DAL.GetDataReader(CommandSql.Select("select CodEmpresa,CodProduto,Data,Entradas,Saidas from PedidoHistorico where NumPedido =" + NumPedido.ToString() + " ORDER BY CodEmpresa,CodProduto ")));
            }
            catch (Exception Ex)
            {
                Erros.ValidaErro(Ex, "HistoricoProdutos - BuscaMovMensal");
                return null;
            }
            finally
            {
                GC.Collect();
            }
        }
        /// <summary>
        /// Maps columns 1 to 5 of the AlteracoesProd select onto product, date, field name, old
        /// value and new value. Column 0, the store, is not read, so CodEmpresa, NumLanc and
        /// UsrAlteracao keep their defaults.
        /// </summary>
        private static List<Alteracao> MontaListaAlteracao(DataTable DataR)
        {
            List<Alteracao> ListRet = new List<Alteracao>();
            // An empty result gives null rather than an empty list.
            if (DataR.Rows.Count == 0)
            {
                return null;
            }
            else
            {
                for (int i = 0; i < DataR.Rows.Count; i++)
                {
                    Alteracao Hist = new Alteracao();
                    Hist.CodProduto = Convert.ToInt64(DataR.Rows[i].ItemArray.GetValue(1));
                    Hist.Data = Convert.ToDateTime(DataR.Rows[i].ItemArray.GetValue(2));
                    Hist.Campo = Convert.ToString(DataR.Rows[i].ItemArray.GetValue(3));
                    Hist.ValorAnt = Convert.ToString(DataR.Rows[i].ItemArray.GetValue(4));
                    Hist.ValorNovo = Convert.ToString(DataR.Rows[i].ItemArray.GetValue(5));
                    ListRet.Add(Hist);
                }

                GC.Collect();
                return ListRet;
            }
        }
        /// <summary>
        /// Reads columns by position 0 to 4, so each select passed in must return company, product,
        /// date, entries and exits in that order. An empty reader gives an empty list, not null.
        /// </summary>
        private static List<MovMensal> MontaListaMoviMensal(IDataReader DataR)
        {
            List<MovMensal> ListRet = new List<MovMensal>();
            while (DataR.Read())
            {
                MovMensal Hist = new MovMensal();
                Hist.CodEmpresa = Convert.ToInt32(DataR[0]);
                Hist.CodProduto = Convert.ToInt64(DataR[1]);
                Hist.Data = Convert.ToDateTime(DataR[2]);
                Hist.Entradas = Convert.ToInt32(DataR[3]);
                Hist.Saidas = Convert.ToInt32(DataR[4]);
                ListRet.Add(Hist);
            }

            return ListRet;
        }
        /// <summary>
        /// Groups consecutive rows into lists keyed "company;product". Example: rows (1,10),
        /// (1,10), (1,11) give "1;10" holding two rows and "1;11" holding one.
        /// </summary>
        private static Dictionary<string, List<MovMensal>> DICListaMoviMensal( IDataReader DataR)
        {
            Dictionary<string, List<MovMensal>> ListRet = new Dictionary<string, List<MovMensal>>();
            List<MovMensal> ListaLoc = new List<MovMensal>();
            Int64 Codigo = 0;
            int CodigoE = 0;

            while (DataR.Read())
            {
                // A change in either the company or the product closes the current group. The
                // starting values of 0 never cause an empty group to be saved, because of the
                // count check below.
                if (CodigoE != Convert.ToInt32(DataR[0]) || Codigo != Convert.ToInt64(DataR[1]))
                {
                    // Saves the finished group under the key of the previous pair, before the
                    // trackers move to the new row's values.
                    if (ListaLoc.Count > 0)
                    {
                        ListRet.Add(CodigoE.ToString()+";"+Codigo.ToString(), ListaLoc);
                        ListaLoc = new List<MovMensal>();
                    }
                    CodigoE = Convert.ToInt32(DataR[0]);
                    Codigo = Convert.ToInt64(DataR[1]);

                }
                MovMensal Hist = new MovMensal();
                Hist.CodEmpresa = Convert.ToInt32(DataR[0]);
                Hist.CodProduto = Convert.ToInt64(DataR[1]);
                Hist.Data = Convert.ToDateTime(DataR[2]);
                Hist.Entradas = Convert.ToInt32(DataR[3]);
                Hist.Saidas = Convert.ToInt32(DataR[4]);
                ListaLoc.Add(Hist);
            }
            // The last group never meets a change of key inside the loop, so it is added here
            // after the reader is exhausted.
            if (ListaLoc.Count > 0)
            {
                ListRet.Add(CodigoE.ToString() + ";" + Codigo.ToString(), ListaLoc);
                ListaLoc = new List<MovMensal>();
            }
            return ListRet;
        }

        /// <summary>
        /// Keeps only digits, commas and spaces, so a list such as "12a, 3-4" becomes "12, 34" and
        /// can be placed inside an IN (...) list. Null is passed through as null, and an empty
        /// string stays empty.
        /// </summary>
        private static string ApenasCodigos(string Codigo)
        {
            if (Codigo == null)
                return null;
            StringBuilder Ret = new StringBuilder();
            foreach (char C in Codigo)
            {
                if ((C >= '0' && C <= '9') || C == ',' || C == ' ')
                    Ret.Append(C);
            }
            return Ret.ToString();
        }

        /// <summary>
        /// Filters the AlteracoesProd columns that MontaListaAlteracao reads by position. Dates are
        /// written as MM/dd to match SET DATEFORMAT MDY, and the range covers DataIni from midnight
        /// through the last second of DataFim.
        /// </summary>
        private static string MontaSelectAlteracao(int NumLoja, string Codigo, DateTime DataIni, DateTime DataFim)
        {
            return "SET DATEFORMAT MDY;SELECT CodLoja_AltP,CodProd_AltP,Data_AltP,DescCampo_AltP,Valor_Antigo_AltP,Valor_Novo_AltP FROM Historico..AlteracoesProd WHERE CodLoja_AltP =" + NumLoja.ToString() + " AND CodProd_AltP IN(" + ApenasCodigos(Codigo) + ") AND Data_AltP BETWEEN '" + DataIni.ToString("MM/dd/yyyy 00:00:00") + "' AND '" + DataFim.ToString("MM/dd/yyyy 23:59:59") + "'";
        }

        /// <summary>
        /// Selects MovimentacaoProd rows for one store and a code list over a whole-day date range.
        /// The COALESCE calls turn missing quantity, note and person values into 0.
        /// </summary>
        private static string MontaSelectMovimentacao(int NumLoja, string Codigo, DateTime DataIni, DateTime DataFim)
        {
            return "SET DATEFORMAT MDY;SELECT CodLoja_MovP,CodProd_MovP,Data_MovP,Estoque_MovP,COALESCE(Quant_MovP,0),por_MovP,COALESCE(NumNota_MovP,0),COALESCE(Pessoa_MovP,0),Lote_MovP,Tipo_MovP FROM Historico..MovimentacaoProd WHERE CodLoja_MovP =" + NumLoja.ToString() + " AND CodProd_MovP IN(" + ApenasCodigos(Codigo) + ") AND Data_MovP BETWEEN '" + DataIni.ToString("MM/dd/yyyy 00:00:00") + "' AND '" + DataFim.ToString("MM/dd/yyyy 23:59:59") + "'";
        }
        
        /// <summary>
        /// The "MM/01/yyyy" format fixes the day to the first, so a DataIni in mid-March starts at
        /// March 1. DataFim's month is included only for periods dated on the first of that month,
        /// up to 23:59:59. The IN list of companies comes from the ToStringIn extension.
        /// </summary>
        private static string MontaSelectMoviMensal(List<int> NumLojas, string Codigo, DateTime DataIni, DateTime DataFim)
        {
            // Only an empty string drops the product filter. Any other value, including null, goes
            // through ApenasCodigos into the IN list.
            if (Codigo != "")
            {
                return "SET DATEFORMAT MDY;SELECT distinct CodEmpresa,CodProduto,Periodo,TotalEntradas,TotalSaidas FROM Historico..ProdmovMensal WHERE codEmpresa in(" + NumLojas.ToStringIn() + ") AND codProduto IN(" + ApenasCodigos(Codigo) + ") AND Periodo BETWEEN '" + DataIni.ToString("MM/01/yyyy 00:00:00") + "' AND '" + DataFim.ToString("MM/01/yyyy 23:59:59") + "'";
            }
            else
            {
                return "SET DATEFORMAT MDY;SELECT distinct CodEmpresa,CodProduto,Periodo,TotalEntradas,TotalSaidas FROM Historico..ProdmovMensal WHERE codEmpresa in(" + NumLojas.ToStringIn() + ")  AND Periodo BETWEEN '" + DataIni.ToString("MM/01/yyyy 00:00:00") + "' AND '" + DataFim.ToString("MM/01/yyyy 23:59:59") + "'";
            }
        }

        /// <summary>
        /// Collapses the chosen months into one row per company and product: Ent is the total
        /// entries, and the exits value is the total exits divided by the number of monthly rows,
        /// so an average per row. A fixed date literal fills the date column so
        /// MontaListaMoviMensal can still read position 2 as a date.
        /// </summary>
        private static string MontaSelectMoviMensalCompact(List<int> NumLojas, string Codigo, DateTime DataIni, DateTime DataFim)
        {
            if (Codigo != "")
            {
                // Example: three monthly rows with exits 30, 45 and 15 give Sai 90 and Quant 3, so
                // the exits value is 30.
                return "SET DATEFORMAT MDY;select CodEmpresa,CodProduto,'01/01/2013',Ent,CAST(Sai/Quant as numeric(18,0))  from(  SELECT distinct ProdmovMensal.CodEmpresa,ProdmovMensal.CodProduto, 0 as Per,SUM(TotalEntradas)as Ent,SUM(TotalSaidas) as Sai,COUNT(*) as Quant FROM Historico..ProdmovMensal  WHERE ProdmovMensal.codEmpresa in(" + NumLojas.ToStringIn() + ")  AND ProdmovMensal.codProduto IN(" + ApenasCodigos(Codigo) + ")  AND Periodo BETWEEN '" + DataIni.ToString("MM/01/yyyy 00:00:00") + "' AND '" + DataFim.ToString("MM/01/yyyy 23:59:59") + "' group by ProdmovMensal.CodEmpresa,ProdmovMensal.CodProduto  )as res";
            }
            else
            {
                return "SET DATEFORMAT MDY;select CodEmpresa,CodProduto,'01/01/2013',Ent,CAST(Sai/Quant as numeric(18,0))  from(  SELECT distinct ProdmovMensal.CodEmpresa,ProdmovMensal.CodProduto, 0 as Per,SUM(TotalEntradas)as Ent,SUM(TotalSaidas) as Sai,COUNT(*) as Quant FROM Historico..ProdmovMensal  WHERE ProdmovMensal.codEmpresa in(" + NumLojas.ToStringIn() + ")  AND Periodo BETWEEN '" + DataIni.ToString("MM/01/yyyy 00:00:00") + "' AND '" + DataFim.ToString("MM/01/yyyy 23:59:59") + "' group by ProdmovMensal.CodEmpresa,ProdmovMensal.CodProduto  )as res";
            }
        }


    }
}
