/*
 * Exposes the program's embedded pictures through one static facade, so callers ask for
 * Icones.Gravar or Icones.IconConfirm instead of touching the generated Properties.Resources class
 * directly. Every member is a get-only expression-bodied property that forwards to one resource
 * entry, so the class holds no state of its own and no call order matters. Most members return
 * Bitmap, while those typed Icon return System.Drawing.Icon values. The public name often differs
 * from the resource key it reads, so this mapping is the one place to update when a resource is
 * renamed.
 */
using System.Drawing;

namespace Soldaren.Imagens
{
    public static class Icones
    {
        /// <summary>
        /// Nothing is cached in this class: each read of a property calls the resource accessor
        /// again, so a caller that uses the same picture repeatedly can keep the returned reference
        /// itself.
        /// </summary>
        public static Bitmap Gravar => Properties.Resources.SaveVST;

        public static Bitmap Agenda => Properties.Resources.Agenda;

        public static Bitmap Log_Off => Properties.Resources.Log_Off;

        public static Bitmap Orcamento => Properties.Resources.Orcamento;

        public static Bitmap Pesquisa => Properties.Resources.Pesquisa;

        public static Bitmap Pessoas => Properties.Resources.Pessoas;

        public static Bitmap Confirm => Properties.Resources.Confirm;

        public static Bitmap Exclamation => Properties.Resources.Exclamation;

        public static Bitmap Information => Properties.Resources.Information;

        public static Bitmap Bloqueio => Properties.Resources.Bloqueio;

        public static Bitmap Question => Properties.Resources.Question;

        /// <summary>
        /// Public names and resource keys diverge in several places, such as Delete reading
        /// Symbol_DeleteVST here, Volta reading UndoVST2 and Folha_Documentos reading document.
        /// Search by the key, not the property name, when tracing a property to its resource entry.
        /// </summary>
        public static Bitmap Delete => Properties.Resources.Symbol_DeleteVST;

        public static Bitmap Usuario => Properties.Resources.Usuarios;

        public static Bitmap Documentos => Properties.Resources.Documentos;

        public static Bitmap Download => Properties.Resources.Download;

        public static Bitmap Anterior => Properties.Resources.Anterior;

        public static Bitmap Proximo => Properties.Resources.Proximo;

        public static Bitmap PaneldeControle => Properties.Resources.PaineldeControle;

        public static Bitmap Folha_Documentos => Properties.Resources.document;

        public static Bitmap Volta => Properties.Resources.UndoVST2;

        public static Bitmap Caixa => Properties.Resources.caixa;

        public static Bitmap Calcular => Properties.Resources.calcular;

        public static Bitmap Configuracao => Properties.Resources.configuracao;

        public static Bitmap Descrisao => Properties.Resources.descrisao;

        public static Bitmap Grafico_colunas => Properties.Resources.grafico_colunas;

        public static Bitmap Grafico_redondo => Properties.Resources.grafico_redondo;

        public static Bitmap Imprimir => Properties.Resources.Imprimir;

        public static Bitmap Livro => Properties.Resources.livro;

        public static Bitmap Lixeira => Properties.Resources.lixeira;

        public static Bitmap Novo => Properties.Resources.novo;

        public static Bitmap Pedidos => Properties.Resources.pedidos;

        public static Bitmap Pesquisa_livro => Properties.Resources.pesquisa_livro;

        public static Bitmap Processar => Properties.Resources.Processar;

        public static Bitmap Transmisao => Properties.Resources.transmisao;

        public static Bitmap Unir => Properties.Resources.unir;

        public static Bitmap Caixa_com_seta => Properties.Resources.caixa_com_seta;

        public static Bitmap Pasta_com_setas => Properties.Resources.pasta_com_setas;

        public static Bitmap Add => Properties.Resources.Symbol_AddVST;

        /// <summary>
        /// The members ending in 32_32 read their own keys, so Configuracao32_32 and Configuracao
        /// return different resource entries rather than sharing one.
        /// </summary>
        public static Bitmap Configuracao32_32 => Properties.Resources.cofiguracao32_32;

        public static Bitmap Confirmar32_32 => Properties.Resources.confirmar32_32;

        public static Bitmap Excluirr32_32 => Properties.Resources.excluir32_32;

        public static Bitmap Gerar32_32 => Properties.Resources.Gerar32_32;

        public static Bitmap Imprimir32_32 => Properties.Resources.Imprimir32_32;

        /// <summary>
        /// Each property's declared type must match what its resource entry holds, because no
        /// conversion or cast is applied here. Excel is a Bitmap while the next two members are
        /// Icon, and a mismatch would fail at compile time.
        /// </summary>
        public static Bitmap Excel => Properties.Resources.Excel__2_;

        /// <summary>
        /// Icon and Bitmap members are interleaved from here on, with Process going back to Bitmap,
        /// so check each declaration's type rather than judging by position.
        /// </summary>
        public static Icon IconConfirm => Properties.Resources.Conf16;

        public static Icon IconExclui => Properties.Resources.Del16;

        public static Bitmap Process => Properties.Resources.Process;

        public static Bitmap Process16 => Properties.Resources.Process2;

        /// <summary>
        /// Ulima16 reads the key ULtima, and with Anterior16, Proximo16 and Primeira16 it forms a
        /// group whose public names carry a 16 suffix while most of their keys do not.
        /// </summary>
        public static Bitmap Ulima16 => Properties.Resources.ULtima;

        public static Bitmap Imagem_Progress => Properties.Resources._imagens_Progresso;

        public static Bitmap Anterior16 => Properties.Resources.Anterior16;

        public static Bitmap Proximo16 => Properties.Resources.Proxima;

        public static Bitmap Primeira16 => Properties.Resources.Primeira;

        /// <summary>
        /// From here to the end of the class every member returns Icon. Keys such as Separarico
        /// behind Graficoico and Project8 behind CadCodicaoico do not repeat the public name, so
        /// keep these pairings intact when editing.
        /// </summary>
        public static Icon CadPessosico => Properties.Resources.Pessico;

        public static Icon CadEmailIco => Properties.Resources.Emailico;

        public static Icon CadFornecedorico => Properties.Resources.Fornico;

        public static Icon Esperaico => Properties.Resources.Esperaico;

        public static Icon AdicionarArquvoico => Properties.Resources.ArquivaAddico;

        public static Icon ArquivoConfirmico => Properties.Resources.Arquivokico;

        public static Icon PrudutoAddico => Properties.Resources.CaixaAddico;

        public static Icon ProdutoBaixaico => Properties.Resources.caixabaixico;

        public static Icon ProdutoAbetoico => Properties.Resources.ProdOpenico;

        public static Icon Etiquetaico => Properties.Resources.Etiquetaico;

        public static Icon Etiquetaico2 => Properties.Resources.Etq2ico;

        public static Icon Pastaconfigico => Properties.Resources.Faserico;

        public static Icon Produtoconfigico => Properties.Resources.ConfCaixaico;

        public static Icon ProdutosAgrupadosico => Properties.Resources.Caixasico;

        public static Icon Remedioico => Properties.Resources.Remico;

        public static Icon Graficoico => Properties.Resources.Separarico;

        public static Icon CestaCompra => Properties.Resources.cestaico;

        public static Icon Calendarioico => Properties.Resources.Clendarioico;

        public static Icon Documentosico => Properties.Resources.Docsico;

        public static Icon ModelarEtqico => Properties.Resources.Modeico;

        public static Icon Controleico => Properties.Resources.Controleico;

        public static Icon CarrinhoCompraico => Properties.Resources.carrinho2ico;

        public static Icon CestaAddico => Properties.Resources.cestaAddico;

        public static Icon ProdutoSugestaoico => Properties.Resources.CaixaExclico;

        public static Icon Produtoico => Properties.Resources.Prod1ico;

        public static Icon ArquivoEscreverico => Properties.Resources.EscArqico;

        public static Icon Pastaico => Properties.Resources.Pastaico;

        public static Icon CadCodicaoico => Properties.Resources.Project8;

        public static Icon CadEmpresaico => Properties.Resources.cadempresa;

        public static Icon CadVendedorico => Properties.Resources.Caodvendedor;

        public static Icon Balanco => Properties.Resources.Balanco;
    }
}
