/*
 * Builds two stock-adjustment reports as DataTables from the product movement history, joined to
 * the product, group and price tables. Both queries return the same columns, including the stock
 * difference and that difference valued at cost price. They differ only in their filter:
 * GerarAjustes takes a date range, and GerarAuditoriasPendentes takes adjustments whose Obs
 * mentions AUDITORIA. Both run through DAL.GetDataTable.
 */
using System;
using EvveTia.Classes.AcessoDados;
using DalviZa.Db;
using System.Data;
using System.Globalization;

namespace EvveTia.Classes.Estoque
{
    public static class Estoques
    {
        /// <summary>
        /// Dates are written as yyyyMMdd with the invariant culture, a form the server reads the
        /// same way under any language setting. DataHora is cast to date, so the final day is
        /// included in full, including movements late that evening. Dif is NovoValor minus
        /// ValorAntigo: stock 10 adjusted to 7 gives -3, and at a cost of 2.50 TotalDif is -7.50.
        /// The inner joins drop any movement that has no product, group or price row for its
        /// company.
        /// </summary>
        public static DataTable GerarAjustes(DateTime dtInicial, DateTime dtfinal)
        {
            string cmd = @"select prod.CodEmpresa,
                        DataHora,
                        prod.codproduto,
	                    DescricaoProduto,
	                    Descricao as Grupo,
	                    ValorAntigo as EstAnt,
	                    NovoValor Ajuste,
	                    NovoValor - ValorAntigo as Dif,
	                    (NovoValor - ValorAntigo) * precocusto as TotalDif,
	                    UsrMov as Responsavel,
                        Obs
                        from historico..movimentacoesprod as prod
                        inner join detnew..produto on produto.codproduto = prod.codproduto
                        INNER JOIN DETNEW..prodgrupo on ProdGrupo.CodGrupo = produto.CodGrupo
                        inner join detnew..prodpreco on prodpreco.codproduto = prod.codproduto and prodpreco.codempresa = prod.codempresa
                        where tipo = 'ajuste'
                        and cast(prod.DataHora as date) between '" + dtInicial.ToString("yyyyMMdd", CultureInfo.InvariantCulture) + "' and '"+dtfinal.ToString("yyyyMMdd", CultureInfo.InvariantCulture)+"'  order by descricaoproduto";

            return DAL.GetDataTable(CommandSql.Select(cmd));
        }

        /// <summary>
        /// Has no date limit, so every 'ajuste' row whose Obs contains AUDITORIA is returned,
        /// however old.
        /// </summary>
        public static DataTable GerarAuditoriasPendentes()
        {
            string cmd = @"select prod.CodEmpresa,
                        DataHora,
                        prod.codproduto,
	                    DescricaoProduto,
	                    Descricao as Grupo,
	                    ValorAntigo as EstAnt,
	                    NovoValor Ajuste,
	                    NovoValor - ValorAntigo as Dif,
	                    (NovoValor - ValorAntigo) * precocusto as TotalDif,
	                    UsrMov as Responsavel,
                        Obs
                        from historico..movimentacoesprod as prod
                        inner join detnew..produto on produto.codproduto = prod.codproduto
                        INNER JOIN DETNEW..prodgrupo on ProdGrupo.CodGrupo = produto.CodGrupo
                        inner join detnew..prodpreco on prodpreco.codproduto = prod.codproduto and prodpreco.codempresa = prod.codempresa
                        where tipo = 'ajuste' and obs like '%AUDITORIA%'  order by descricaoproduto";

            return DAL.GetDataTable(CommandSql.Select(cmd));
        }
    }
}
