namespace EvveTia.Classes.Produtos
{
    /// <summary>How a stock quantity is applied.</summary>
    public enum eTipoAlteracaoEstoque { ADICAO, SUBTRACAO, SUBSTITUICAO }

    public enum TipoMovimentacao { Entrada, Saida }
}
