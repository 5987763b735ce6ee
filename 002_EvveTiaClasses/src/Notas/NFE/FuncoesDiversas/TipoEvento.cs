namespace EvveTia.Classes.Notas.NFE.FuncoesDiversas
{
    /// <summary>
    /// Classe para implementar o Tipo de Eventos da NF-e.
    /// </summary>
    public enum TipoEvento
    {
        /// <summary>
        /// Values are the official event type codes sent to the NF-e service and must not change.
        /// </summary>
        CartaCorrecao = 110110,
        CancelamentoNFe = 110111,
        ConfirmacaoOperacao = 210200,
        CienciaOperacao = 210210,
        DesconhecimentoOperacao = 210220,
        OperacaoNaoRealizada = 210240,
    }
}
