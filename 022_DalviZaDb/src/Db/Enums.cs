namespace DalviZa.Db
{
    /// <summary>
    /// Kind of write. Callers spell the members in several ways; spellings with the same meaning
    /// share a value.
    /// </summary>
    public enum eTipoPersistencia
    {
        INSERIR = 0, Inserir = 0, INSERT = 0, Insert = 0, INCLUIR = 0, Incluir = 0, INSERCAO = 0,
        PERSISTENCIA_INCLUIR = 0, Normal = 0, Salvar = 0,
        ALTERAR = 1, Alterar = 1, UPDATE = 1, Update = 1, ATUALIZAR = 1, Atualizar = 1, EDITAR = 1,
        Editar = 1, PersisteAtualizar = 1,
        DELETAR = 2, Deletar = 2, DELETE = 2, Delete = 2, EXCLUIR = 2, Excluir = 2, Apagar = 2,
        PersisteExcluir = 2,
        // Updates the row when its key exists, inserts it otherwise.
        PersisteInserirAtualizar = 3
    }

    /// <summary>
    /// How a write is meant to be replicated to the other stores. Callers spell the members in
    /// several ways; spellings with the same meaning share a value.
    /// </summary>
    public enum eTipoReplicacao
    {
        // No replication.
        Nenhum = 0, NENHUM = 0, Nenhuma = 0, NENHUMA = 0, None = 0, Nao = 0, NAO = 0, NAO_REPLICA = 0,
        NAO_REPLICAR = 0, NaoReplicar = 0, NAOREPLICAR = 0, NUNCA = 0, SemReplicacao = 0,
        IgnorarReplicacao = 0, NAO_ENVIAR = 0, DESCONSIDERAR = 0, SomenteLocal = 0, Local = 0,
        LIVRE_BANCO_LOCAL = 0, DEFAULT = 0, Normal = 0,
        // Replicate.
        REPLICAR = 1, Replicar = 1, Sim = 1, Enviar = 1, Repl = 1, Replica_SQL = 1, Automatico = 1,
        Obrigatorio = 1, Replicacao2 = 1, QUERY = 1,
        Reenviar = 2, REPLIC_REALIZADA = 3, Manual = 4, SINCRONO = 5, JOB = 6, Antes = 7,
        // Targets.
        Todos = 10, Lojas = 11, Loja = 12, FILIAIS = 13, Filial = 14, ATUALIZAR_FILIAIS = 14,
        Matriz = 15, MATRIZ = 15, Master = 16, MasterNetwork = 17, ConcentradoraOuPrincipal = 18,
        ADM = 19, Pdv = 20, comRetaguarda = 21, somenteSincronizadores = 22, Origem_E_Loja = 23,
        Loja_Especifico = 24, SALVAR_ENVIAR_ESPECIFICA = 24, REPLICA_EMPRESA_SEMPRE = 25,
        QUERY_EMPRESA = 26, Propria = 27, Priorizada = 28, Unica = 29, GeraUnica = 30,
        Pessoa = 31, Favoritos = 32, REPLICACAO_BARTER = 33,
        DESCONSIDERAR_SALVAR_COM_TRIGGER_FUNCTION_INSERT = 34,
        // Kinds of command.
        INSERT = 40, INSERIR = 40, UPDATE = 41, ATUALIZAR = 41, DELETAR = 42
    }
}
