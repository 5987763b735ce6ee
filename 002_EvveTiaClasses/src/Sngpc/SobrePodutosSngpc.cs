/*
 * Builds an in-memory list of every product flagged MedControlado = 'S'. Each product carries its
 * total stock and a copy of each stock lot recorded for the current store. Two queries run first:
 * one for products with their SNGPC and manufacturer data, and one for the lots of
 * GerenciadorStatico.NumeroLoja. Every lot row then becomes an object, and each product collects
 * the lots that share its code. Nothing is written back.
 */
using EvveTia.Classes.Config;
using DalviZa;
using DalviZa.Db;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.Data;
using DevComponents.DotNetBar.Controls;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.Metro;

namespace EvveTia.Classes.Sngpc
{
    public static class SobrePodutosSngpc
    {
        #region Métodos
        /// <summary>
        /// Busca todos os produtos que tenha medicamento controlado configurado no banco, e traz o estoque de cada um com seu lote.
        /// </summary>
        public static List<ProdutoSngpcDesk> BuscaProdutosComLotes()
        {
            List<ProdutoLoteSngpcDesk> plotes = new List<ProdutoLoteSngpcDesk>();
            var produtos = new List<ProdutoSngpcDesk>();

            var db = new DataBaseHelper();

            // Left joins keep products that have no ProdSngpc or manufacturer row. Those columns
            // come back as DBNull, and DBNull.ToString gives the empty strings used below.
            var dtProds = db.GetDataTable("select ps.ClasseTer," +
                "ps.CodDCB," +
                "ps.Lista," +
                "ps.TipoRec," +
                "ps.UN," +
                "p.CodProduto, " +
                $"p.DescricaoProduto," +
                $"p.NumRegistroMS, " +
                "pfa.RazaoSocial " +
                "from DETNEW..Produto p " +
                "left join DETNEW..ProdSngpc ps on p.CodProduto = ps.CodProduto " +
                "left join DETNEW..ProdFabricante pfa on pfa.CodFabricante = p.CodFabricante " +
                "where p.MedControlado = 'S'", false);

            // Lots are filtered only by store. Lots whose product is not in dtProds are loaded but
            // never attached to anything.
            var dtLotes = db.GetDataTable($" select * from SNGPC..Prod_Estoque where Loja_Est = {GerenciadorStatico.NumeroLoja}", false);

            foreach (DataRow lote in dtLotes.Rows)
            {
                var pLote = new ProdutoLoteSngpcDesk
                {
                    Loja = Convert.ToInt32(lote["Loja_Est"]),
                    CodProduto = Convert.ToInt32(lote["CodProd_Est"] ?? 0),
                    Lote = lote["Lote_Est"]?.ToString() ?? "",
                    QtdeEstoque = Convert.ToInt32(lote["Quantidade_Est"] ?? 0),
                    NumRegistroMs = lote["NumRegistroMs_Est"]?.ToString() ?? ""
                };

                plotes.Add(pLote);
            }

            foreach (DataRow prod in dtProds.Rows)
            {
                var p = new ProdutoSngpcDesk
                {
                    CodProduto = Convert.ToInt32(prod["CodProduto"]),
                    TipoUnidade = (TipoUnidade)prod["UN"].ToInt32(),
                    TipoClasseTerapeutica = (TipoClasseTerapeutica)prod["ClasseTer"].ToInt32(),
                    Lista = prod["Lista"]?.ToString() ?? "",
                    TipoReceita = (TipoReceita)prod["TipoRec"].ToInt32(),
                    CodDcb = prod["CodDCB"]?.ToString() ?? "",
                    NomeProduto = prod["DescricaoProduto"]?.ToString() ?? "",
                    RegMs = prod["NumRegistroMS"]?.ToString() ?? "",
                    Fabricante = prod["RazaoSocial"]?.ToString() ?? "",
                };

                // Total stock is the sum over the product's lots: lots of 10 and 5 give 15, and a
                // product with no lot gets 0.
                p.QtdeProduto = Convert.ToInt32((from o in plotes
                                                 where o.CodProduto == p.CodProduto
                                                 select o.QtdeEstoque).Sum());

                // Each product scans the whole lot list again, so the work grows with products
                // times lots.
                foreach (var pLote in plotes)
                {
                    if (pLote.CodProduto != p.CodProduto) continue;

                    // A fresh copy is made for each matching lot and added to PLote. The property
                    // is overwritten on every match, so after the loop it holds the last matching
                    // lot in dtLotes order. It is not set here when no lot matches.
                    p.ProdutoLoteSngpcDesk = new ProdutoLoteSngpcDesk
                    {
                        CodProduto = pLote.CodProduto,
                        Loja = pLote.Loja,
                        Lote = pLote.Lote,
                        QtdeEstoque = pLote.QtdeEstoque,
                        NumRegistroMs = pLote.NumRegistroMs
                    };

                    if (p.ProdutoLoteSngpcDesk != null)
                    {
                        p.PLote.Add(p.ProdutoLoteSngpcDesk);
                    }
                }
                produtos.Add(p);
            }
            return produtos;
        }
        #endregion
    }
}
