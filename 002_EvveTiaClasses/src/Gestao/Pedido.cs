/*
 * Holds one order for a store: its number, order and suggestion dates, the company order lines and
 * the suggested products.
 */
using EvveTia.Classes.Produtos;
using System;
using System.Collections.Generic;

namespace EvveTia.Classes.Gestao
{
    public class Pedido
    {
        public int Numero { get; set; }
        public int Loja { get; set; }
        public DateTime DataPedido { get; set; }
        public DateTime DataSugestao { get; set; }
        public List<ProdLinhaPedidoEmpresa> Linhas { get; set; }
        public List<ProdSugestao> Produtos { get; set; }

        /// <summary>
        /// Both lists start empty, so callers can add items without creating the lists first.
        /// </summary>
        public Pedido()
        {
            this.Linhas = new List<ProdLinhaPedidoEmpresa>();
            this.Produtos = new List<ProdSugestao>();
        }
    }
}
