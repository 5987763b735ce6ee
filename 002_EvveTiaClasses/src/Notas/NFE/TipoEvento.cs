namespace EvveTia.Classes.Notas.NFE {
    /// <remarks/>
    public enum TipoEvento {
        
        /// <remarks/>
        CartaCorrecao = 110110,
        
        /// <remarks/>
        CancelamentoNFe = 110111,
        
        /// <remarks/>
        ConfirmacaoOperacao = 210200,
        
        /// <remarks/>
        CienciaOperacao = 210210,
        
        /// <remarks/>
        DesconhecimentoOperacao = 210220,
        
        /// <remarks/>
        OperacaoNaoRealizada = 210240,
    }
}
