/*
 * Reads the stock inventory of one company for one period from the monthly stock history. The rows
 * are joined with product, price and tax tables and passed to ProdEstoqueMes.ListaEstoqueMes.
 */
using EvveTia.Classes.Historico;
using System.Data;
using System;
using System.Text;
using System.Collections.Generic;
using DalviZa.Db;

namespace EvveTia.Classes.SpedFiscal.Blocos
{
    public class BlocoHDadosBd
    {
        public static List<ProdEstoqueMes> ListaInventario(int codEmpresa, DateTime dataInventario)
        {
            // Because all joins are inner, only products with a positive quantity and with
            // matching product, price and tax rows appear. The unit falls back to 'UN' when
            // EmbVendaTipo is null. ValorIcms is quantity times cost price times rate divided by
            // 100, rounded to two places by the cast: 10 units at 5.00 with a rate of 18 give
            // 9.00.
            var stbSql = new StringBuilder(@"Select
	                            Cast(HI.CodProduto as bigint)CodProduto
                              , HI.Quantidade
                              , PR.PrecoCusto               Valor
                              , isnull(CP.EmbVendaTipo,'UN')UniComer
                              , CP.DescricaoProduto
                              , PT.AliquotaIcms
                              , PT.CstIcms
                              , pt.AliquotaIcms
                              , cast(((Quantidade * PR.PrecoCusto)*(AliquotaIcms/100)) as decimal(18,2)) as ValorIcms
                            From
	                            Historico..ProdEstoqueMES HI
	                            Inner Join
		                            SoldarenNew..Produto CP
		                            On
			                            HI.CodProduto = CP.CodProduto
	                            Inner Join
		                            SoldarenNew..ProdPreco PR
		                            On
			                            HI.CodEmpresa     = PR.CodEmpresa
			                            And HI.CodProduto = PR.CodProduto
	                            inner join
		                            soldarenNEW..ProdTributacao pt
		                            on
			                            pt.CodEmpresa     = HI.CodEmpresa
			                            AND PT.CodProduto = HI.CodProduto
                            Where
	                            HI.CodEmpresa     = @codEmpresa
	                            And HI.Quantidade > 0
	                            And HI.Periodo    = @dataInventario");

            var lconexao = DalviZa.Db.DbHelper.CriarComando(stbSql.ToString(), 120, CommandType.Text);

            lconexao.AddParametros("@codEmpresa", codEmpresa);
            // The filter compares Periodo by equality, so dataInventario must match the stored
            // period value exactly.
            lconexao.AddParametros("@dataInventario", dataInventario);

            var table = new DbHelper().GetDataTable(lconexao, false);
            // Total is a DataTable expression column computed per row as Quantidade times Valor;
            // for example, 10 units at 5.00 give 50.00.
            table.Columns.Add("Total", typeof(decimal), "(Quantidade * Valor)");

            return ProdEstoqueMes.ListaEstoqueMes(table);
        }
    }
}
