/*
 * A plain data holder pairing a company, account, supplier, order and product with a status text;
 * it has no methods.
 */
using EvveTia.Classes.AcessoDados;
using DalviZa.Db;

namespace EvveTia.Classes.Compras
{
    public class ContasVinculadas
    {
         public int CodEmpresa { get; set; }
        public long CodConta { get; set; }
        public long CodFornecedor { get; set; }
        public long CodPedido { get; set; }
        public long CodProduto { get; set; }
        public string Status { get; set; }
    }
}
