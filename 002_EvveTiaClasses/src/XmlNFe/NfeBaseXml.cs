using System.Collections.Generic;
using EvveTia.Classes.Geral;
using EvveTia.Classes.Notas;

namespace EvveTia.Classes.XmlNFe
{
    /// <summary>An NF-e read from its XML (or the portal page): header, items, batches, supplier, bills and transport.</summary>
    public class NfeBaseXml
    {
        public string EmitenteCrt { get; set; }
        public string DestCnpj { get; set; }
        public string NatOperacao { get; set; }
        public NfEntradaCab NfeCab { get; set; }
        public List<NfEntradaItens> NfeItens { get; set; }
        public List<NfEntradaProdLotes> LotesProduto { get; set; }
        public Pessoa PessoaFornecedor { get; set; }
        public List<NfEntradaBoletoItens> Boletos { get; set; }
        public NFEntradaTransporte Transporte { get; set; }
    }
}
