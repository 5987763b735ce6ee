/*
 * Queries the DESCRPRODUTOS service by product description and defines the shape of its answer.
 * ConsulteProdutoNaImendesPelaDescricao validates, looks up the current store's company, and sends
 * the CNPJ and description through EnvioDeJsonParaIMendes. It returns the id and description pairs
 * it receives.
 */
using EvveTia.Classes.Geral;
using System;
using System.Collections.Generic;

namespace EvveTia.Classes.iMendes.Servicos.DescrProdutos
{
    #region ClasseEnvioIMendes

    public class DescrProdutos : ServicoImendes, IServicoImendes
    {
        #region Obrigatorios
        public EnumTipoDeServicoIMendes enumTipoDeServicoImendes { get; set; }

        public EnumTipoDeConsultaIMendes enumTipoDeConsultaImendes { get;set; }
        #endregion Obrigatorios

        public DescrProdutos()
        {
            enumTipoDeServicoImendes = EnumTipoDeServicoIMendes.DescrProdutos;
            enumTipoDeConsultaImendes = EnumTipoDeConsultaIMendes.ConsultaEnviaRecebeDados;
            nomeServico = "DESCRPRODUTOS";
        }

        public List<produto> ConsulteProdutoNaImendesPelaDescricao(string descricaoDoProdutoDesejado)
        {
            RetornoDescrProdutos retornoDescrProdutos = null;

            try
            {
                // Validation runs before any request is built, so a failure here sends nothing.
                ValidadorDeDadosImendes.ValideDadosParaConsultarImendes();

                EmpresaNf empresa = EmpresaNf.GetFindEmpresa(Geral.Geral.NumeroLoja);

                // Pipe-separated, for example cnpj|ARROZ 5KG, with the description inserted as
                // given.
                dados = $"{empresa.Cnpj}|{descricaoDoProdutoDesejado}";
                EnvioDeJsonParaIMendes envioDeJsonParaIMendes = new EnvioDeJsonParaIMendes();
                retornoDescrProdutos = envioDeJsonParaIMendes.EnviarJsonParaIMendes<RetornoDescrProdutos>(this);

                if (retornoDescrProdutos != null)
                {
                    // A message alone is not an error. It becomes a ValidacaoImendesException only
                    // when no products came back; otherwise the products are returned and the
                    // message is ignored.
                    if (!string.IsNullOrWhiteSpace(retornoDescrProdutos.cabecalho.mensagem))
                    {
                        if (retornoDescrProdutos.produto.Count == 0)
                            throw new ValidacaoImendesException(retornoDescrProdutos.cabecalho.mensagem);
                    }
                }

                // If the service returned nothing, retornoDescrProdutos is null here and an
                // empty list is returned.
                return retornoDescrProdutos?.produto ?? new List<produto>();
            }
            catch (Exception e)
            {
                throw e;
            }

        }

    }
    #endregion ClasseEnvioIMendes

    #region ClassesRetornoIMendes

    public class cabecalho
    {
        public string CNPJ { get; set; }
        public string produtosRetornados { get; set; }
        public string mensagem { get; set; }
    }

    /// <summary>
    /// One match from the service, with its id and description as strings.
    /// </summary>
    public class produto
    {
        public string id { get; set; }
        public string descricao { get; set; }
    }

    /// <summary>
    /// Deserialization target passed to EnviarJsonParaIMendes.
    /// </summary>
    public class RetornoDescrProdutos
    {
        public cabecalho cabecalho { get; set; }
        public List<produto> produto { get; set; }
    }

    #endregion ClassesRetornoIMendes
}
