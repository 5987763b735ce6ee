/*
 * Loads one product's stock data for one company: barcode, quantity on hand, controlled-medicine
 * flag and registration number. BuscarProduto runs a parameterized join of the product and stock
 * tables through a data reader and copies the row's columns into a new ProdAjuste.
 */
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Config;
using System;
using System.Data;
using System.Linq;
using System.Text;

namespace EvveTia.Classes.Produtos
{
    public class ProdAjuste
    {
        public int CodEmpresa { get; set; }
        public long CodProduto { get; set; }
        public string NumRegistroMS { get; set; }
        public string CodBarra { get; set; }
        public int QuantidadeNoEstoque { get; set; }
        public string MedControlado { get; set; }
        public ProdAjuste()
        {
            // A CodProduto of 0 is what BuscarProduto returns when no row matches, so callers can
            // test for it.
            this.CodProduto = 0;
        }

        public static Produtos.ProdAjuste BuscarProduto(int codEmpresa, long codProduto)
        {
            StringBuilder sql = new StringBuilder();
            sql.Append("SELECT ProdEstoque.CodEmpresa, Produto.CodProduto, CodBarra, ProdEstoque.Quantidade, MedControlado, NumRegistroMS FROM DETNEW..Produto INNER JOIN DETNEW..ProdEstoque ON Produto.CodProduto = ProdEstoque.CodProduto WHERE ProdEstoque.CodEmpresa = @codEmpresa AND Produto.CodProduto = @codProduto; ");
            System.Data.IDbCommand cmd = DAL.ObjectCommand();
            cmd.CommandText = sql.ToString();
            cmd.Parameters.Add(DAL.ObjectParameter("@codEmpresa", codEmpresa));
            cmd.Parameters.Add(DAL.ObjectParameter("@codProduto", codProduto));
            // The timeout is set in seconds, and a connection is opened through DAL because
            // ExecuteReader is called directly on the command.
            cmd.CommandTimeout = 60;
            cmd.Connection = DAL.ActiveConnection();
            // CloseConnection closes the connection when the reader is disposed in the finally
            // block.
            System.Data.IDataReader dtrLeitura = cmd.ExecuteReader(System.Data.CommandBehavior.CloseConnection);
            Produtos.ProdAjuste pro = new Produtos.ProdAjuste();

            try
            {
                if (dtrLeitura != null)
                {
                    // Each row overwrites the same object, so if the join returns several rows the
                    // last one wins; with none, the defaults are kept.
                    while (dtrLeitura.Read())
                    {
                        pro.CodEmpresa = Convert.ToInt32(dtrLeitura.GetValue(0));
                        pro.CodProduto = Convert.ToInt64(dtrLeitura.GetValue(1));
                        pro.CodBarra = dtrLeitura.GetValue(2).ToString();
                        // Quantity is converted to int, so a fractional stock value read from the
                        // database is converted by Convert.ToInt32's rounding.
                        pro.QuantidadeNoEstoque = Convert.ToInt32(dtrLeitura.GetValue(3));
                        pro.MedControlado = dtrLeitura.GetValue(4).ToString();
                        pro.NumRegistroMS = dtrLeitura.GetValue(5).ToString();
                    }
                }
            }
            finally
            {
                if (dtrLeitura != null)
                    dtrLeitura.Dispose();
            }

            return pro;
        }
    }
}
