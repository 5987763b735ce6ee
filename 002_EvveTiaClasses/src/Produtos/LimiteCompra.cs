/*
 * Checks an order's value for each company and product line against a monthly purchase limit.
 * ValidarLimitePedido works out how much of the limit this month's finished entry invoices and
 * sent returns have already used, then flags each line whose order value exceeds what remains. The
 * two Existe overloads tell whether any positive limit is configured. All three methods go through
 * DAL with CommandSql and answer with an empty result or false when anything throws.
 */
using DalviZa.Db;
using System;
using System.Data;
using System.Linq;
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Config;

namespace EvveTia.Classes.Produtos { 
    /// <summary>
    /// One purchase limit, keyed by the pair of company and product line.
    /// </summary>
    [DataBase(NOME = "DETNEW..")]
    public class LimiteCompra {
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodEmpresa { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodLinha { get; set; }
        public float Limite { get; set; }

        /// <summary>
        /// Order value per company and line is Sum(Sugestao * Plista) over the order's items. Usage
        /// is the month's items of invoices with Status 'F', plus returns valued quantAtual *
        /// Preco, mapped to lines through Produto. With limit 1000, used 700 and order 400,
        /// LimiteAtual is 300 and Status is 1. A line with no LimiteCompra row counts as limit 0,
        /// so any positive order on it exceeds. If anything throws, Result and Ultrapassado are
        /// returned as they stood.
        /// </summary>
        public static DataTable ValidarLimitePedido(int CodEmpresa, int NumPedido, out bool Ultrapassado)
        {
            Ultrapassado = false;
            DataTable Result = new DataTable();
            try
            {
                // The month window runs from the 01 of the current month up to the date
                // UltimoDiaMes returns, both written day first to match set dateformat dmy. A
                // CodEmpresa of 0 or less drops the company filter and checks every company in the
                // order.
                string Comando = "set dateformat dmy; SELECT Pedido.CodEmpresa,Pedido.CodLinha,ProdLinha.Descricao,COALESCE(LimiteCompra.Limite,0) as Limite,COALESCE(TotalUsado,0) as Utilizado " +
                ",(COALESCE(LimiteCompra.Limite,0) - COALESCE(TotalUsado,0))AS LimiteAtual,ValorPedido FROM " +
                "( select CodEmpresa,CodLinha,Sum(Sugestao * Plista) as ValorPedido from detnew..PedidoItens WHERE NumPedido =" + NumPedido.ToString() + " group by CodEmpresa,CodLinha " +
                ") as Pedido LEFT JOIN " +
                "( SELECT CodEmpresa,CodLinha,SUM(TotalItem) as TotalUsado FROM( select nfentradaitens.CodEmpresa, CodProduto,Sum(totalitem ) as TotalItem from detnew..nfentradaitens inner join detnew..nfentradacab on nfentradacab.ChaveNfe =nfentradaitens.ChaveNfe and nfentradacab.CodEmpresa = nfentradaitens.CodEmpresa " +
                "Where NfentradaCab.Status='F' and DataEmissao between '01/" + DateTime.Now.ToString("MM/yyyy") + "' and '" + DateTime.Now.UltimoDiaMes().ToString("dd/MM/yyyy") + "' group by CodProduto,nfentradaitens.CodEmpresa " +
                    "UNION ALL select CodEmpresa,CodProduto,SUM(quantAtual * Preco) from detnew..pedidoretornos where DataEnvio between '01/" + DateTime.Now.ToString("MM/yyyy") + "' and '" + DateTime.Now.UltimoDiaMes().ToString("dd/MM/yyyy") + "' group by CodEmpresa,CodProduto )as Gastos  inner join DETNEW..Produto On Produto.CodProduto = Gastos.CodProduto " +
                "GROUP by CodEmpresa,CodLinha " +
                ") as LimiteUsado on LimiteUsado.CodLinha = Pedido.CodLinha and LimiteUsado.CodEmpresa = Pedido.CodEmpresa Left JOIN DETNEW..LimiteCompra on LimiteCompra.CodEmpresa = Pedido.CodEmpresa and LimiteCompra.CodLinha = Pedido.CodLinha " +
                "Inner join Detnew..Prodlinha On Prodlinha.CodLinha = Pedido.CodLinha " +
                ((CodEmpresa > 0) ? (" WHERE Pedido.CodEmpresa =" + CodEmpresa.ToString()) : "") + " ORDER BY CodLinha,CodEmpresa";
                Result = DAL.GetDataTable(CommandSql.Select(Comando));           
                // Status is added only after loading: 1 for a line over its remaining limit, 0
                // otherwise.
                Result.Columns.Add("Status", typeof(int));
                foreach (DataRow Dr in Result.Rows)
                {
                    if (Convert.ToDouble(Dr["ValorPedido"]) > Convert.ToDouble(Dr["LimiteAtual"]) && Convert.ToDouble(Dr["ValorPedido"]) > 0)
                    {
                        Dr["Status"] = 1;
                        Ultrapassado = true;
                    }
                    else
                    {
                        Dr["Status"] = 0;
                    }
                }
                return Result;
            }
            catch
            {
                return Result;
            }


        }
        /// <summary>
        /// True when the company has at least one line with a limit above zero; a query failure
        /// also gives false.
        /// </summary>
        public static bool  Existe(int CodEmpresa)
        {
            try
            {
                int Quant = Convert.ToInt32(DAL.ExecuteScalar(CommandSql.Select("SELECT COUNT(*) from Detnew..LimiteCompra where CodEmpresa = " + CodEmpresa.ToString() + " and Limite>0")));
                return Quant > 0;
            }
            catch {
                return false;
            }
        }
        /// <summary>
        /// Same test across all companies.
        /// </summary>
        public static bool Existe()
        {
            try
            {
                int Quant = Convert.ToInt32(DAL.ExecuteScalar(CommandSql.Select("SELECT COUNT(*) from Detnew..LimiteCompra where  Limite>0")));
                return Quant > 0;
            }
            catch
            {
                return false;
            }
        }

    }
}
