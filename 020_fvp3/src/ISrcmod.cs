/*
 * Guid-tagged interface pair for the Srcmod component and its host. It covers setup (lexer library
 * path, locale, view toggles, size), editing and clipboard actions with Can* queries, search,
 * printing, saving, and export to HTML or RTF. State messages come back through
 * ISrcmodHost.OnStateUpdated.
 */
using System;
using System.Runtime.InteropServices;
using BranoMex.Hydra;
using BranoMex.Hydra.CrossPlatform;

namespace fvp3
{
    [Guid("55303750-8096-4F1D-A05F-C35D954C2FE7")]
    public interface ISrcmod : IHYCrossPlatformInterface
    {
        void SetHost([MarshalAs(UnmanagedType.Interface)] ISrcmodHost srcmodHost);
        void SetLexerLibPath(string lexerPath);
        void SetLocale(int code);
        /// <summary>
        /// Five independent view switches applied in one call.
        /// </summary>
        void SetViewOptions(bool syntaxTree, bool lineNumbers, bool ruler, bool codeFolding, bool wordWrap);
        bool Undo();
        bool Redo();
        bool Cut();
        bool Copy();
        bool Paste();
        bool SelectAll();
        bool CanUndo();
        bool CanRedo();
        bool CanCut();
        bool CanCopy();
        bool CanPaste();
        bool OpenFile(string filePath);
        bool OpenSearch();
        bool CanFindNext();
        bool FindNext();
        bool Print();
        bool Modified();
        bool Save(string filePath);
        bool ExportToHtml(string filePath);
        bool ExportToRtf(string filePath);
        bool CloseDialogs();
        void SetSize(int w, int h);
        /// <summary>
        /// The syntax tree pane width can be both set and read back.
        /// </summary>
        void SetSyntaxTreeWidth(int w);
        int GetSyntaxTreeWidth();
    }

    [Guid("1c02856e-f280-4199-ab50-74b765620426")]
    public interface ISrcmodHost : IHYCrossPlatformInterface
    {
        void OnStateUpdated(string msg);
    }
}
