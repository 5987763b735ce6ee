/*
 * Turns a service HTTP status into the Portuguese text used as the message of the exceptions
 * OPTMetodos throws. The enum values equal the HTTP numbers, so casting response.StatusCode lands
 * on the matching member, e.g. 404 on NAO_ENCONTRADO_VERIFIQUE_URL.
 */
using System.ComponentModel;
using DalviZa.Util;

namespace ZalbeBex.Integradores.ObjectProTecnologia
{
    public static class TrataRetornoErro
    {
        /// <summary>
        /// Passes the code to the GetDescription extension from DalviZa.Util; a status with no
        /// member here, such as 429, arrives as an unnamed enum value.
        /// </summary>
        public static string RetornaErroStatusOPT(StatusCodeRetorno codigoErro)
        {
            return codigoErro.GetDescription();
        }
    }

    public enum StatusCodeRetorno
    {
        /// <summary>
        /// The 2xx members can still become error messages: the product lookup throws on 201 to
        /// 204, and the sale post on anything but 202.
        /// </summary>
        [Description("Irá exibir conteúdo")]
        SUCESSO = 200,

        [Description("Criado/Atualizado\t")]
        CRIADO_ATUALIZADO = 201,

        [Description("Aceito/Autorizado")]
        ACEITO_AUTORIZADO = 202,

        [Description("Não autorizado")]
        NAO_AUTORIZADO = 203,

        [Description("Não existe conteúdo")]
        NAO_DISPONIVEL = 204,

        [Description("Movido")]
        MOVIDO = 301,

        [Description("Parâmetros Inválidos")]
        PARAMETRO_INVALIDO = 400,

        [Description("Acesso não autorizado")]
        ACESSO_NAO_AUTORIZADO = 401,

        [Description("Pagamento necessário")]
        PAGAMENTO_NECESSARIO = 402,

        [Description("Proibido")]
        PROIBIDO = 403,

        [Description("Não encontrado, verifique a URL")]
        NAO_ENCONTRADO_VERIFIQUE_URL = 404,

        [Description("Método não permitido")]
        METODO_NAO_PERMITIDO = 405,

        [Description("Não executado")]
        NAO_EXECUTADO = 406,

        /// <summary>
        /// This timeout belongs to the service; the HttpClients in OPTMetodos keep their default.
        /// </summary>
        [Description("Tempo esgotado[Timeout] (O timeout de todos os métodos é 15 segundos)")]
        TEMPO_ESGOTADO = 408,

        [Description("Conflito de regras")]
        CONFLITO_DE_REGRAS = 409,

        [Description("Url Obsoleta")]
        URL_OBSOLETA = 410,

        [Description("Falha na pré-condição\t")]
        FALHA_PRE_CONDICAO = 412,


        [Description("Erro interno do servidor")]
        ERRO_INTERNO_DO_SERVIDOR = 500,

        [Description("Recurso não implementado")]
        RECURSO_NAO_IMPLEMENTADO = 501,

        [Description("Gateway Inválido")]
        GATEWAY_INVALIDO = 502,

        [Description("erviço indisponível")]
        SERVICO_INDISPONIVEL = 503,
    }
}
