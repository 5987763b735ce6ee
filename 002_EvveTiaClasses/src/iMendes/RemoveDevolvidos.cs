/*
 * Holds a company CNPJ with its list of product ids.
 */
using System.Collections.Generic;

namespace EvveTia.Classes.iMendes
{
    public class RemoveDevolvidos
    {
        public string CNPJ { get; set; }
        public List<Produtos> ListaProdutos { get; set; }
    }
}
