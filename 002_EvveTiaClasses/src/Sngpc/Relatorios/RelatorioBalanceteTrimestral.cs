/*
 * Builds the data of a quarterly balance report for one store from the SNGPC and DETNEW SQL Server
 * databases. ConsultarEntradas returns the purchase entries of the period. ConsultarMovimentacoes
 * first loads the store's DadosLoja, then returns per product the entries, sales, losses,
 * inventory quantity and resulting stock. Both read DataInicial, DataFinal, NumeroDaLoja and
 * Listas, so callers set those first. Both copy each result row into a model object by matching
 * column aliases to property names through reflection.
 */
#region

using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Sngpc.Helpers;
using EvveTia.Classes.Sngpc.Relatorios.Modelos;
using DalviZa.Db;
using System;
using System.Collections.Generic;
using System.Data;
using System.Reflection;

#endregion

namespace EvveTia.Classes.Sngpc.Relatorios
{
    public class RelatorioBalanceteTrimestral
    {
        /// <summary>
        /// Used by ConsultarMovimentacoes; ConsultarEntradas goes through the static DAL instead.
        /// </summary>
        private readonly DbHelper _db = new DbHelper();

        public DateTime DataInicial { get; set; }
        public int NumeroDaLoja { get; set; }
        public DateTime DataFinal { get; set; }
        public DateTime DataInventario { get; set; }
        public uint NumeroExercicio { get; set; }
        public uint Mes { get; set; }
        public string NumeroLicenca { get; set; }
        /// <summary>
        /// Pasted unchanged between the parentheses of ProdSngpc.Lista IN ( ) in both queries, so
        /// it must be a comma-separated list of values valid there; an empty string leaves IN ( ),
        /// which SQL Server does not accept.
        /// </summary>
        public string Listas { get; set; }
        public int NumeroInventario { get; set; }
        public DadosLoja DadosLoja { get; set; }

        /// <summary>
        /// Both dates use the dd/MM/yyyy pattern, joined by " a ".
        /// </summary>
        public string Periodo => DataInicial.ToString("dd/MM/yyyy") + " a " + DataFinal.ToString("dd/MM/yyyy");

        /// <summary>
        /// Returns one ProdutoAquisicao per entry movement (Tipo_Mov = 1) of the store in the
        /// period whose product has IsBalancete = 1 and a list in Listas. Pessoa is LEFT JOINed, so
        /// an entry whose supplier has no Pessoa row still appears with null name and CNPJ. A
        /// coddcb matching no DCB number shows as 'NÃO IDENTIFICADO'.
        /// </summary>
        public List<ProdutoAquisicao> ConsultarEntradas()
        {
            // Dates go in through ToShortDateString, so their text follows the current culture's
            // short date pattern; 00:00:00 and 23:59:59 make BETWEEN cover both whole days. The
            // description is split at its first space: for 'DIAZEPAM 10MG' CHARINDEX gives 9,
            // SUBSTRING(s, 0, 9) keeps the 8 characters 'DIAZEPAM', and SUBSTRING(s, 9, 50) gives
            // ' 10MG' with its leading space. A description without a space gives an empty
            // DescricaoProduto and its first 49 characters as Apresentacao.
            var sql = string.Format(@"SELECT
	                        ProdSngpc.codDCB AS CodDCB,
	                        COALESCE(DCB.Descricao_Dcb, 'NÃO IDENTIFICADO') AS DescricaoDCB,
	                        SUBSTRING ( Produto.descricaoProduto, 0, CHARINDEX( ' ', Produto.descricaoProduto ) ) AS DescricaoProduto,
	                        SUBSTRING ( Produto.descricaoProduto, CHARINDEX( ' ', Produto.descricaoProduto ), 50 ) AS Apresentacao,
	                        Pessoa.Nome AS NomeEmpresa,
	                        Pessoa.Cpf AS CNPJ,
	                        Quantidade_Mov AS QuantidadeCompra,
	                        Notas.Numero_Not AS NumeroNotaFiscal 
                        FROM
	                        SNGPC..Movimentacoes
	                        INNER JOIN SNGPC..notas ON Id_Not = NumDocumento_Mov 
	                        AND Loja_not = Loja_Mov
	                        LEFT JOIN DETNEW..Pessoa ON CodPessoa = Fornecedor_Not
	                        INNER JOIN DETNEW..Produto ON Produto.CodProduto = CodProd_Mov
	                        INNER JOIN DETNEW..ProdSngpc ON CodProd_Mov = ProdSngpc.CodProduto
	                        LEFT JOIN SNGPC..DCB ON CAST ( Numero_Dcb AS VARCHAR ) = ProdSngpc.coddcb
                        WHERE
	                        Tipo_Mov = 1 
	                        AND Data_Mov BETWEEN '{0} 00:00:00' 
	                        AND '{1} 23:59:59' 
	                        AND Loja_Mov = {2} 
                            AND IsBalancete = 1
	                        AND ProdSngpc.Lista IN ( {3} )"
                                            , DataInicial.ToShortDateString(), DataFinal.ToShortDateString(), NumeroDaLoja, Listas);

            var produtosAquisicao = new List<ProdutoAquisicao>();

            // The using statement owns the whole while loop, so the reader is disposed once every
            // row has been read.
            using (var reader = DAL.GetDataReader(CommandSql.Select(sql)))
            while (reader.Read())
            {
                var produtoAquisicao = new ProdutoAquisicao();

                // Every alias in the SELECT must equal a public property name of ProdutoAquisicao,
                // case included; for any other name GetProperty returns null and SetValue then
                // throws.
                for (var i = 0; i < reader.FieldCount; i++)
                {
                    var propertyInfo = produtoAquisicao.GetType().GetProperty(reader.GetName(i));

                    // The helper receives both the column index and the target PropertyInfo, and
                    // its result is assigned as is.
                    propertyInfo.SetValue(produtoAquisicao, reader.GetDataReaderColumnValues(i, propertyInfo));
                }

                produtosAquisicao.Add(produtoAquisicao);
            }

            return produtosAquisicao;
        }

        public List<ProdutoMovimentacao> ConsultarMovimentacoes()
        {
            // Refreshes DadosLoja for NumeroDaLoja before the rows are built, so callers can read
            // the store data afterwards.
            ConsultarDados();

            // @DataInve starts as the newest active inventory (Status_Inv = 1) of the store. If
            // the period starts on or after it, @NumInve and @DataInve take the smallest number
            // and date among inventories from that date on. Otherwise they take the oldest
            // inventory before it, with number 1 when none exists. With no active inventory
            // @DataInve is NULL, the IF is not true, the ELSE sets @NumInve to 1 and @DataInve to
            // NULL, and the INVENTARIO branch, filtering Data_Mov > NULL, returns no rows.
            var sql = string.Format(@"   DECLARE @NumInve as int = 0
                                DECLARE @DataInicial as date = '{0}'
                                DECLARE @DataFinal as date = '{1}'
                                DECLARE @CodEmpresa as int = {2}
                                DECLARE @DataInve as date = (SELECT MAX(Data_Inv) from SNGPC..Inventario where Loja_inv = @CodEmpresa AND Status_Inv = 1)

                                if ( @DataInicial >= @DataInve)
	                                BEGIN
		                                SET @NumInve = (SELECT MIN(Numero_Inv) from SNGPC..Inventario where Loja_inv = @CodEmpresa AND Data_Inv >= @DataInve AND Status_Inv = 1)
		                                SET @DataInve = (SELECT MIN(Data_Inv) from SNGPC..Inventario where Loja_inv = @CodEmpresa AND Data_Inv >= @DataInve AND Status_Inv = 1)
	                                END

                                else
	                                BEGIN
                                        SET @NumInve = (SELECT COALESCE(MIN(Numero_Inv),1) from SNGPC..Inventario where Loja_inv = @CodEmpresa AND Data_Inv < @DataInve AND Status_Inv = 1)
                                        SET @DataInve = (SELECT MIN(Data_Inv) from SNGPC..Inventario where Loja_inv = @CodEmpresa AND Data_Inv < @DataInve AND Status_Inv = 1)
	                                END


                                SELECT DISTINCT COALESCE(CodDCB,'0') AS CodDCB,
	                                    COALESCE(Descricao_Dcb, 'NÃO IDENTIFICADO') as DescricaoDCB,
	                                    --CodProd_Mov,
	                                    SUBSTRING(DescricaoProduto,0,CHARINDEX(' ',DescricaoProduto)) as DescricaoProduto,
	                                    SUBSTRING(DescricaoProduto, CHARINDEX(' ',DescricaoProduto),50) as Apresentacao, 
	                                    COALESCE([ENTRADA],0) AS QuantidadeEntrada,
	                                    COALESCE([RECEITAS], 0) QuantidadeVendas,
	                                    COALESCE([PERDA],0) AS QuantidadePerda,
	                                    COALESCE([INVENTARIO],0) AS EstoqueInventario,
	                                    COALESCE([INVENTARIO], 0) + COALESCE([ENTRADA],0) - COALESCE([RECEITAS], 0) - COALESCE([PERDA],0) AS EstoqueAtual

                                    FROM (
                                SELECT 'ENTRADA' as Tipo, CodProd_Mov, SUM(Quantidade_Mov) AS QuantidadeMov FROM SNGPC..Movimentacoes
                                INNER JOIN SNGPC..Notas ON Notas.Id_Not = NumDocumento_Mov
                                AND Notas.Loja_Not = Movimentacoes.Loja_Mov
                                WHERE CAST(Data_Mov AS DATE) BETWEEN @DataInicial AND @DataFinal
                                AND Loja_Mov = @CodEmpresa
                                AND Tipo_Mov = 1
                                AND AConfirm_Mov = 0
                                GROUP BY CodProd_Mov
                                UNION ALL
                                SELECT 'RECEITAS' as Tipo, CodProd_Mov, SUM(Quantidade_Mov) AS QuantidadeMov FROM SNGPC..Movimentacoes
                                INNER JOIN SNGPC..Receitas ON Receitas.ID_Rec = NumDocumento_Mov
                                AND Receitas.Loja_Rec = Movimentacoes.Loja_Mov
                                WHERE CAST(Data_Mov AS DATE) BETWEEN @DataInicial AND @DataFinal
                                AND Loja_Mov = @CodEmpresa
                                AND Tipo_Mov = 2
                                AND AConfirm_Mov = 0
                                GROUP BY CodProd_Mov
                                UNION ALL
                                SELECT 'PERDA' as Tipo, CodProd_Mov, SUM(Quantidade_Mov) AS QuantidadeMov FROM SNGPC..Movimentacoes
                                INNER JOIN SNGPC..OutrasSaidas ON OutrasSaidas.Id_Out = NumDocumento_Mov
                                AND OutrasSaidas.Loja_Out = Movimentacoes.Loja_Mov
                                WHERE CAST(Data_Mov AS DATE) BETWEEN @DataInicial AND @DataFinal
                                AND Loja_Mov = @CodEmpresa
                                AND Tipo_Mov = 3
                                AND AConfirm_Mov = 0
                                GROUP BY CodProd_Mov
                                UNION ALL
                                SELECT 'INVENTARIO' as Tipo, 
                                       CodProd_Mov, 
                                       Quantidade_Inv
	                                   --Quantidade_inv + sum(case when Tipo_Mov >= 2 then Quantidade_Mov * -1 else Quantidade_Mov end ) AS Quantidade_Mov
                                FROM(
	                                SELECT CodProd_Mov,
		                                Coalesce((SELECT SUM(Quantidade_Inv)  FROM SNGPC..Inventario 
		                                WHERE Inventario.CodProduto_Inv = Movimentacoes.CodProd_Mov
		                                AND Inventario.Loja_Inv = Movimentacoes.Loja_Mov
		                                AND Numero_Inv = @NumInve
		                                ),0) as Quantidade_Inv, SUM(Quantidade_Mov) As Quantidade_Mov, Tipo_Mov
	                                FROM SNGPC..Movimentacoes
	                                WHERE CAST(Data_Mov AS DATE) > @DataInve 
	                                AND CAST(Data_Mov AS DATE) < @DataFinal
	                                AND Loja_Mov = @CodEmpresa
	                                AND AConfirm_Mov = 0
	                                AND CODPROD_MOV IN (
		                                SELECT distinct CodProd_Mov FROM SNGPC..Movimentacoes
		                                WHERE CAST(Data_Mov AS DATE) BETWEEN @DataInicial AND @DataFinal
		                                AND Loja_Mov = @CodEmpresa
		                                AND AConfirm_Mov = 0
		                                GROUP BY CodProd_Mov
	                                )
	                                group by CodProd_Mov, Loja_Mov, Tipo_Mov
                                ) as ResInve 
                                group by CodProd_Mov, Quantidade_Inv

                                ) RES
                                PIVOT (SUM(QuantidadeMov) for Tipo in([ENTRADA],[RECEITAS],[PERDA],[INVENTARIO])) Colunas
                                INNER JOIN DETNEW..PRODSNGPC on ProdSngpc.CodProduto = CodProd_Mov
                                LEFT JOIN SNGPC..DCB ON CAST(DCB.Numero_Dcb AS varchar(20)) = ProdSngpc.CodDCB
                                INNER JOIN DETNEW..Produto ON Produto.CodProduto = CodProd_Mov
                                WHERE CodProd_Mov in(Select CodProd_Est from SNGPC..Prod_Estoque Where Loja_est = @CodEmpresa)
                                AND IsBalancete = 1
                                AND ProdSngpc.Lista IN ( {3} )", DataInicial.ToString("dd/MM/yyyy"), DataFinal.ToString("dd/MM/yyyy"), NumeroDaLoja, Listas);

            var produtosSaida = new List<ProdutoMovimentacao>();
            using (var reader = _db.GetDataReader(DbHelper.CriarComando(sql, 120, CommandType.Text), false))
            while (reader.Read())
            {
                var produtoSaida = new ProdutoMovimentacao();

                for (var i = 0; i < reader.FieldCount; i++)
                {
                    // Same reflection mapping as ConsultarEntradas; every alias from CodDCB to
                    // EstoqueAtual must match a ProdutoMovimentacao property.
                    var propertyInfo = produtoSaida.GetType().GetProperty(reader.GetName(i));

                    propertyInfo.SetValue(produtoSaida, reader.GetDataReaderColumnValues(i, propertyInfo));
                }

                produtosSaida.Add(produtoSaida);
            }

            return produtosSaida;
        }

        /// <summary>
        /// Maps each row by fixed column names, turning every value into text with ToString. DBNull
        /// becomes an empty string, and QuantidadeCompra stays text. A table lacking one of the
        /// eight columns makes the row indexer throw.
        /// </summary>
        private List<ProdutoAquisicao> CriarListaDeProdutosAquisicao(DataTable dataTable)
        {
            var produtos = new List<ProdutoAquisicao>();

            for (var i = 0; i < dataTable.Rows.Count; i++)
                produtos.Add(new ProdutoAquisicao
                {
                    Apresentacao = dataTable.Rows[i]["Apresentacao"].ToString(),
                    CodDCB = dataTable.Rows[i]["CodDCB"].ToString(),
                    DescricaoDCB = dataTable.Rows[i]["DescricaoDCB"].ToString(),
                    DescricaoProduto = dataTable.Rows[i]["DescricaoProduto"].ToString(),
                    CNPJ = dataTable.Rows[i]["CNPJ"].ToString(),
                    NomeEmpresa = dataTable.Rows[i]["NomeEmpresa"].ToString(),
                    NumeroNotaFiscal = dataTable.Rows[i]["NumeroNotaFiscal"].ToString(),
                    QuantidadeCompra = dataTable.Rows[i]["QuantidadeCompra"].ToString()
                });

            return produtos;
        }

        /// <summary>
        /// Replaces any earlier DadosLoja with a new one for the current store number and fills it
        /// from the database.
        /// </summary>
        private void ConsultarDados()
        {
            DadosLoja = new DadosLoja(NumeroDaLoja);
            DadosLoja.ConsultarDadosLoja();
        }
    }
}
