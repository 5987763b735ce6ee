/*
 * Gives typed access to the pictures and icons embedded in the assembly through one shared
 * ResourceManager. Each property looks up its entry under its own name, via nameof, on every read,
 * and casts the result to Bitmap or Icon; nothing here caches what comes back. Renaming a property
 * therefore changes the key it asks for, and the resx entry has to be renamed with it.
 */
using System.Drawing;
using System.Resources;

namespace Soldaren.Imagens.Properties
{
    /// <summary>Resources of the catalogue (Resources.resx): blank placeholder pictures and icons, one per name.</summary>
    internal static class Resources
    {
        /// <summary>
        /// Created once when the class is first used. The base name must match the embedded
        /// resource's manifest name; otherwise the first lookup throws
        /// MissingManifestResourceException.
        /// </summary>
        internal static ResourceManager ResourceManager { get; } = new ResourceManager("Soldaren.Imagens.Properties.Resources", typeof(Resources).Assembly);

        /// <summary>
        /// GetObject returns null for a name not in the resource set, and null casts without error,
        /// so a missing entry shows up as a null image; an entry of another type throws
        /// InvalidCastException here.
        /// </summary>
        private static Bitmap GetBitmap(string name) => (Bitmap)ResourceManager.GetObject(name);

        /// <summary>
        /// Same lookup as GetBitmap, but an entry that isn't an Icon fails the cast.
        /// </summary>
        private static Icon GetIcon(string name) => (Icon)ResourceManager.GetObject(name);

        /// <summary>
        /// nameof yields exactly the property's identifier, so each key matches the property name
        /// character for character.
        /// </summary>
        internal static Bitmap Agenda => GetBitmap(nameof(Agenda));
        internal static Bitmap Anterior => GetBitmap(nameof(Anterior));
        internal static Bitmap Anterior16 => GetBitmap(nameof(Anterior16));
        /// <summary>
        /// Icon properties must point at entries stored as icons; pointing one at a bitmap entry
        /// throws on first read.
        /// </summary>
        internal static Icon ArquivaAddico => GetIcon(nameof(ArquivaAddico));
        internal static Icon Arquivokico => GetIcon(nameof(Arquivokico));
        internal static Icon Balanco => GetIcon(nameof(Balanco));
        internal static Bitmap Bloqueio => GetBitmap(nameof(Bloqueio));
        internal static Icon CaixaAddico => GetIcon(nameof(CaixaAddico));
        internal static Icon CaixaExclico => GetIcon(nameof(CaixaExclico));
        internal static Icon Caixasico => GetIcon(nameof(Caixasico));
        internal static Icon Caodvendedor => GetIcon(nameof(Caodvendedor));
        internal static Icon Clendarioico => GetIcon(nameof(Clendarioico));
        internal static Icon Conf16 => GetIcon(nameof(Conf16));
        internal static Icon ConfCaixaico => GetIcon(nameof(ConfCaixaico));
        internal static Bitmap Confirm => GetBitmap(nameof(Confirm));
        internal static Icon Controleico => GetIcon(nameof(Controleico));
        internal static Icon Del16 => GetIcon(nameof(Del16));
        internal static Icon Docsico => GetIcon(nameof(Docsico));
        internal static Bitmap Documentos => GetBitmap(nameof(Documentos));
        internal static Bitmap Download => GetBitmap(nameof(Download));
        internal static Icon Emailico => GetIcon(nameof(Emailico));
        internal static Icon EscArqico => GetIcon(nameof(EscArqico));
        internal static Icon Esperaico => GetIcon(nameof(Esperaico));
        internal static Icon Etiquetaico => GetIcon(nameof(Etiquetaico));
        internal static Icon Etq2ico => GetIcon(nameof(Etq2ico));
        /// <summary>
        /// The key is the identifier exactly as written, Excel__2_, underscores included, so the
        /// resx entry must carry that name.
        /// </summary>
        internal static Bitmap Excel__2_ => GetBitmap(nameof(Excel__2_));
        internal static Bitmap Exclamation => GetBitmap(nameof(Exclamation));
        internal static Icon Faserico => GetIcon(nameof(Faserico));
        internal static Icon Fornico => GetIcon(nameof(Fornico));
        internal static Bitmap Gerar32_32 => GetBitmap(nameof(Gerar32_32));
        internal static Bitmap Imprimir => GetBitmap(nameof(Imprimir));
        internal static Bitmap Imprimir32_32 => GetBitmap(nameof(Imprimir32_32));
        internal static Bitmap Information => GetBitmap(nameof(Information));
        internal static Bitmap Log_Off => GetBitmap(nameof(Log_Off));
        internal static Icon Modeico => GetIcon(nameof(Modeico));
        internal static Bitmap Orcamento => GetBitmap(nameof(Orcamento));
        internal static Bitmap PaineldeControle => GetBitmap(nameof(PaineldeControle));
        internal static Icon Pastaico => GetIcon(nameof(Pastaico));
        internal static Bitmap Pesquisa => GetBitmap(nameof(Pesquisa));
        internal static Icon Pessico => GetIcon(nameof(Pessico));
        internal static Bitmap Pessoas => GetBitmap(nameof(Pessoas));
        internal static Bitmap PicGridInactiveSelected => GetBitmap(nameof(PicGridInactiveSelected));
        internal static Bitmap PicGridSelected => GetBitmap(nameof(PicGridSelected));
        internal static Bitmap Primeira => GetBitmap(nameof(Primeira));
        internal static Bitmap Process => GetBitmap(nameof(Process));
        internal static Bitmap Process2 => GetBitmap(nameof(Process2));
        internal static Bitmap Processar => GetBitmap(nameof(Processar));
        internal static Icon Prod1ico => GetIcon(nameof(Prod1ico));
        internal static Icon ProdOpenico => GetIcon(nameof(ProdOpenico));
        internal static Icon Project8 => GetIcon(nameof(Project8));
        internal static Bitmap Proxima => GetBitmap(nameof(Proxima));
        internal static Bitmap Proximo => GetBitmap(nameof(Proximo));
        internal static Bitmap Question => GetBitmap(nameof(Question));
        internal static Icon Remico => GetIcon(nameof(Remico));
        internal static Bitmap SaveVST => GetBitmap(nameof(SaveVST));
        internal static Icon Separarico => GetIcon(nameof(Separarico));
        internal static Bitmap Symbol_AddVST => GetBitmap(nameof(Symbol_AddVST));
        internal static Bitmap Symbol_DeleteVST => GetBitmap(nameof(Symbol_DeleteVST));
        /// <summary>
        /// Lookups are case-sensitive by default, since IgnoreCase is never set, so ULtima must
        /// match the resx casing exactly.
        /// </summary>
        internal static Bitmap ULtima => GetBitmap(nameof(ULtima));
        internal static Bitmap UndoVST2 => GetBitmap(nameof(UndoVST2));
        internal static Bitmap Usuarios => GetBitmap(nameof(Usuarios));
        internal static Bitmap Usuarios128 => GetBitmap(nameof(Usuarios128));
        /// <summary>
        /// The leading underscore is part of the key as well.
        /// </summary>
        internal static Bitmap _imagens_Progresso => GetBitmap(nameof(_imagens_Progresso));
        /// <summary>
        /// Lowercase names like cadempresa are distinct keys, and their resx entries must use the
        /// same lowercase spelling.
        /// </summary>
        internal static Icon cadempresa => GetIcon(nameof(cadempresa));
        internal static Bitmap caixa => GetBitmap(nameof(caixa));
        internal static Bitmap caixa_com_seta => GetBitmap(nameof(caixa_com_seta));
        internal static Icon caixabaixico => GetIcon(nameof(caixabaixico));
        internal static Bitmap calcular => GetBitmap(nameof(calcular));
        internal static Icon carrinho2ico => GetIcon(nameof(carrinho2ico));
        internal static Icon cestaAddico => GetIcon(nameof(cestaAddico));
        internal static Icon cestaico => GetIcon(nameof(cestaico));
        internal static Bitmap cofiguracao32_32 => GetBitmap(nameof(cofiguracao32_32));
        internal static Bitmap configuracao => GetBitmap(nameof(configuracao));
        internal static Bitmap confirmar32_32 => GetBitmap(nameof(confirmar32_32));
        internal static Bitmap descrisao => GetBitmap(nameof(descrisao));
        internal static Bitmap document => GetBitmap(nameof(document));
        internal static Bitmap excluir32_32 => GetBitmap(nameof(excluir32_32));
        internal static Bitmap grafico_colunas => GetBitmap(nameof(grafico_colunas));
        internal static Bitmap grafico_redondo => GetBitmap(nameof(grafico_redondo));
        internal static Bitmap livro => GetBitmap(nameof(livro));
        internal static Bitmap lixeira => GetBitmap(nameof(lixeira));
        internal static Bitmap novo => GetBitmap(nameof(novo));
        internal static Bitmap pasta_com_setas => GetBitmap(nameof(pasta_com_setas));
        internal static Bitmap pedidos => GetBitmap(nameof(pedidos));
        internal static Bitmap pesquisa_livro => GetBitmap(nameof(pesquisa_livro));
        internal static Bitmap transmisao => GetBitmap(nameof(transmisao));
        /// <summary>
        /// Like every entry, unir is looked up again on each read rather than stored.
        /// </summary>
        internal static Bitmap unir => GetBitmap(nameof(unir));
    }
}
