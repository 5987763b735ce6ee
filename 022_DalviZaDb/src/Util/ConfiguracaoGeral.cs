/*
 * Exposes stored settings as read-only string properties. Each getter passes its own name, through
 * nameof, to Valor, which forwards it to DataBaseExtensoes.GetConfiguracaoGeral and returns the
 * result. The class keeps no values, so every property access asks again and sees any change made
 * since the last read. A value a caller reads once and keeps will not follow later changes.
 */
namespace DalviZa.Util
{
    /// <summary>
    /// Settings of SoldarenNEW..ConfigGeral, each read by its key when asked ("" when unset).
    /// </summary>
    public static class ConfiguracaoGeral
    {
        /// <summary>
        /// Every property goes through this one method, so how settings are looked up is changed
        /// here. Each property's key is simply the text of its own identifier.
        /// </summary>
        private static string Valor(string chave) => DalviZa.Db.DataBaseExtensoes.GetConfiguracaoGeral(chave);

        /// <summary>
        /// nameof yields the identifier exactly as written, so this property reads the key
        /// "ATUALIZACAOAUTOMATICAPISCOFINS". Renaming a property therefore changes the key it
        /// reads.
        /// </summary>
        public static string ATUALIZACAOAUTOMATICAPISCOFINS => Valor(nameof(ATUALIZACAOAUTOMATICAPISCOFINS));
        public static string ATUALIZACAOAUTOMATICAPRODSUBSTTRIB => Valor(nameof(ATUALIZACAOAUTOMATICAPRODSUBSTTRIB));
        public static string CENTROCUSTOALUGUEL => Valor(nameof(CENTROCUSTOALUGUEL));
        public static string CENTROCUSTOENERGIA => Valor(nameof(CENTROCUSTOENERGIA));
        public static string C_FAIXACADCLI => Valor(nameof(C_FAIXACADCLI));
        public static string C_FAIXACONV => Valor(nameof(C_FAIXACONV));
        public static string C_FAIXAFORNECE => Valor(nameof(C_FAIXAFORNECE));
        /// <summary>
        /// The trailing underscore is part of the identifier, so the key passed on is
        /// "C_NUMULTEMAIL_", underscore included.
        /// </summary>
        public static string C_NUMULTEMAIL_ => Valor(nameof(C_NUMULTEMAIL_));
        /// <summary>
        /// Like every setting here, this comes back as text. A caller that wants a date, number or
        /// flag must convert it and must handle the empty string returned for an unset key.
        /// </summary>
        public static string D_DATAULTVALIDACAO => Valor(nameof(D_DATAULTVALIDACAO));
        public static string F_CLOSEUPFTP => Valor(nameof(F_CLOSEUPFTP));
        public static string F_CLOSEUPNUMCAD => Valor(nameof(F_CLOSEUPNUMCAD));
        public static string F_CLOSEUPNUMCADRECEITAS => Valor(nameof(F_CLOSEUPNUMCADRECEITAS));
        public static string F_CLOSEUPSENHA => Valor(nameof(F_CLOSEUPSENHA));
        public static string F_CLOSEUPUSUARIO => Valor(nameof(F_CLOSEUPUSUARIO));
        public static string IMSFTP => Valor(nameof(IMSFTP));
        /// <summary>
        /// nameof keeps the mixed case, so the key sent is "IMSNumCad" and not an upper-case form.
        /// Whether the lookup ignores case is up to GetConfiguracaoGeral.
        /// </summary>
        public static string IMSNumCad => Valor(nameof(IMSNumCad));
        public static string IMSSENHA => Valor(nameof(IMSSENHA));
        public static string IMSUSUARIO => Valor(nameof(IMSUSUARIO));
        public static string NFE_EXT_DEB_TRIB_COD_PROD => Valor(nameof(NFE_EXT_DEB_TRIB_COD_PROD));
        public static string PRECOHOSPITALAR => Valor(nameof(PRECOHOSPITALAR));
        public static string S_HOMOLOGACAOCONSULTORIATRIBUTARIA => Valor(nameof(S_HOMOLOGACAOCONSULTORIATRIBUTARIA));
        public static string S_LIMITEMAXPRODUTOSCONSULTAIMENDES => Valor(nameof(S_LIMITEMAXPRODUTOSCONSULTAIMENDES));
        public static string S_SALVEARQUIVOSIMENDES => Valor(nameof(S_SALVEARQUIVOSIMENDES));
        public static string V_SITUACAO => Valor(nameof(V_SITUACAO));
        public static string W_ALTERAPRECOSBASE => Valor(nameof(W_ALTERAPRECOSBASE));
        public static string W_ARQGERADOCAIXA => Valor(nameof(W_ARQGERADOCAIXA));
        public static string W_AUTORIZACAO_DATA_COMPRA => Valor(nameof(W_AUTORIZACAO_DATA_COMPRA));
        public static string W_CONTRESTLOTE => Valor(nameof(W_CONTRESTLOTE));
        public static string W_CUPOMREGARGA => Valor(nameof(W_CUPOMREGARGA));
        public static string W_DIRETORIOACBR => Valor(nameof(W_DIRETORIOACBR));
        public static string W_DIRETORIONFE => Valor(nameof(W_DIRETORIONFE));
        public static string W_DIRETORIO_ARQUIVOS_MOVIMENTACOES_CLOSEUP => Valor(nameof(W_DIRETORIO_ARQUIVOS_MOVIMENTACOES_CLOSEUP));
        public static string W_DIRETORIO_ARQUIVOS_MOVIMENTACOES_IMS => Valor(nameof(W_DIRETORIO_ARQUIVOS_MOVIMENTACOES_IMS));
        public static string W_DIRETORIO_ARQUIVOS_RECEITAS_CLOSEUP => Valor(nameof(W_DIRETORIO_ARQUIVOS_RECEITAS_CLOSEUP));
        public static string W_DIRETORIO_ARQUIVOS_RECEITAS_IMS => Valor(nameof(W_DIRETORIO_ARQUIVOS_RECEITAS_IMS));
        public static string W_EXCESSOESMETAS => Valor(nameof(W_EXCESSOESMETAS));
        public static string W_EXCLFORNECEPRECIFICACAO => Valor(nameof(W_EXCLFORNECEPRECIFICACAO));
        public static string W_FILTRARCANCELADOS => Valor(nameof(W_FILTRARCANCELADOS));
        public static string W_MESVALIDADERECEBIMENTO => Valor(nameof(W_MESVALIDADERECEBIMENTO));
        public static string W_MODOIMPETIQUETA => Valor(nameof(W_MODOIMPETIQUETA));
        public static string W_NAOEXIBCANCALL => Valor(nameof(W_NAOEXIBCANCALL));
        public static string W_NCPROMPRCAD => Valor(nameof(W_NCPROMPRCAD));
        public static string W_NOMEIMPETIQ => Valor(nameof(W_NOMEIMPETIQ));
        public static string W_PRODUTODET => Valor(nameof(W_PRODUTODET));
        public static string W_ULTCARGARECARGA => Valor(nameof(W_ULTCARGARECARGA));
        public static string W_USACOMISSAOVENDA => Valor(nameof(W_USACOMISSAOVENDA));
        /// <summary>
        /// To add a setting, add one more line of this shape. The property name must equal the
        /// stored key, since there is no other mapping.
        /// </summary>
        public static string W_VIASRECARGA => Valor(nameof(W_VIASRECARGA));
    }
}
