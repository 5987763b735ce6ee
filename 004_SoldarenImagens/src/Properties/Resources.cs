using System.Drawing;

namespace Soldaren.Imagens.Properties
{
    /// <summary>Resources of the catalogue: blank placeholder pictures (1x1) and icons (16x16), one per name.</summary>
    internal static class Resources
    {
        private static Bitmap Blank() => new Bitmap(1, 1);

        private static Icon BlankIcon() => Icon.FromHandle(new Bitmap(16, 16).GetHicon());

        internal static Bitmap Agenda => Blank();
        internal static Bitmap Anterior => Blank();
        internal static Bitmap Anterior16 => Blank();
        internal static Icon ArquivaAddico => BlankIcon();
        internal static Icon Arquivokico => BlankIcon();
        internal static Icon Balanco => BlankIcon();
        internal static Bitmap Bloqueio => Blank();
        internal static Icon CaixaAddico => BlankIcon();
        internal static Icon CaixaExclico => BlankIcon();
        internal static Icon Caixasico => BlankIcon();
        internal static Icon Caodvendedor => BlankIcon();
        internal static Icon Clendarioico => BlankIcon();
        internal static Icon Conf16 => BlankIcon();
        internal static Icon ConfCaixaico => BlankIcon();
        internal static Bitmap Confirm => Blank();
        internal static Icon Controleico => BlankIcon();
        internal static Icon Del16 => BlankIcon();
        internal static Icon Docsico => BlankIcon();
        internal static Bitmap Documentos => Blank();
        internal static Bitmap Download => Blank();
        internal static Icon Emailico => BlankIcon();
        internal static Icon EscArqico => BlankIcon();
        internal static Icon Esperaico => BlankIcon();
        internal static Icon Etiquetaico => BlankIcon();
        internal static Icon Etq2ico => BlankIcon();
        internal static Bitmap Excel__2_ => Blank();
        internal static Bitmap Exclamation => Blank();
        internal static Icon Faserico => BlankIcon();
        internal static Icon Fornico => BlankIcon();
        internal static Bitmap Gerar32_32 => Blank();
        internal static Bitmap Imprimir => Blank();
        internal static Bitmap Imprimir32_32 => Blank();
        internal static Bitmap Information => Blank();
        internal static Bitmap Log_Off => Blank();
        internal static Icon Modeico => BlankIcon();
        internal static Bitmap Orcamento => Blank();
        internal static Bitmap PaineldeControle => Blank();
        internal static Icon Pastaico => BlankIcon();
        internal static Bitmap Pesquisa => Blank();
        internal static Icon Pessico => BlankIcon();
        internal static Bitmap Pessoas => Blank();
        internal static Bitmap PicGridInactiveSelected => Blank();
        internal static Bitmap PicGridSelected => Blank();
        internal static Bitmap Primeira => Blank();
        internal static Bitmap Process => Blank();
        internal static Bitmap Process2 => Blank();
        internal static Bitmap Processar => Blank();
        internal static Icon Prod1ico => BlankIcon();
        internal static Icon ProdOpenico => BlankIcon();
        internal static Icon Project8 => BlankIcon();
        internal static Bitmap Proxima => Blank();
        internal static Bitmap Proximo => Blank();
        internal static Bitmap Question => Blank();
        internal static Icon Remico => BlankIcon();
        internal static Bitmap SaveVST => Blank();
        internal static Icon Separarico => BlankIcon();
        internal static Bitmap Symbol_AddVST => Blank();
        internal static Bitmap Symbol_DeleteVST => Blank();
        internal static Bitmap ULtima => Blank();
        internal static Bitmap UndoVST2 => Blank();
        internal static Bitmap Usuarios => Blank();
        internal static Bitmap Usuarios128 => Blank();
        internal static Bitmap _imagens_Progresso => Blank();
        internal static Icon cadempresa => BlankIcon();
        internal static Bitmap caixa => Blank();
        internal static Bitmap caixa_com_seta => Blank();
        internal static Icon caixabaixico => BlankIcon();
        internal static Bitmap calcular => Blank();
        internal static Icon carrinho2ico => BlankIcon();
        internal static Icon cestaAddico => BlankIcon();
        internal static Icon cestaico => BlankIcon();
        internal static Bitmap cofiguracao32_32 => Blank();
        internal static Bitmap configuracao => Blank();
        internal static Bitmap confirmar32_32 => Blank();
        internal static Bitmap descrisao => Blank();
        internal static Bitmap document => Blank();
        internal static Bitmap excluir32_32 => Blank();
        internal static Bitmap grafico_colunas => Blank();
        internal static Bitmap grafico_redondo => Blank();
        internal static Bitmap livro => Blank();
        internal static Bitmap lixeira => Blank();
        internal static Bitmap novo => Blank();
        internal static Bitmap pasta_com_setas => Blank();
        internal static Bitmap pedidos => Blank();
        internal static Bitmap pesquisa_livro => Blank();
        internal static Bitmap transmisao => Blank();
        internal static Bitmap unir => Blank();
    }
}
