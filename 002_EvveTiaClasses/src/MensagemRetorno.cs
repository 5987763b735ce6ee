/// <summary>
/// Holds a status code and message for a result, and Erro maps HTTP codes 302, 400, 403, 404 and
/// 408 to fixed Portuguese messages, leaving id at its default.
/// </summary>
public class MensagemRetorno
{
    public int id { get; set; }
    public int status { get; set; }
    public string mensagem { get; set; }
    public static MensagemRetorno Erro(int code)
    {
        // Listed codes keep their own value as status; any other, such as 500, gets status 0 and a
        // generic message, dropping the original code.
        if (code == 302) return new MensagemRetorno() { status = code, mensagem = "RETORNO 302: URL NÃO ENCONTRADA" };
        else if (code == 400) return new MensagemRetorno() { status = code, mensagem = "RETORNO 400: NÃO FOI POSSIVEL FAZER A REQUISIÇÃO, COMUNIQUE AO SUPORTE TÉCNICO" };
        else if (code == 403) return new MensagemRetorno() { status = code, mensagem = "RETORNO 403: CLIENTE SEM ACESSO AO RECURSO" };
        else if (code == 404) return new MensagemRetorno() { status = code, mensagem = "RETORNO 404: O SERVIDOR NÃO ENCONTROU O RECURSO SOLICITADO" };
        else if (code == 408) return new MensagemRetorno() { status = code, mensagem = "RETORNO 408: TEMPO LIMITE EXPIRADO" };
        else return new MensagemRetorno() { status = 0, mensagem = "NÃO FOI POSSÍVEL REALIZAR O ENVIO PARA RMD" };
    }
}
