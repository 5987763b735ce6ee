/*
 * Builds a store indicator report for one company code and date range by running one SQL Server
 * batch and turning its three result sets into labelled text entries. The first part of the batch
 * fills temporary tables with sales, deliveries, stock and per-line sales, then returns a summary
 * row. The second part pivots the per-line table into one sales row and one SKU-count row.
 * ConsultaInformacoes reads these tables in that order and appends entries to its out list, each
 * with a running number from 1 to 25 in Valor2.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using DalviZa.Db;
using EvveTia.Classes.Config;

namespace EvveTia.Classes.Geral
{
    /// <summary>
    /// Properties are named after columns of the summary and per-line results, while
    /// ConsultaInformacoes formats each value straight from the DataRow into a String2D entry.
    /// </summary>
    public class PAI
    {
        public int CodEmpresa { get; set; }
        public string RazaoSocial { get; set; }
        /// <summary>
        /// In the query, Atendido counts distinct coupon numbers per seller group, and return
        /// groups count as 0; the summary adds these over all sellers of the store.
        /// </summary>
        public long Atendido { get; set; }
        public long QuantidadeProduto { get; set; }
        public decimal TotalVenda { get; set; }
        public decimal ValorTicketMedio { get; set; }
        public int Colabores { get; set; }
        public long QuantidadeEntrega { get; set; }
        public decimal TotalEntrega { get; set; }
        public long QtdSkuTotal { get; set; }
        /// <summary>
        /// The query computes PMC as PrecoMaximo times quantity, summed over sold rows; return rows
        /// carry negative quantity, so they lower the total.
        /// </summary>
        public decimal PMC { get; set; }
        /// <summary>
        /// The query derives Desconto as PMC minus TotalVenda; for example a PMC of 1200.00 and
        /// sales of 1000.00 give 200.00.
        /// </summary>
        public decimal Desconto { get; set; }
        /// <summary>
        /// Stock totals are quantity times cost price, and quantity times sale price, summed over
        /// ProdEstoque rows that have a ProdPreco row for the same product and store.
        /// </summary>
        public decimal TotalCusto { get; set; }
        public decimal TotalPrecoVenda { get; set; }
        public string Tipo { get; set; }
        /// <summary>
        /// Per-line values in #TempLinha: total sales and the summed distinct-product counts of
        /// every line description that maps to the same group.
        /// </summary>
        public long SkuLinha { get; set; }
        public decimal VendaPorLinha { get; set; }

        /// <summary>
        /// Key/value pair whose text defaults apply to any instance whose properties are not set.
        /// </summary>
        public class informacaoGrid
        {
            /// <summary>
            /// Valor is text, not a number, and uses a comma as decimal separator, as in "253,36".
            /// </summary>
            public string Chave { get; set; }= "valor venda mes";

            public string Valor { get; set; }= "253,36";

            /// <summary>
            /// Sends two SELECT statements in one command, then returns a list of three fixed
            /// entries built in code.
            /// </summary>
            private List<informacaoGrid> @get()
            {
                var ds = new DalviZa.Db.DbHelper().GetDataSet(DbHelper.CriarComando(
                    "select * from detnew..produto; " +
                    "select * from prodpreco", 
                    120, 
                    System.Data.CommandType.Text), false);               

                // Tables come back in statement order, so index 0 is the first SELECT's rows and
                // index 1 the second's.
                var produto= ds.Tables[0];
                var produtoPreco = ds.Tables[1];

                
                // The values are literal strings and do not depend on the tables loaded above.
                return new List<informacaoGrid>()
                {
                    new informacaoGrid()
                    {
                        Chave= "Retirada de Lucro pelo Proprietário", Valor= "2521000,15"
                    },
                    new informacaoGrid()
                    {
                        Chave= "Pagamento de Empréstimos / Financiamento", Valor= "6"
                    },
                    new informacaoGrid()
                    {
                        Chave= "Loja venda controlados?", Valor ="NÂO"
                    }
                };
            }

        }


        /// <summary>
        /// Appends the report entries to list, which is always a new list. Dates are passed as
        /// whole days: sales are compared by their date part, so dataFinal includes that whole day.
        /// codEmpresa is inserted as an integer literal into the SQL text.
        /// </summary>
        public static List<PAI> ConsultaInformacoes(int codEmpresa, DateTime dataInicial, DateTime dataFinal, out List<String2D> list)
        {
            // The same helper runs the single combined command below.
            var dbHelper = new DbHelper();

            // Dates are written as yyyyMMdd, which SQL Server reads the same whatever its
            // language. The #VendasTmp rows merge three
            // sources: fiscal coupons, returns from PreVenda as negative quantity and value, and
            // LOGCAIXA rows. A PrecoTotal equal to quantity times 0.01 is replaced by quantity
            // times unit price; for example 3 units recorded as 0.03 become 3 x unit price.
            // ValorTicketMedio divides by sum(Atendido), which the final HAVING keeps nonzero for
            // the returned row. #VendasEntrega is left-joined, so a store with no deliveries in the
            // period shows 0 deliveries; #TempEstoque is inner-joined, so a store with no stock rows
            // returns no totals row.
            var query = $@" 
declare @CodEmpresa int = {codEmpresa}
declare @DataInicial date = '{dataInicial.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture)}'
declare @DataFinal date = '{dataFinal.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture)}'



declare @TotalSkus int = 0


IF OBJECT_ID('TempDB.dbo.#VendasTmp') IS NOT NULL

drop table #VendasTmp


IF OBJECT_ID('TempDB.dbo.#VendasEntrega') IS NOT NULL

drop table #VendasEntrega

IF OBJECT_ID('TempDB.dbo.#TempEstoque') IS NOT NULL

drop table #TempEstoque

IF OBJECT_ID('TempDB.dbo.#TempLinha') IS NOT NULL

drop table #TempLinha



create table #VendasTmp (CodEmpresa int, Cliente int, CodVendedor int, Cupom int, Tipo varchar(15), CodProduto int, Quantidade int, PrecoTotal numeric(18,2), DataHora DateTime, Status varchar) 

create nonclustered index idx_VendasTmp on #VendasTmp (CodEmpresa asc, Cupom, Codproduto asc) include(Quantidade) 


create table #VendasEntrega (CodEmpresa int,  QuantidadeEntrega bigint, TotalEntrega numeric(18,2))

create table #TempEstoque (CodEmpresa int,  Estoque bigint, TotalCusto numeric(18,2), TotalPrecoVenda numeric(18,2) )

create table #TempLinha (CodEmpresa int,  Linha varchar(200), TotalLinha numeric(18,2), SkuLinha bigint )




INSERT INTO #VendasTmp 


SELECT codempresa_cf,
	   cupomfiscal.Cliente_cf,
	   nrovendedor_cf,       
	   NroCupom_cf,       
	   'Venda' as Tipo,       
	   codproduto_cf,       
	   Quantidade_Cf,       
	   (CASE WHEN PrecoTotal_cf = (Quantidade_cf * 0.01) THEN(Quantidade_Cf * PrecoUnitario_Cf) ELSE PrecoTotal_cf END) AS PrecoTotal_cf,       
	   DataHora_Cf,       
	   Status_Cf
	   
FROM caixa..cupomfiscal 

WHERE Status_cf IN('F', 'N') AND cast(DataHora_Cf as date) BETWEEN @DataInicial AND @DataFinal and cupomfiscal.CodEmpresa_cf in ( @CodEmpresa)

UNION ALL 

SELECT prevenda.codempresa,       
	   PreVenda.CodPessoa,       
	   prevenda.NumVendedor,       
	   prevenda.numprevenda,       
	   'Devolucao' as Tipo,       
	   CodProduto,       
	   QuantSol * -1,       
	   (QuantSol * PLiquido) * -1,       
	   Data,       
	   'F' 
	   
FROM DETNEW..PreVenda 
INNER JOIN DETNEW..PreVendaProd ON PreVendaProd.NumPrevenda = PreVenda.NumPrevenda AND PrevendaProd.CodEmpresa = Prevenda.CodEmpresa 

WHERE Status = 'D' AND cast(Data as date) BETWEEN @DataInicial AND @DataFinal and PreVenda.CodEmpresa in ( @CodEmpresa ) 

UNION ALL 

SELECT CODEMPRESA_LC,       
	   CAST(CONVERT(VARCHAR(20), DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER', Col5_Lc)) AS NUMERIC(18, 0)),       
	   CAST(CONVERT(VARCHAR(20), DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER', Col1_Lc)) AS INT),       
	   NUMERO_LC,       
	   'Venda' as Tipo,       
	   CAST(CONVERT(VARCHAR(20), DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER', Col2_Lc)) AS VARCHAR),       
	   CAST(CONVERT(VARCHAR(20), DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER', Col3_Lc)) AS INT),       
	   (CASE WHEN CAST(CONVERT(VARCHAR(20), DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER', Col4_Lc)) AS NUMERIC(18, 2)) = (CAST(CONVERT(VARCHAR(20), DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER', Col3_Lc)) AS INT) * 0.01) THEN(CAST(CONVERT(VARCHAR(20), DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER', Col3_Lc)) AS INT) * (CAST(CONVERT(VARCHAR(20), DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER', Col4_Lc)) AS NUMERIC(18, 2)) / CAST(CONVERT(VARCHAR(20), DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER', Col3_Lc)) AS INT))) ELSE CAST(CONVERT(VARCHAR(20), DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER', Col4_Lc)) AS NUMERIC(18, 2)) END),       
	   DATAHORA_LC,       
	   'N' AS STATUS_CF 
	   
FROM CAIXA..LOGCAIXA 

WHERE cast(DataHora_Lc as date) BETWEEN @DataInicial AND @DataFinal and CodEmpresa_Lc in ( @CodEmpresa )

---------------------------------Entregas-------------------------------------------------------------------------------------------------------


insert into #VendasEntrega


--select distinct cf.CodEmpresa,
--           EmpresaNf.RazaoSocial,
--           --cf.Entregador, 
--           cf.cupom,
--           count(distinct cf.Cupom) as QuantidadeEntrega,
--           sum(cf.ValorTotal) as ValorTotalEntregas



select CodEmpresa,
	   sum(QuantidadeEntrega) as QuantidadeEntrega,
	   sum(ValorTotalEntregas) as ValorTotalEntregas
	   
from (
select distinct tmp.CodEmpresa,
	   count(distinct tmp.Cupom) as QuantidadeEntrega,
	   sum(tmp.PrecoTotal) as ValorTotalEntregas
	    
from #VendasTmp tmp
inner join caixa..entregas on entregas.CodEmpresa_ent = tmp.CodEmpresa and NumCupom_ent = tmp.Cupom

group by CodEmpresa

) as Resultado

group by CodEmpresa

--------------------------------------Estoque-----------------------------------------------------------------------------------------------------------


insert into #TempEstoque


select ProdEstoque.CodEmpresa,
	   sum(Quantidade) as Estoque,
	   sum(Quantidade * PrecoCusto) as TotalCusto,
	   sum(Quantidade * PrecoVenda) as TotalPrecoVenda

	    
from detnew..ProdEstoque
inner join detnew..ProdPreco on ProdPreco.CodProduto = ProdEstoque.CodProduto and ProdPreco.CodEmpresa = ProdEstoque.CodEmpresa

where ProdEstoque.CodEmpresa in ( @CodEmpresa )

group by ProdEstoque.CodEmpresa

------------------------------------Venda por Grupo-------------------------------------------------------------------------------------------------------------

insert into #TempLinha

select CodEmpresa,
	   Tipo,
	   sum(VendaPorLinha) as VendaPorLinha,
	   sum(SkuLinha) as SkuLinha

from (
select CodEmpresa,
	   (CASE WHEN Descricao like '%GEN%' THEN 'MEDICAMENTOS GENERICO' WHEN Descricao like '%SIM%' THEN 'MEDICAMENTOS SIMILARES' WHEN Descricao like '%REF%' THEN 'MEDICAMENTOS PROPAGADOS' WHEN Descricao Like '%ETICO%' THEN  'MEDICAMENTOS PROPAGADOS' WHEN Descricao LIKE '%PERF%' THEN 'PERFUMARIA' ELSE 'OUTROS PRODUTOS' END) as Tipo,
	   (VendaTotal) as VendaPorLinha,
	   (SkuPorGrupo) as SkuLinha
 
from (

select tmp.CodEmpresa,
	   coalesce(ProdLinha.Descricao, 'SEM LINHA') as Descricao,
	   sum(tmp.PrecoTotal) as VendaTotal,
	    count(distinct tmp.CodProduto) as SkuPorGrupo
	    
from #VendasTmp tmp
inner join detnew..Produto on Produto.CodProduto = tmp.CodProduto
left join detnew..ProdLinha on ProdLinha.CodLinha = Produto.CodLinha

where tmp.CodEmpresa in ( @CodEmpresa )

group by ProdLinha.Descricao,
	     tmp.CodEmpresa
) as Resultado 

) as Tot

group by CodEmpresa,
	     Tipo

----------------------------------------------------------------------------------------------------------------------------------------------------------------

set @TotalSkus = (select count(distinct CodProduto) from #VendasTmp)
declare @TotalColaborador int = (select count(distinct CodVendedor) from #VendasTmp having SUM(PrecoTotal) <> 0  and sum(Quantidade) <> 0)
----------------------------------------------------------------------------------------------------------------------------------------------------------------


SELECT Res.CodEmpresa,        
	   RazaoSocial,    
	   SUM(Atendido) as Atendido,        
	   sum(QuantidadeProduto) as QuantidadeProduto,        
	   sum(TotalVenda) as TotalVenda,        
	   cast(sum(TotalVenda) / sum(Atendido) as numeric(18, 2)) as ValorTicketMedio,
	   @TotalColaborador as Colaboradores,
	   (ve.QuantidadeEntrega) as QuantidadeEntrega,
	   (ve.TotalEntrega) as TotalEntrega,
	   @TotalSkus as QtdSkuTotal,
	   sum(PMC) as PMC,
	   sum(PMC) - sum(TotalVenda) as Desconto,
	   te.TotalCusto,
	   te.TotalPrecoVenda as TotalPrecoVenda
	   


	   FROM (        
			   SELECT CF.CodEmpresa,               
					  RazaoSocial,                             
					  NomeVendedor,               
					  case when Tipo <> 'Devolucao' then count(distinct Cupom)  else 0 end as Atendido,               
					  sum(Quantidade) as QuantidadeProduto,               
					  sum(PrecoTotal) AS TotalVenda,
					  count(cf.CodVendedor) as CodVendedor,
					  count(distinct cf.CodProduto) as QtdSkuTotal,
					  sum(PrecoMaximo * cf.Quantidade) as PMC     
					  
					  FROM #VendasTmp as Cf        
					  INNER JOIN DETNEW..Produto ON Produto.CodProduto = cf.CodProduto        
					  INNER JOIN DETNEW..EmpresaNf ON EmpresaNf.CodEmpresa = CF.CodEmpresa        
					  LEFT JOIN DETNEW..Vendedor on Vendedor.codVendedor = cf.CodVendedor and Vendedor.CodEmpresa = Cf.CodEmpresa 
					  inner join detnew..ProdPreco on ProdPreco.CodProduto = cf.CodProduto and ProdPreco.CodEmpresa = cf.CodEmpresa

					  WHERE Cf.Codempresa = @CodEmpresa       
					  
					  GROUP BY CF.CodEmpresa,                 
						       RazaoSocial,                 
							   NomeVendedor,                 
							   Tipo 
							   ) as Res


left join #VendasEntrega ve on ve.CodEmpresa = Res.CodEmpresa
inner join #TempEstoque te on te.CodEmpresa = Res.CodEmpresa
							   

group by Res.CodEmpresa,
	     RazaoSocial,
		 ve.QuantidadeEntrega,
		 ve.TotalEntrega,
		 te.TotalCusto,
		 te.TotalPrecoVenda
				
having SUM(res.TotalVenda) <> 0 and sum(Atendido) <> 0 and sum(QuantidadeProduto) <> 0 
				
								
--DROP TABLE #VendasTmp 
--DROP TABLE #VendasEntrega
--DROP TABLE #TempEstoque



";

            // Must run in the same batch as the main query so #TempLinha still exists. Column
            // names are built from whatever lines have sales, so a line with no sales in the
            // period is not a column. If #TempLinha is empty, the pivot gets the one column
            // OUTROS PRODUTOS, which then holds no value.
            var queryLinha = $@" DECLARE 
    @columns NVARCHAR(MAX) = '', 
    @sql     NVARCHAR(MAX) = '';



SELECT 
    @columns+=QUOTENAME(Linha) + ','
FROM 
    #TempLinha
ORDER BY 
    Linha;


IF @columns = '' SET @columns = QUOTENAME('OUTROS PRODUTOS') ELSE SET @columns = LEFT(@columns, LEN(@columns) - 1);


set @sql = ' select * from ( select Linha, TotalLinha from #TempLinha ) as r pivot(sum(TotalLinha) for Linha in ('+ @columns +')) as pivo; select * from ( select Linha, SkuLinha from #TempLinha ) as r pivot(sum(SkuLinha) for Linha in ('+ @columns +')) as pivo ';

EXECUTE sp_executesql @sql;


 ";


            // Created here and returned at the end of the method.
            var informacao = new List<PAI>();

            // The two SQL strings are joined with ";" into one command, so the temp tables made by
            // the first part are still there for the pivot; sp_executesql runs in a nested scope
            // that can see them. The IF OBJECT_ID drops at the top let the batch run again on a
            // session where the tables still exist.
            var ds = dbHelper.GetDataSet(DbHelper.CriarComando(query + ";" + queryLinha, 120, System.Data.CommandType.Text), false);



            // Only the final SELECT of the first part returns rows; the drops, creates, inserts
            // and variable assignments return no result set. When the HAVING filters the store
            // out, this table is empty and no INDICADORES block is added.
            var colunasGerais = ds.Tables[0];
            // First pivot result: one row, with one column per line group label found in
            // #TempLinha.
            var colunasTipoVenda = ds.Tables[1];
            // Second pivot result: the same columns, holding SKU counts instead of sales.
            var colunaSkusPorTipo = ds.Tables[2];

            

            // Entries are added in display order; Valor2 goes up by one with each entry, so the
            // caller can rely on 1 to 25 matching the sequence below.
            list = new List<String2D>();


            var outro = new List<String2D>();

            // 1ª query
            foreach (System.Data.DataRow row in colunasGerais.Rows)
            {
                // Header entry with an empty Chave; the label text sits in Valor1.
                list.Add(new String2D()
                {
                    Chave = "",
                    Valor1 = $"INDICADORES",
                    Valor2 = 1
                });

                // CodEmpresa and RazaoSocial are written with plain ToString, with no number
                // format.
                list.Add(new String2D()
                {
                    Chave = "CodEmpresa: ",
                    Valor1 = row["CodEmpresa"].ToString(),
                    Valor2 = 2
                });

                list.Add(new String2D()
                {
                    Chave = "Razão Social: ",
                    Valor1 = row["RazaoSocial"].ToString(),
                    Valor2 = 3
                });

                // N0 formats with thousands separators and no decimals using the current culture,
                // for example 12345 becomes "12.345" under pt-BR.
                list.Add(new String2D()
                {
                    Chave = "Nº Clientes: ",
                    Valor1 = row["Atendido"].ToInt64().ToString("N0"),
                    Valor2 = 4
                });

                list.Add(new String2D()
                {
                    Chave = "Unidades Vendidas: ",
                    Valor1 = row["QuantidadeProduto"].ToInt64().ToString("N0"),
                    Valor2 = 5
                });

                // Colaboradores is the count of distinct seller codes over the whole #VendasTmp
                // table, including sellers that only appear on return rows; it is written
                // unformatted.
                list.Add(new String2D()
                {
                    Chave = "Colaboradores: ",
                    Valor1 = row["Colaboradores"].ToString(),
                    Valor2 = 6
                });

                // C2 uses the current culture's currency symbol with two decimals, for example
                // 1234.5 shows as "R$ 1.234,50" under pt-BR.
                list.Add(new String2D()
                {
                    Chave = "Faturamento Total: ",
                    Valor1 = row["TotalVenda"].ToDouble().ToString("C2"),
                    Valor2 = 7
                });

                // Both stock values come from #TempEstoque and cover current stock, not the date
                // range.
                list.Add(new String2D()
                {
                    Chave = "Total Estoque Preço Custo: ",
                    Valor1 = row["TotalCusto"].ToDouble().ToString("C2"),
                    Valor2 = 8
                });

                list.Add(new String2D()
                {
                    Chave = "Total Estoque Preço Venda: ",
                    Valor1 = row["TotalPrecoVenda"].ToDouble().ToString("C2"),
                    Valor2 = 9
                });

                // Delivery rows are matched on store and number, so any #VendasTmp row whose
                // number appears in the entregas table counts, whatever its source.
                list.Add(new String2D()
                {
                    Chave = "Total Delivery: ",
                    Valor1 = row["TotalEntrega"].ToDouble().ToString("C2"),
                    Valor2 = 10
                });




                // Ticket average is total sales over customers served, for example 1000.00 over 40
                // coupons gives 25.00, rounded to two decimals in SQL before formatting.
                list.Add(new String2D()
                {
                    Chave = "Ticket Médio: ",
                    Valor1 = row["ValorTicketMedio"].ToDouble().ToString("C2"),
                    Valor2 = 11
                });

                               

                // Counts distinct numbers of the matched delivery rows.
                list.Add(new String2D()
                {
                    Chave = "Quantidade Entrega: ",
                    Valor1 = row["QuantidadeEntrega"].ToInt64().ToString("N0"),
                    Valor2 = 12
                });

                // Distinct product codes across all three sources in #VendasTmp, products that
                // only have returns included.
                list.Add(new String2D()
                {
                    Chave = "Qtd SKU: ",
                    Valor1 = row["QtdSkuTotal"].ToInt64().ToString("N0"),
                    Valor2 = 13
                });
                
                // PMC is computed only over rows whose product has both a Produto and a ProdPreco
                // row for the store, because both are inner joins.
                list.Add(new String2D()
                {
                    Chave = "PMC: ",
                    Valor1 = row["PMC"].ToDouble().ToString("C2"),
                    Valor2 = 14
                });

                // Desconto comes from SQL as PMC minus TotalVenda, so it is negative when sales
                // exceed PMC.
                list.Add(new String2D()
                {
                    Chave = "Desconto: ",
                    Valor1 = row["Desconto"].ToDouble().ToString("C2"),
                    Valor2 = 15
                });


            }


            // 2ª query
            foreach (System.Data.DataRow row in colunasTipoVenda.Rows)
            {
                // The pivot returns a single row, so this header and the five values below appear
                // once.
                list.Add(new String2D()
                {
                    Chave = "",
                    Valor1 = $"REPRESENTATIVIDADE",
                    Valor2 = 16
                });

                // A line with no sales in the period has no pivot column and reads as 0.
                list.Add(new String2D()
                {
                    Chave = "FATURAMENTO EM R$ - MEDICAMENTOS PROPAGADOS: ",
                    Valor1 = (colunasTipoVenda.Columns.Contains("MEDICAMENTOS PROPAGADOS") ? row["MEDICAMENTOS PROPAGADOS"].ToDouble() : 0).ToString("C2"),
                    Valor2 = 17
                });

                // The column names checked here must match the labels produced by the CASE in the
                // per-line query exactly; changing a label there makes Contains false and the
                // entry shows 0.
                list.Add(new String2D()
                {
                    Chave = "FATURAMENTO EM R$ - MEDICAMENTOS GENERICO: ",
                    Valor1 = (colunasTipoVenda.Columns.Contains("MEDICAMENTOS GENERICO") ? row["MEDICAMENTOS GENERICO"].ToDouble() : 0).ToString("C2"),
                    Valor2 = 18
                });

                // Each description is tested against the patterns in the order GEN, SIM, REF,
                // ETICO, PERF, and the first match wins, so a description holding both GEN and SIM
                // counts as GENERICO.
                list.Add(new String2D()
                {
                    Chave = "FATURAMENTO EM R$ - MEDICAMENTOS SIMILARES: ",
                    Valor1 = (colunasTipoVenda.Columns.Contains("MEDICAMENTOS SIMILARES") ? row["MEDICAMENTOS SIMILARES"].ToDouble() : 0).ToString("C2"),
                    Valor2 = 19
                });

                // Descriptions containing PERF go here only when none of the earlier medicine
                // patterns matched.
                list.Add(new String2D()
                {
                    Chave = "FATURAMENTO EM R$ - PERFUMARIA: ",
                    Valor1 = (colunasTipoVenda.Columns.Contains("PERFUMARIA") ? row["PERFUMARIA"].ToDouble() : 0).ToString("C2"),
                    Valor2 = 20
                });

                // Products with no line are grouped as SEM LINHA, which matches no pattern, so
                // their sales land here together with any other unmatched description.
                list.Add(new String2D()
                {
                    Chave = "FATURAMENTO EM R$ - OUTROS PRODUTOS: ",
                    Valor1 = (colunasTipoVenda.Columns.Contains("OUTROS PRODUTOS") ? row["OUTROS PRODUTOS"].ToDouble() : 0).ToString("C2"),
                    Valor2 = 21
                });

            }

            



                        // 3ª query
                        foreach (System.Data.DataRow row in colunaSkusPorTipo.Rows)
            {
                        // SKU counts follow no header and continue numbering at 22. Each value
                        // sums distinct products per line description, for example two generic
                        // lines with 3 and 2 products give 5.
                        list.Add(new String2D()
                        {
                            Chave = "Quantidade de SKU Propagados: ",
                            Valor1 = (colunaSkusPorTipo.Columns.Contains("MEDICAMENTOS PROPAGADOS") ? row["MEDICAMENTOS PROPAGADOS"].ToInt64() : 0).ToString("N0"),
                            Valor2 = 22
                        });

               

                        // Same column test as above: a group with no sales in the period reads as
                        // 0.
                        list.Add(new String2D()
                        {
                            Chave = "Quantidade de SKU Similares: ",
                            Valor1 = (colunaSkusPorTipo.Columns.Contains("MEDICAMENTOS SIMILARES") ? row["MEDICAMENTOS SIMILARES"].ToInt64() : 0).ToString("N0"),
                            Valor2 = 23
                        });

            

                        // Perfumaria SKU count, read from the second pivot table.
                        list.Add(new String2D()
                        {
                            Chave = "Quantidade de SKU Perfumaria: ",
                            Valor1 = (colunaSkusPorTipo.Columns.Contains("PERFUMARIA") ? row["PERFUMARIA"].ToInt64() : 0).ToString("N0"),
                            Valor2 = 24
                        });

              

                        // Includes products without a line, for the same reason as the matching
                        // sales entry.
                        list.Add(new String2D()
                        {
                            Chave = "Quantidade de SKU Outros produtos: ",
                            Valor1 = (colunaSkusPorTipo.Columns.Contains("OUTROS PRODUTOS") ? row["OUTROS PRODUTOS"].ToInt64() : 0).ToString("N0"),
                            Valor2 = 25
                        });

                   


            }

            return informacao;
        }
    }
}
