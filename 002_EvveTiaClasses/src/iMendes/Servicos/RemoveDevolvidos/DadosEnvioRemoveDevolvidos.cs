/*
 * Payload shapes: a CNPJ with its product list, where each product carries only a text id.
 */
using System.Collections.Generic;

namespace EvveTia.Classes.iMendes.Servicos.RemoveDevolvidos
{
    public class DadosEnvioRemoveDevolvidos
    {
        public string cnpj { get; set; }
        public List<produto> produtos { get; set; }
    }

    public class produto
    {
        public string id { get; set; }
    }
}
