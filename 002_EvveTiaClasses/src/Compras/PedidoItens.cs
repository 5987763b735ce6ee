/*
 * Holds one order item line mapped to DETNEW, with no key attributes on its properties. The
 * constructor sets every number to 0 and every text to empty.
 */
using EvveTia.Classes.Config;
using DalviZa.Db;
using DalviZa.Geral;

namespace EvveTia.Classes.Compras
{
    [DataBase(NOME = "DETNEW..")]
    public class PedidoItens
    {
        public int CodEmpresa { get; set; }

        public int NumPedido { get; set; }
        public int IdItem { get; set; }
        public int CodLinha { get; set; }
        public int CodProduto { get; set; }
        public string DescProduto { get; set; }
        public string Classe { get; set; }
        public int Demanda { get; set; }
        public int Estoque { get; set; }
        /// <summary>
        /// AvaliacaoPedido copies only items with Sugestao above 0 into evaluation rows and later
        /// rewrites Sugestao from the evaluated quantity.
        /// </summary>
        public int Sugestao { get; set; }
        /// <summary>
        /// Plista becomes Pcusto in the evaluation rows.
        /// </summary>
        public float Plista { get; set; }
        public float Pvenda { get; set; }
        /// <summary>
        /// Both last-movement dates are kept as text.
        /// </summary>
        public string DataUltimaEntrada { get; set; }
        public string DataUltimaSaida { get; set; }
        public string EmbalagemCompra { get; set; }
        public string UsrCad { get; set; }
        public string Codigobarra { get; set; }
        public int QuantPend { get; set; }
        public int QuantAtual { get; set; }

        public PedidoItens()
        {
            CodEmpresa = 0;
            NumPedido = 0;
            IdItem = 0;
            CodLinha = 0;
            CodProduto = 0;
            DescProduto = string.Empty;
            Classe = string.Empty;
            Demanda = 0;
            Estoque = 0;
            Sugestao = 0;
            Plista = 0.0f;
            Pvenda = 0.0f;
            DataUltimaEntrada = string.Empty;
            DataUltimaSaida = string.Empty;
            EmbalagemCompra = string.Empty;
            UsrCad = string.Empty;
            Codigobarra = string.Empty;
            QuantPend = 0;
            QuantAtual = 0;
        }
    }
}
