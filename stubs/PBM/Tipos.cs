// Stand-in for the outside PBM integration library (pharmacy benefit programme authorisers):
// the data classes that 039_WsPBM's service passes and stores.
using System;
using System.Collections.Generic;

namespace PBM
{
    public class Autorizacao
    {
        public long Numero { get; set; }
        public DateTime Data { get; set; }
        public string Status { get; set; }
        public int NumCartaoPV { get; set; }
        public int NumVendedorPv { get; set; }
        public int CodCliPV { get; set; }
        public string NomePac { get; set; }
        public int NumCupom { get; set; }
        public string Cupom { get; set; }
        public string NumCartao { get; set; }
        public string NSU { get; set; }
        public int PDV { get; set; }
        public int CodPBM { get; set; }
        public string CodConvenio { get; set; }
        public Convenio Convenio { get; set; }
        public int NumTrans { get; set; }
        public long NumTransInter { get; set; }
        public string NumChave { get; set; }
        public long NumDav { get; set; }
        public string UfCrm { get; set; }
        public int Crm { get; set; }
        public DateTime DataReceita { get; set; }
        public string Receita { get; set; }
        public string Gerente { get; set; }
        public string UsrAprovou { get; set; }
        public bool Autorizada { get; set; }
        public string Mensagem { get; set; }
        public List<ProdAutorizacao> Produtos { get; set; } = new List<ProdAutorizacao>();
        public DadosEntrega Entrega { get; set; }
        public DadosDevolucao Devolucao { get; set; }
        public List<DadosFechamento> Fechamento { get; set; }
    }

    public class ProdAutorizacao
    {
        public long NumPrevenda { get; set; }
        public string Codigo { get; set; }
        public string Descricao { get; set; }
        public string Ean { get; set; }
        public string UN { get; set; }
        public string Lote { get; set; }
        public bool Controlado { get; set; }
        public int Quantidade { get; set; }
        public int QuantAut { get; set; }
        public int QuantEmb { get; set; }
        public decimal PMaximo { get; set; }
        public decimal ValorBase { get; set; }
        public decimal ValorSubs { get; set; }
        public decimal ValorLiq { get; set; }
        public decimal PrecoFP { get; set; }
        public decimal PrecoCad { get; set; }
        public int TipoPreco { get; set; }
        public int CodPrecificacao { get; set; }
        public int CodVendedor { get; set; }
    }

    public class Convenio
    {
        public string Codigo { get; set; }
        public string Descricao { get; set; }
    }

    public class tCartao
    {
        public string NumCartao { get; set; }
    }

    public class DadosEntrega
    {
        public long NumPrevenda { get; set; }
        public int CodLoja { get; set; }
        public string Contato { get; set; }
        public string Telefone { get; set; }
        public string Endereco { get; set; }
        public string Bairro { get; set; }
        public int Cidade { get; set; }
        public int CodFormaPagto { get; set; }
        public decimal TaxaEntrega { get; set; }
        public decimal TrocoP { get; set; }
        public bool Trocado { get; set; }
    }

    public class DadosDevolucao
    {
        public long NumPrevenda { get; set; }
        public int CodLoja { get; set; }
        public bool IsDevolucao { get; set; }
        public int CodVendedor { get; set; }
        public decimal Valor { get; set; }
    }

    public class DadosFechamento
    {
        public long NumPrevenda { get; set; }
        public int CodLoja { get; set; }
        public int CodFormaPagto { get; set; }
        public string Descricao { get; set; }
        public decimal Valor { get; set; }
    }
}

namespace PBM
{
    /// <summary>Shared settings and caches of the library. The connection comes from the host's configuration (appSettings "Conexao", "CodEmpresa", "sqlProdCbar").</summary>
    public static class _Geral
    {
        public static class ConfiguraWS
        {
            public static string Conexao => System.Configuration.ConfigurationManager.AppSettings["Conexao"];
            public static int CodEmpresa => int.TryParse(System.Configuration.ConfigurationManager.AppSettings["CodEmpresa"], out int c) ? c : 0;
            public static string sqlProdCbar => System.Configuration.ConfigurationManager.AppSettings["sqlProdCbar"];
        }

        /// <summary>Agreements already read, by PBM code.</summary>
        public static Dictionary<int, List<Convenio>> Convenios = new Dictionary<int, List<Convenio>>();

        public static Convenio BuscaConvenio(int CodPBM, string CodConvenio)
        {
            List<Convenio> lista;
            if (Convenios.TryGetValue(CodPBM, out lista))
                return lista.Find(c => c.Codigo == CodConvenio);
            return null;
        }

        public static string LimparCaracteres(string texto)
        {
            return texto == null ? null : new string(Array.FindAll(texto.ToCharArray(), char.IsLetterOrDigit));
        }
    }
}

namespace PBM.FPop
{
    /// <summary>The client proxy of the Farmácia Popular authorisation service (declared by 002's rptNFe, not called).</summary>
    public class ServicoSolicitacaoWSService : System.Web.Services.Protocols.SoapHttpClientProtocol
    {
    }
}
