/*
 * Reads pending order quantities per company and product. One overload sums Sugestao from
 * PedidoItens for a single company and product. The other sums QuantAtual from PedidoRetornos over
 * a set of companies, optionally limited to a product list. Both read columns by position, and
 * neither sets QuantAtual or DataPedido on the results.
 */
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Config;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;

namespace EvveTia.Classes.Produtos
{
    public class ProdPedido
    {
        public int CodProduto { get; set; }
        public int CodEmpresa { get; set; }
        public string Pedido { get; set; }
        public int QuantPedido { get; set; }
        public int QuantAtual { get; set; }
        public DateTime DataPedido { get; set; }

        public static List<ProdPedido> Buscar(int CodEmpresa, long CodProduto)
        {
            List<ProdPedido> lst = new List<ProdPedido>();
            StringBuilder Texto = new StringBuilder();
            // Grouping by CodEmpresa and CodProduto leaves at most one row. Pedido receives
            // MAX(NumPedido) as text, and QuantPedido receives the summed Sugestao.
            using (IDataReader dr = DAL.GetDataReader(CommandSql.Select("Select CodEmpresa,CodProduto,MAX(NumPedido),SUM(Sugestao) From PedidoItens where CodEmpresa = " + CodEmpresa.ToString() + " AND CodProduto =" + CodProduto.ToString() + " GROUP BY CodEmpresa,CodProduto")))
            {
            while (dr.Read())
            {
                lst.Add(new ProdPedido()
                {
                    CodEmpresa = Convert.ToInt32(dr[0]),
                    Pedido = Convert.ToString(dr[2]),
                    CodProduto = Convert.ToInt32(dr[1]),
                    QuantPedido = Convert.ToInt32(dr[3])
                });
            }
            }
            return lst;
        }
        /// <summary>
        /// Busca quantidades pendentes
        /// </summary>
        /// <param name="Lojas"></param>
        /// <param name="Codigos"></param>
        /// <returns></returns>
        public static List<ProdPedido> Buscar(List<int> Lojas, string Codigos)
        {
            List<ProdPedido> lst = new List<ProdPedido>();
            ProdPedido item = new ProdPedido();
            // Codigos like "7, 9" is trimmed and parsed into "And CodProduto IN(7,9)", and null or
            // empty leaves products unfiltered. A non-numeric piece makes long.Parse throw.
            // COALESCE turns a NULL sum into 0, so QuantPedido is never read from NULL.
            string query = "Select CodEmpresa,1,CodProduto,coalesce(SUM(QuantAtual), 0) " +
                "From DETNEW..PedidoRetornos Where CodEmpresa IN(" + Lojas.ToStringIn() + ") " +
                (!string.IsNullOrEmpty(Codigos) ? " And CodProduto IN(" + string.Join(",", Codigos.Split(',').Select(s => long.Parse(s.Trim()))) + ") " : "") +
                " Group by CodEmpresa,CodProduto";
            using (IDataReader dr = DAL.GetDataReader(CommandSql.Select(query)))
            {

            while (dr.Read())
            {
                item = new ProdPedido()
                {
                    CodEmpresa = Convert.ToInt32(dr.GetValue(0)),
                    Pedido = Convert.ToString(dr.GetValue(1)),  // a Query acima usa um literal(constante) '1' no campo por isso não da para pegar o nome do campo
                    CodProduto = Convert.ToInt32(dr.GetValue(2)),
                    QuantPedido = Convert.ToInt32(dr.GetValue(3))
                };
                lst.Add(item);
            }
            }

            return lst;
        }
    }
}
