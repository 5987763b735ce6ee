/*
 * Builds a month-to-date purchase analysis per product line for a store, setting the cost of what
 * was sold against what was bought on entry invoices and against each line's purchase limit. Each
 * public method sends one T-SQL batch that does the work in steps: it fills a sales table variable
 * from three sources, totals purchases per line, joins both with cost and limit tables into a
 * result table, and reads the final select into AnaliseCompra objects through DbHelper. In all
 * three methods the period is the calendar month of the database server's current date, not a
 * range given by the caller. The methods differ only in which stores they cover and in whether
 * they return one row per line or a single grand total.
 */
using System.Collections.Generic;
using System.Linq;
using DalviZa.Db;
using System.Data;
using EvveTia.Classes.Geral;
using Maximus.Global;


namespace EvveTia.Classes.Compras
{
    /// <summary>
    /// Keeps no state between calls, since each method creates its own DbHelper, so the methods can
    /// be called independently and in any order.
    /// </summary>
    public class AnaliseCompras
    {
        #region POPULA UMA TABLE
        /// <summary>
        /// One row of the analysis, filled from the batch's final select, whose column names match
        /// these properties; CMV is selected only by the totals query, and CodEmpresa only by the
        /// multi-store query.
        /// </summary>
        public class AnaliseCompra
        {
            /// <summary>
            /// Store code, returned only by the multi-store query; it comes from
            /// ProdPreco.CodEmpresa, which the join ties to the store being queried.
            /// </summary>
            public int CodEmpresa { get; set; }
            /// <summary>
            /// Product line key; the per-line queries group on it, so each line appears at most
            /// once per store.
            /// </summary>
            public int CodLinha { get; set; }
            public string Descricao { get; set; }
            /// <summary>
            /// Sum of the line's sale totals for the month, net of returned pre-sales, which enter
            /// with negative totals.
            /// </summary>
            public decimal PrecoVenda { get; set; }
            /// <summary>
            /// Cost of the quantities sold. For each sales row it is the pre-sale's current cost
            /// when that is above zero, otherwise the store's ProdPreco cost, multiplied by the
            /// quantity.
            /// </summary>
            public decimal PrecoCusto { get; set; }
            /// <summary>
            /// Purchase limit for the line, taken from ProdLinhaSoldaren.LimiteCompra for this store.
            /// </summary>
            public decimal MetaCompras { get; set; }
            /// <summary>
            /// Sum of TotalItem over the line's entry invoice items for the month; it is null when
            /// the line had sales but no purchases, because the purchases are left-joined.
            /// </summary>
            public decimal Compras { get; set; }
            /// <summary>
            /// PrecoCusto minus Compras; for example, a cost of 8000 and purchases of 6000 give
            /// 2000, so a positive value means more cost was sold than was bought.
            /// </summary>
            public decimal DifCustoCompra { get; set; }
            /// <summary>
            /// MetaCompras minus Compras; for example, a limit of 10000 and purchases of 6000 give
            /// 4000 still under the limit, while a negative value means purchases went past it.
            /// </summary>
            public decimal DifCompraMeta { get; set; }
            /// <summary>
            /// Cost as a percentage of sales, set only by getAnaliseCompraTotal; for example, a
            /// cost of 6000 over sales of 10000 gives 60.00.
            /// </summary>
            public decimal CMV { get; set; }
        }

        /// <summary>
        /// Returns one AnaliseCompra per product line for store CodEmpresa, ordered by description.
        /// A line appears only if it had sales rows in the month that match both a ProdPreco row
        /// and a ProdLinhaSoldaren row for the store, because both of those are inner joins.
        /// </summary>
        public List<AnaliseCompra> getAnaliseCompra(int CodEmpresa)
        {
            DbHelper dbf = new DbHelper();
            // @PrimeiroDiaMes is the 1st of the current month: counting months from day -1 gives
            // one more month than counting from day 0, so subtracting 1 and adding the count back
            // to day 0 lands on the 1st. @ultimoData is the 1st of next month minus one second,
            // which truncates to the month's last day. @Vendas combines three sources: fiscal
            // coupons with status F or N, returned pre-sales (status D) with their values negated
            // (2 units at a net 10 become -20), and decrypted cash-log rows. A coupon total equal
            // to quantity times 0.01 is rebuilt as quantity times unit price, so 3 units at 5.00
            // recorded as 0.03 become 15.00.
            string strSQL = string.Format(@"declare @CodEmpresa int = {0}
			declare @PrimeiroDiaMes date = DATEADD(month, DATEDIFF(month, -1, getdate()) - 1, 0)
			declare @ultimoData date = DATEADD(ss, -1, DATEADD(month, DATEDIFF(month, 0, getdate()) + 1, 0))

			SET NOCOUNT ON

			declare @Vendas table( 
				CodEmpresa_cf INT,
				Cliente_cf INT,
				NroVendedor_Cf INT,
				CodProduto_Cf INT,
				Quantidade_Cf INT,
				PrecoUnitario_Cf DECIMAL ( 18, 2 ),
				PrecoTotal_Cf DECIMAL ( 18, 2 ),
				DataHora_Cf datetime,
				Status_Cf NCHAR ( 2 ),
				PrecoCad_cf NUMERIC ( 18, 2 ),
				PreVenda_cf NCHAR ( 20 ) 
			)

			declare @Compras table( 
				CodLinha INT,
				descricao VARCHAR(MAX),
				Total NUMERIC ( 18, 2 )
			)

			declare @Resultado table( 
				CodLinha INT,
				Descricao VARCHAR(MAX),
				PrecoVenda NUMERIC ( 18, 2 ),
				PrecoCusto NUMERIC ( 18, 2 ),
				MetaCompras NUMERIC ( 18, 2 ),
				Compras NUMERIC ( 18, 2 ),
				DifCustoCompra NUMERIC ( 18, 2 ),
				DifCompraMeta NUMERIC ( 18, 2 )
			)


			/* INICIO - alimentar tabela temporaria com vendas */
				INSERT INTO @Vendas SELECT
				codempresa_cf,
				Cliente_cf,
				nrovendedor_cf,
				codproduto_cf,
				Quantidade_Cf,
				PrecoUnitario_Cf,
				( CASE WHEN PrecoTotal_cf = ( Quantidade_cf * 0.01 ) THEN ( Quantidade_Cf * PrecoUnitario_Cf ) ELSE PrecoTotal_cf END ) AS PrecoTotal_cf,
				DataHora_Cf,
				Status_Cf,
				PrecoCad_cf,
				COALESCE ( Prevenda_cf, 0 ) AS Prevenda_cf 
			FROM
				caixa..cupomfiscal 
			WHERE
				Status_cf IN ( 'F', 'N' )
				AND CAST ( DataHora_Cf AS DATE ) BETWEEN @PrimeiroDiaMes 
				AND @ultimoData 
				AND CodEmpresa_cf = @CodEmpresa UNION ALL
			SELECT
				prevenda.codempresa,
				CodPessoa,
				prevenda.NumVendedor,
				CodProduto,
				QuantSol * -1,
				Preco *- 1,
				( QuantSol * Pliquido ) *- 1,
				Data,
				'F',
				PrecoCad,
				PRevenda.NumPrevenda 
			FROM
				DETNEW..PreVenda
				INNER JOIN DETNEW..PreVendaProd ON PreVendaProd.NumPrevenda = PreVenda.NumPrevenda 
				AND PrevendaProd.CodEmpresa = Prevenda.CodEmpresa 
			WHERE
				Status = 'D' 
				AND CAST ( Data AS DATE ) BETWEEN @PrimeiroDiaMes 
				AND @ultimoData 
				AND Prevenda.CodEmpresa = @CodEmpresa 
								
			UNION ALL

			SELECT
				CODEMPRESA_LC,
				CAST (
				CONVERT (
				VARCHAR ( 20 ),
				DECRYPTBYPASSPHRASE ( 'PASSPHRASE_PLACEHOLDER', Col5_Lc )) AS NUMERIC ( 18, 0 )),
				CAST ( CONVERT ( VARCHAR ( 20 ), DECRYPTBYPASSPHRASE ( 'PASSPHRASE_PLACEHOLDER', Col1_Lc )) AS INT ),
				CAST ( CONVERT ( VARCHAR ( 20 ), DECRYPTBYPASSPHRASE ( 'PASSPHRASE_PLACEHOLDER', Col2_Lc )) AS VARCHAR ),
				CAST ( CONVERT ( VARCHAR ( 20 ), DECRYPTBYPASSPHRASE ( 'PASSPHRASE_PLACEHOLDER', Col3_Lc )) AS INT ),
				(
				CAST (
				CONVERT (
				VARCHAR ( 20 ),
				DECRYPTBYPASSPHRASE ( 'PASSPHRASE_PLACEHOLDER', Col4_Lc )) AS NUMERIC ( 18, 2 )) / CAST ( CONVERT ( VARCHAR ( 20 ), DECRYPTBYPASSPHRASE ( 'PASSPHRASE_PLACEHOLDER', Col3_Lc )) AS INT )),
				(
			CASE
								
				WHEN CAST (
				CONVERT (
			VARCHAR ( 20 ),
				DECRYPTBYPASSPHRASE ( 'PASSPHRASE_PLACEHOLDER', Col4_Lc )) AS NUMERIC ( 18, 2 )) = ( CAST ( CONVERT ( VARCHAR ( 20 ), DECRYPTBYPASSPHRASE ( 'PASSPHRASE_PLACEHOLDER', Col3_Lc )) AS INT ) * 0.01 ) THEN
					(
						CAST ( CONVERT ( VARCHAR ( 20 ), DECRYPTBYPASSPHRASE ( 'PASSPHRASE_PLACEHOLDER', Col3_Lc )) AS INT ) * (
							CAST (
								CONVERT (
									VARCHAR ( 20 ),
								DECRYPTBYPASSPHRASE ( 'PASSPHRASE_PLACEHOLDER', Col4_Lc )) AS NUMERIC ( 18, 2 )) / CAST ( CONVERT ( VARCHAR ( 20 ), DECRYPTBYPASSPHRASE ( 'PASSPHRASE_PLACEHOLDER', Col3_Lc )) AS INT ))) ELSE CAST (
						CONVERT (
							VARCHAR ( 20 ),
						DECRYPTBYPASSPHRASE ( 'PASSPHRASE_PLACEHOLDER', Col4_Lc )) AS NUMERIC ( 18, 2 )) 
				END 
				),
				DATAHORA_LC,
				'N' AS STATUS_CF,
				CAST (
					CONVERT (
						VARCHAR ( 20 ),
					DECRYPTBYPASSPHRASE ( 'PASSPHRASE_PLACEHOLDER', Col8_Lc )) AS NUMERIC ( 18, 2 )),
				COALESCE ( CAST ( CONVERT ( VARCHAR ( 20 ), DECRYPTBYPASSPHRASE ( 'PASSPHRASE_PLACEHOLDER', Col7_Lc )) AS NUMERIC ( 18, 0 )), 0 ) 
			FROM
				CAIXA..LOGCAIXA 
			WHERE
				CAST ( DataHora_Lc AS DATE ) BETWEEN @PrimeiroDiaMes 
				AND @ultimoData 
				AND CodEmpresa_Lc = @CodEmpresa
			/* FIM - alimentar tabela temporaria com vendas */


			INSERT INTO @Compras
			SELECT
				prodlinha.CodLinha as CodLinha,
				descricao as descricao,
				SUM(TotalItem) as Total
			FROM
				DETNEW..NfEntradaItens AS nfitens
				INNER JOIN DETNEW..NfEntradaCab AS nfcab ON nfcab.NumNF = nfitens.NumNF AND nfcab.ChaveNFE = nfitens.ChaveNFE and nfcab.NumLanc = nfitens.NumLanc
				INNER JOIN DETNEW..produto ON produto.CodProduto = nfitens.CodProduto
				INNER JOIN DETNEW..prodlinha ON prodlinha.codlinha = produto.codlinha
			WHERE
				CAST ( nfcab.DataEmissao AS DATE ) BETWEEN @PrimeiroDiaMes 
				AND @ultimoData 
				AND nfitens.CodEmpresa LIKE @CodEmpresa 
			GROUP BY prodlinha.CodLinha, descricao

			INSERT INTO @Resultado
			select
				ProdLinha.CodLinha AS CODLINHA,
				ProdLinha.Descricao as DESCRICAO,
				SUM(PrecoTotal_Cf) as PRECOVENDA,
				SUM( ((case when PreVendaProdPrecoAtual.PrecoCusto > 0 then PreVendaProdPrecoAtual.PrecoCusto else ProdPreco.PrecoCusto end) * Quantidade_Cf) ) AS PRECOCUSTO,
				ProdLinhaSoldaren.LimiteCompra as METACOMPRAS,
				compras.Total as COMPRAS,
				SUM( ((case when PreVendaProdPrecoAtual.PrecoCusto > 0 then PreVendaProdPrecoAtual.PrecoCusto else ProdPreco.PrecoCusto end) * Quantidade_Cf) ) - compras.Total as DIFCUSTOXCOMPRA,
				ProdLinhaSoldaren.LimiteCompra - compras.Total AS DIFCOMPRAXMETACOMPRA
			from @Vendas
			LEFT JOIN DETNEW..PreVendaProdPrecoAtual as PreVendaProdPrecoAtual on PreVendaProdPrecoAtual.CodProduto = CodProduto_Cf AND PreVendaProdPrecoAtual.CodEmpresa = @CodEmpresa AND PreVendaProdPrecoAtual.NumPreVenda = PreVenda_Cf
			INNER JOIN DETNEW..ProdPreco as ProdPreco on ProdPreco.CodProduto = CodProduto_Cf AND ProdPreco.CodEmpresa = @CodEmpresa
			INNER JOIN DETNEW..Produto as Produto on Produto.CodProduto = CodProduto_Cf
			INNER JOIN DETNEW..ProdLinha as ProdLinha on ProdLinha.CodLinha = Produto.CodLinha
			LEFT JOIN @Compras as compras on compras.CodLinha = Produto.CodLinha
			INNER JOIN DETNEW..ProdLinhaSoldaren as ProdLinhaSoldaren on ProdLinhaSoldaren.CodLinha = Produto.CodLinha AND ProdLinhaSoldaren.CodEmpresa = @CodEmpresa
			group by ProdLinha.CodLinha, ProdLinha.Descricao, compras.Total, ProdLinhaSoldaren.LimiteCompra
			order by DESCRICAO


			SELECT * FROM @Resultado order by DESCRICAO", CodEmpresa);

            // The last select reads @Resultado, where each sales row is joined to cost, product,
            // line, purchases and limit, then grouped per line. The purchases left join leaves
            // Compras and both difference columns null for a line with no entry invoices. In this
            // method, purchases join invoice items to their headers on NumNF, ChaveNFE and
            // NumLanc.
            List<AnaliseCompra> lstAC = dbf.GetListaObjetos<AnaliseCompra>(DbHelper.CriarComando(strSQL, 120, CommandType.Text));

            return lstAC;
        }




        /// <summary>
        /// Runs the same analysis once for each store in emp and concatenates the results. Rows
        /// therefore come grouped by store, in the order of the list, and are sorted by description
        /// only within each store. An empty list returns an empty list without querying, and a null
        /// list throws when ToArray is called. Each row carries CodEmpresa, which tells the stores
        /// apart when the same line appears for several of them.
        /// </summary>
        public List<AnaliseCompra> getAnaliseCompra(List<EmpresaNf> emp)
        {
            DbHelper dbf = new DbHelper();

            // Collects the rows of every store; each pass appends, so rows from earlier stores are
            // kept.
            List<AnaliseCompra> lstAll = new List<AnaliseCompra>();
            // Loops over a copy, so changes made to emp during the loop do not affect which stores
            // are queried.
            var arr = emp.ToArray();
            foreach (var item in arr)
            {
                // The cash-log part of @Vendas maps the decrypted columns as follows: Col5 to
                // client, Col1 to seller, Col2 to product, Col3 to quantity, Col4 divided by Col3
                // to unit price, Col4 to total (under the same 0.01 rebuild rule), Col8 to
                // PrecoCad and Col7 to pre-sale (0 when null), with the status fixed as N. A
                // decrypted quantity of zero makes the division raise an error. Compared with the
                // single-store batch, @Resultado adds CodEmpresa, and invoice headers join on
                // NumNF and ChaveNFE only.
                string strSQL = string.Format(@"declare @CodEmpresa int = {0}
			declare @PrimeiroDiaMes date = DATEADD(month, DATEDIFF(month, -1, getdate()) - 1, 0)
			declare @ultimoData date = DATEADD(ss, -1, DATEADD(month, DATEDIFF(month, 0, getdate()) + 1, 0))

			SET NOCOUNT ON

			declare @Vendas table( 
				CodEmpresa_cf INT,
				Cliente_cf INT,
				NroVendedor_Cf INT,
				CodProduto_Cf INT,
				Quantidade_Cf INT,
				PrecoUnitario_Cf DECIMAL ( 18, 2 ),
				PrecoTotal_Cf DECIMAL ( 18, 2 ),
				DataHora_Cf datetime,
				Status_Cf NCHAR ( 2 ),
				PrecoCad_cf NUMERIC ( 18, 2 ),
				PreVenda_cf NCHAR ( 20 ) 
			)

			declare @Compras table( 
				CodLinha INT,
				descricao VARCHAR(MAX),
				Total NUMERIC ( 18, 2 )
			)

			declare @Resultado table( 
				CodEmpresa int,
				CodLinha INT,
				Descricao VARCHAR(MAX),
				PrecoVenda NUMERIC ( 18, 2 ),
				PrecoCusto NUMERIC ( 18, 2 ),
				MetaCompras NUMERIC ( 18, 2 ),
				Compras NUMERIC ( 18, 2 ),
				DifCustoCompra NUMERIC ( 18, 2 ),
				DifCompraMeta NUMERIC ( 18, 2 )
			)


			/* INICIO - alimentar tabela temporaria com vendas */
				INSERT INTO @Vendas SELECT
				codempresa_cf,
				Cliente_cf,
				nrovendedor_cf,
				codproduto_cf,
				Quantidade_Cf,
				PrecoUnitario_Cf,
				( CASE WHEN PrecoTotal_cf = ( Quantidade_cf * 0.01 ) THEN ( Quantidade_Cf * PrecoUnitario_Cf ) ELSE PrecoTotal_cf END ) AS PrecoTotal_cf,
				DataHora_Cf,
				Status_Cf,
				PrecoCad_cf,
				COALESCE ( Prevenda_cf, 0 ) AS Prevenda_cf 
			FROM
				caixa..cupomfiscal 
			WHERE
				Status_cf IN ( 'F', 'N' )
				AND CAST ( DataHora_Cf AS DATE ) BETWEEN @PrimeiroDiaMes 
				AND @ultimoData 
				AND CodEmpresa_cf = @CodEmpresa UNION ALL
			SELECT
				prevenda.codempresa,
				CodPessoa,
				prevenda.NumVendedor,
				CodProduto,
				QuantSol * -1,
				Preco *- 1,
				( QuantSol * Pliquido ) *- 1,
				Data,
				'F',
				PrecoCad,
				PRevenda.NumPrevenda 
			FROM
				DETNEW..PreVenda
				INNER JOIN DETNEW..PreVendaProd ON PreVendaProd.NumPrevenda = PreVenda.NumPrevenda 
				AND PrevendaProd.CodEmpresa = Prevenda.CodEmpresa 
			WHERE
				Status = 'D' 
				AND CAST ( Data AS DATE ) BETWEEN @PrimeiroDiaMes 
				AND @ultimoData 
				AND Prevenda.CodEmpresa = @CodEmpresa 
								
			UNION ALL

			SELECT
				CODEMPRESA_LC,
				CAST (
				CONVERT (
				VARCHAR ( 20 ),
				DECRYPTBYPASSPHRASE ( 'PASSPHRASE_PLACEHOLDER', Col5_Lc )) AS NUMERIC ( 18, 0 )),
				CAST ( CONVERT ( VARCHAR ( 20 ), DECRYPTBYPASSPHRASE ( 'PASSPHRASE_PLACEHOLDER', Col1_Lc )) AS INT ),
				CAST ( CONVERT ( VARCHAR ( 20 ), DECRYPTBYPASSPHRASE ( 'PASSPHRASE_PLACEHOLDER', Col2_Lc )) AS VARCHAR ),
				CAST ( CONVERT ( VARCHAR ( 20 ), DECRYPTBYPASSPHRASE ( 'PASSPHRASE_PLACEHOLDER', Col3_Lc )) AS INT ),
				(
				CAST (
				CONVERT (
				VARCHAR ( 20 ),
				DECRYPTBYPASSPHRASE ( 'PASSPHRASE_PLACEHOLDER', Col4_Lc )) AS NUMERIC ( 18, 2 )) / CAST ( CONVERT ( VARCHAR ( 20 ), DECRYPTBYPASSPHRASE ( 'PASSPHRASE_PLACEHOLDER', Col3_Lc )) AS INT )),
				(
			CASE
								
				WHEN CAST (
				CONVERT (
			VARCHAR ( 20 ),
				DECRYPTBYPASSPHRASE ( 'PASSPHRASE_PLACEHOLDER', Col4_Lc )) AS NUMERIC ( 18, 2 )) = ( CAST ( CONVERT ( VARCHAR ( 20 ), DECRYPTBYPASSPHRASE ( 'PASSPHRASE_PLACEHOLDER', Col3_Lc )) AS INT ) * 0.01 ) THEN
					(
						CAST ( CONVERT ( VARCHAR ( 20 ), DECRYPTBYPASSPHRASE ( 'PASSPHRASE_PLACEHOLDER', Col3_Lc )) AS INT ) * (
							CAST (
								CONVERT (
									VARCHAR ( 20 ),
								DECRYPTBYPASSPHRASE ( 'PASSPHRASE_PLACEHOLDER', Col4_Lc )) AS NUMERIC ( 18, 2 )) / CAST ( CONVERT ( VARCHAR ( 20 ), DECRYPTBYPASSPHRASE ( 'PASSPHRASE_PLACEHOLDER', Col3_Lc )) AS INT ))) ELSE CAST (
						CONVERT (
							VARCHAR ( 20 ),
						DECRYPTBYPASSPHRASE ( 'PASSPHRASE_PLACEHOLDER', Col4_Lc )) AS NUMERIC ( 18, 2 )) 
				END 
				),
				DATAHORA_LC,
				'N' AS STATUS_CF,
				CAST (
					CONVERT (
						VARCHAR ( 20 ),
					DECRYPTBYPASSPHRASE ( 'PASSPHRASE_PLACEHOLDER', Col8_Lc )) AS NUMERIC ( 18, 2 )),
				COALESCE ( CAST ( CONVERT ( VARCHAR ( 20 ), DECRYPTBYPASSPHRASE ( 'PASSPHRASE_PLACEHOLDER', Col7_Lc )) AS NUMERIC ( 18, 0 )), 0 ) 
			FROM
				CAIXA..LOGCAIXA 
			WHERE
				CAST ( DataHora_Lc AS DATE ) BETWEEN @PrimeiroDiaMes 
				AND @ultimoData 
				AND CodEmpresa_Lc = @CodEmpresa
			/* FIM - alimentar tabela temporaria com vendas */


			INSERT INTO @Compras
			SELECT
				prodlinha.CodLinha as CodLinha,
				descricao as descricao,
				SUM(TotalItem) as Total
			FROM
				DETNEW..NfEntradaItens AS nfitens
				INNER JOIN DETNEW..NfEntradaCab AS nfcab ON nfcab.NumNF = nfitens.NumNF AND nfcab.ChaveNFE = nfitens.ChaveNFE
				INNER JOIN DETNEW..produto ON produto.CodProduto = nfitens.CodProduto
				INNER JOIN DETNEW..prodlinha ON prodlinha.codlinha = produto.codlinha
			WHERE
				CAST ( nfcab.DataEmissao AS DATE ) BETWEEN @PrimeiroDiaMes 
				AND @ultimoData 
				AND nfitens.CodEmpresa LIKE @CodEmpresa 
			GROUP BY prodlinha.CodLinha, descricao

			INSERT INTO @Resultado
			select
				ProdPreco.CodEmpresa,
				ProdLinha.CodLinha AS CODLINHA,
				ProdLinha.Descricao as DESCRICAO,
				SUM(PrecoTotal_Cf) as PRECOVENDA,
				SUM( ((case when PreVendaProdPrecoAtual.PrecoCusto > 0 then PreVendaProdPrecoAtual.PrecoCusto else ProdPreco.PrecoCusto end) * Quantidade_Cf) ) AS PRECOCUSTO,
				ProdLinhaSoldaren.LimiteCompra as METACOMPRAS,
				compras.Total as COMPRAS,
				SUM( ((case when PreVendaProdPrecoAtual.PrecoCusto > 0 then PreVendaProdPrecoAtual.PrecoCusto else ProdPreco.PrecoCusto end) * Quantidade_Cf) ) - compras.Total as DIFCUSTOXCOMPRA,
				ProdLinhaSoldaren.LimiteCompra - compras.Total AS DIFCOMPRAXMETACOMPRA
			from @Vendas
			LEFT JOIN DETNEW..PreVendaProdPrecoAtual as PreVendaProdPrecoAtual on PreVendaProdPrecoAtual.CodProduto = CodProduto_Cf AND PreVendaProdPrecoAtual.CodEmpresa = @CodEmpresa AND PreVendaProdPrecoAtual.NumPreVenda = PreVenda_Cf
			INNER JOIN DETNEW..ProdPreco as ProdPreco on ProdPreco.CodProduto = CodProduto_Cf AND ProdPreco.CodEmpresa = @CodEmpresa
			INNER JOIN DETNEW..Produto as Produto on Produto.CodProduto = CodProduto_Cf
			INNER JOIN DETNEW..ProdLinha as ProdLinha on ProdLinha.CodLinha = Produto.CodLinha
			LEFT JOIN @Compras as compras on compras.CodLinha = Produto.CodLinha
			INNER JOIN DETNEW..ProdLinhaSoldaren as ProdLinhaSoldaren on ProdLinhaSoldaren.CodLinha = Produto.CodLinha AND ProdLinhaSoldaren.CodEmpresa = @CodEmpresa
			group by ProdLinha.CodLinha, ProdLinha.Descricao, compras.Total, ProdLinhaSoldaren.LimiteCompra,ProdPreco.CodEmpresa
			order by DESCRICAO


			SELECT * FROM @Resultado order by DESCRICAO", item.CodEmpresa);

                // Makes one database round trip per store. An exception for any store ends the
                // loop, and the rows already gathered are not returned, because lstAll is returned
                // only after the loop.
                lstAll.AddRange(dbf.GetListaObjetos<AnaliseCompra>(DbHelper.CriarComando(strSQL, 120, CommandType.Text)));
            }


            return lstAll;
        }



        /// <summary>
        /// Returns the monthly analysis for store CodEmpresa collapsed into a single AnaliseCompra,
        /// holding sums across all lines plus the CMV percentage; CodLinha and Descricao are not
        /// selected.
        /// </summary>
        public List<AnaliseCompra> getAnaliseCompraTotal(int CodEmpresa)
        {
            DbHelper dbf = new DbHelper();
            // The final select has no GROUP BY, so it returns exactly one row. SUM ignores nulls,
            // which means sum(Compras) skips lines with no purchases while sum(MetaCompras) still
            // counts their limits. For example, limits of 5000 and 3000 with purchases of 4000 and
            // null give a DifCompraMeta of 8000 - 4000 = 4000, not the 1000 that summing the
            // line-level differences would give. CMV divides summed cost by summed sales, so zero
            // total sales raise a divide-by-zero error, and with no lines every sum is null.
            string strSQL = string.Format(@"declare @CodEmpresa int = {0}
			declare @PrimeiroDiaMes date = DATEADD(month, DATEDIFF(month, -1, getdate()) - 1, 0)
			declare @ultimoData date = DATEADD(ss, -1, DATEADD(month, DATEDIFF(month, 0, getdate()) + 1, 0))

			SET NOCOUNT ON

			declare @Vendas table( 
				CodEmpresa_cf INT,
				Cliente_cf INT,
				NroVendedor_Cf INT,
				CodProduto_Cf INT,
				Quantidade_Cf INT,
				PrecoUnitario_Cf DECIMAL ( 18, 2 ),
				PrecoTotal_Cf DECIMAL ( 18, 2 ),
				DataHora_Cf datetime,
				Status_Cf NCHAR ( 2 ),
				PrecoCad_cf NUMERIC ( 18, 2 ),
				PreVenda_cf NCHAR ( 20 ) 
			)

			declare @Compras table( 
				CodLinha INT,
				descricao VARCHAR(MAX),
				Total NUMERIC ( 18, 2 )
			)

			declare @Resultado table( 
				CodLinha INT,
				Descricao VARCHAR(MAX),
				PrecoVenda NUMERIC ( 18, 2 ),
				PrecoCusto NUMERIC ( 18, 2 ),
				MetaCompras NUMERIC ( 18, 2 ),
				Compras NUMERIC ( 18, 2 ),
				DifCustoCompra NUMERIC ( 18, 2 ),
				DifCompraMeta NUMERIC ( 18, 2 )
			)


			/* INICIO - alimentar tabela temporaria com vendas */
				INSERT INTO @Vendas SELECT
				codempresa_cf,
				Cliente_cf,
				nrovendedor_cf,
				codproduto_cf,
				Quantidade_Cf,
				PrecoUnitario_Cf,
				( CASE WHEN PrecoTotal_cf = ( Quantidade_cf * 0.01 ) THEN ( Quantidade_Cf * PrecoUnitario_Cf ) ELSE PrecoTotal_cf END ) AS PrecoTotal_cf,
				DataHora_Cf,
				Status_Cf,
				PrecoCad_cf,
				COALESCE ( Prevenda_cf, 0 ) AS Prevenda_cf 
			FROM
				caixa..cupomfiscal 
			WHERE
				Status_cf IN ( 'F', 'N' )
				AND CAST ( DataHora_Cf AS DATE ) BETWEEN @PrimeiroDiaMes 
				AND @ultimoData 
				AND CodEmpresa_cf = @CodEmpresa UNION ALL
			SELECT
				prevenda.codempresa,
				CodPessoa,
				prevenda.NumVendedor,
				CodProduto,
				QuantSol * -1,
				Preco *- 1,
				( QuantSol * Pliquido ) *- 1,
				Data,
				'F',
				PrecoCad,
				PRevenda.NumPrevenda 
			FROM
				DETNEW..PreVenda
				INNER JOIN DETNEW..PreVendaProd ON PreVendaProd.NumPrevenda = PreVenda.NumPrevenda 
				AND PrevendaProd.CodEmpresa = Prevenda.CodEmpresa 
			WHERE
				Status = 'D' 
				AND CAST ( Data AS DATE ) BETWEEN @PrimeiroDiaMes 
				AND @ultimoData 
				AND Prevenda.CodEmpresa = @CodEmpresa 
								
			UNION ALL

			SELECT
				CODEMPRESA_LC,
				CAST (
				CONVERT (
				VARCHAR ( 20 ),
				DECRYPTBYPASSPHRASE ( 'PASSPHRASE_PLACEHOLDER', Col5_Lc )) AS NUMERIC ( 18, 0 )),
				CAST ( CONVERT ( VARCHAR ( 20 ), DECRYPTBYPASSPHRASE ( 'PASSPHRASE_PLACEHOLDER', Col1_Lc )) AS INT ),
				CAST ( CONVERT ( VARCHAR ( 20 ), DECRYPTBYPASSPHRASE ( 'PASSPHRASE_PLACEHOLDER', Col2_Lc )) AS VARCHAR ),
				CAST ( CONVERT ( VARCHAR ( 20 ), DECRYPTBYPASSPHRASE ( 'PASSPHRASE_PLACEHOLDER', Col3_Lc )) AS INT ),
				(
				CAST (
				CONVERT (
				VARCHAR ( 20 ),
				DECRYPTBYPASSPHRASE ( 'PASSPHRASE_PLACEHOLDER', Col4_Lc )) AS NUMERIC ( 18, 2 )) / CAST ( CONVERT ( VARCHAR ( 20 ), DECRYPTBYPASSPHRASE ( 'PASSPHRASE_PLACEHOLDER', Col3_Lc )) AS INT )),
				(
			CASE
								
				WHEN CAST (
				CONVERT (
			VARCHAR ( 20 ),
				DECRYPTBYPASSPHRASE ( 'PASSPHRASE_PLACEHOLDER', Col4_Lc )) AS NUMERIC ( 18, 2 )) = ( CAST ( CONVERT ( VARCHAR ( 20 ), DECRYPTBYPASSPHRASE ( 'PASSPHRASE_PLACEHOLDER', Col3_Lc )) AS INT ) * 0.01 ) THEN
					(
						CAST ( CONVERT ( VARCHAR ( 20 ), DECRYPTBYPASSPHRASE ( 'PASSPHRASE_PLACEHOLDER', Col3_Lc )) AS INT ) * (
							CAST (
								CONVERT (
									VARCHAR ( 20 ),
								DECRYPTBYPASSPHRASE ( 'PASSPHRASE_PLACEHOLDER', Col4_Lc )) AS NUMERIC ( 18, 2 )) / CAST ( CONVERT ( VARCHAR ( 20 ), DECRYPTBYPASSPHRASE ( 'PASSPHRASE_PLACEHOLDER', Col3_Lc )) AS INT ))) ELSE CAST (
						CONVERT (
							VARCHAR ( 20 ),
						DECRYPTBYPASSPHRASE ( 'PASSPHRASE_PLACEHOLDER', Col4_Lc )) AS NUMERIC ( 18, 2 )) 
				END 
				),
				DATAHORA_LC,
				'N' AS STATUS_CF,
				CAST (
					CONVERT (
						VARCHAR ( 20 ),
					DECRYPTBYPASSPHRASE ( 'PASSPHRASE_PLACEHOLDER', Col8_Lc )) AS NUMERIC ( 18, 2 )),
				COALESCE ( CAST ( CONVERT ( VARCHAR ( 20 ), DECRYPTBYPASSPHRASE ( 'PASSPHRASE_PLACEHOLDER', Col7_Lc )) AS NUMERIC ( 18, 0 )), 0 ) 
			FROM
				CAIXA..LOGCAIXA 
			WHERE
				CAST ( DataHora_Lc AS DATE ) BETWEEN @PrimeiroDiaMes 
				AND @ultimoData 
				AND CodEmpresa_Lc = @CodEmpresa
			/* FIM - alimentar tabela temporaria com vendas */


			INSERT INTO @Compras
			SELECT
				prodlinha.CodLinha as CodLinha,
				descricao as descricao,
				SUM(TotalItem) as Total
			FROM
				DETNEW..NfEntradaItens AS nfitens
				INNER JOIN DETNEW..NfEntradaCab AS nfcab ON nfcab.NumNF = nfitens.NumNF AND nfcab.ChaveNFE = nfitens.ChaveNFE
				INNER JOIN DETNEW..produto ON produto.CodProduto = nfitens.CodProduto
				INNER JOIN DETNEW..prodlinha ON prodlinha.codlinha = produto.codlinha
			WHERE
				CAST ( nfcab.DataEmissao AS DATE ) BETWEEN @PrimeiroDiaMes 
				AND @ultimoData 
				AND nfitens.CodEmpresa LIKE @CodEmpresa 
			GROUP BY prodlinha.CodLinha, descricao

			INSERT INTO @Resultado
			select
				ProdLinha.CodLinha AS CODLINHA,
				ProdLinha.Descricao as DESCRICAO,
				SUM(PrecoTotal_Cf) as PRECOVENDA,
				SUM( ((case when PreVendaProdPrecoAtual.PrecoCusto > 0 then PreVendaProdPrecoAtual.PrecoCusto else ProdPreco.PrecoCusto end) * Quantidade_Cf) ) AS PRECOCUSTO,
				ProdLinhaSoldaren.LimiteCompra as METACOMPRAS,
				compras.Total as COMPRAS,
				SUM( ((case when PreVendaProdPrecoAtual.PrecoCusto > 0 then PreVendaProdPrecoAtual.PrecoCusto else ProdPreco.PrecoCusto end) * Quantidade_Cf) ) - compras.Total as DIFCUSTOXCOMPRA,
				ProdLinhaSoldaren.LimiteCompra - compras.Total AS DIFCOMPRAXMETACOMPRA
			from @Vendas
			LEFT JOIN DETNEW..PreVendaProdPrecoAtual as PreVendaProdPrecoAtual on PreVendaProdPrecoAtual.CodProduto = CodProduto_Cf AND PreVendaProdPrecoAtual.CodEmpresa = @CodEmpresa AND PreVendaProdPrecoAtual.NumPreVenda = PreVenda_Cf
			INNER JOIN DETNEW..ProdPreco as ProdPreco on ProdPreco.CodProduto = CodProduto_Cf AND ProdPreco.CodEmpresa = @CodEmpresa
			INNER JOIN DETNEW..Produto as Produto on Produto.CodProduto = CodProduto_Cf
			INNER JOIN DETNEW..ProdLinha as ProdLinha on ProdLinha.CodLinha = Produto.CodLinha
			LEFT JOIN @Compras as compras on compras.CodLinha = Produto.CodLinha
			INNER JOIN DETNEW..ProdLinhaSoldaren as ProdLinhaSoldaren on ProdLinhaSoldaren.CodLinha = Produto.CodLinha AND ProdLinhaSoldaren.CodEmpresa = @CodEmpresa
			group by ProdLinha.CodLinha, ProdLinha.Descricao, compras.Total, ProdLinhaSoldaren.LimiteCompra
			order by DESCRICAO


			SELECT sum(PrecoVenda) as PrecoVenda,
			sum(PrecoCusto) as PrecoCusto,
			cast( ( sum(PrecoCusto) / sum(PrecoVenda) ) * 100  as NUMERIC ( 18, 2 ) ) as CMV,
			sum(Compras) as Compras,
			sum(DifCustoCompra) as DifCustoCompra,
			sum(MetaCompras) as MetaCompras,
			sum(MetaCompras) - sum(Compras) as DifCompraMeta
			FROM @Resultado", CodEmpresa);

            // The list holds the single totals row.
            List<AnaliseCompra> lstAC = dbf.GetListaObjetos<AnaliseCompra>(DbHelper.CriarComando(strSQL, 120, CommandType.Text));

            return lstAC;
        }
        #endregion
    }
}
