// Stand-in for DevExpress.XtraRichEdit (rich-text editor and its commands): only the members fvp3
// uses. The control is a plain RichTextBox: it reads and writes RTF and plain text, no other format.
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using DevExpress.Utils.Commands;
using DevExpress.XtraRichEdit.Commands;
using DevExpress.XtraRichEdit.Services;

namespace DevExpress.XtraRichEdit
{
    public partial interface IRichEditControl { }

    public partial class RichEditControl : RichTextBox, IRichEditControl, DevExpress.XtraPrinting.IPrintable
    {
        private readonly Dictionary<Type, object> services = new Dictionary<Type, object>();
        private string fileName;

        public RichEditControl()
        {
            services[typeof(IRichEditCommandFactoryService)] = new RichEditCommandFactoryService(this);
        }

        public DevExpress.LookAndFeel.UserLookAndFeel LookAndFeel { get; } = new DevExpress.LookAndFeel.UserLookAndFeel();

        public new object GetService(Type serviceType)
        {
            object s;
            return services.TryGetValue(serviceType, out s) ? s : null;
        }

        public void ReplaceService<T>(T service) where T : class { services[typeof(T)] = service; }

        public void LoadDocument(string path)
        {
            fileName = path;
            string ext = Path.GetExtension(path).ToLowerInvariant();
            if (ext == ".rtf") LoadFile(path, RichTextBoxStreamType.RichText);
            else Text = ext == ".txt" || ext == ".diz" ? File.ReadAllText(path) : "";
            Modified = false;
        }

        public void SaveDocument(string path)
        {
            fileName = path;
            // Every extension but .rtf is written as plain text here; the real control picks a
            // format such as .docx from the extension.
            SaveFile(path, string.Equals(Path.GetExtension(path), ".rtf", StringComparison.OrdinalIgnoreCase) ? RichTextBoxStreamType.RichText : RichTextBoxStreamType.PlainText);
            Modified = false;
        }

        public void SaveDocumentAs()
        {
            using (var dlg = new SaveFileDialog { FileName = fileName, Filter = "Rich Text (*.rtf)|*.rtf|Text (*.txt)|*.txt" })
            {
                if (dlg.ShowDialog() == DialogResult.OK) SaveDocument(dlg.FileName);
            }
        }
    }

    internal class RichEditCommandFactoryService : IRichEditCommandFactoryService
    {
        private readonly IRichEditControl control;
        public RichEditCommandFactoryService(IRichEditControl control) { this.control = control; }

        public RichEditCommand CreateCommand(RichEditCommandId id)
        {
            switch (id)
            {
                case RichEditCommandId.FileSave: return new SaveDocumentCommand(control);
                case RichEditCommandId.FileSaveAs: return new SaveDocumentAsCommand(control);
                // Every other id, None included, gives a PrintPreviewCommand here; the real
                // factory builds the command that matches the id.
                default: return new PrintPreviewCommand(control);
            }
        }
    }
}

namespace DevExpress.XtraRichEdit.Services
{
    public partial interface IRichEditCommandFactoryService
    {
        RichEditCommand CreateCommand(RichEditCommandId id);
    }
}

namespace DevExpress.XtraRichEdit.Resources
{
    /// <summary>Stands for the editor's resource namespace, which fvp3 imports but does not use.</summary>
    public static partial class XtraRichEditResources { }
}

namespace DevExpress.XtraRichEdit.Commands
{
    public enum RichEditCommandId { None, FileSave, FileSaveAs, PrintPreview }

    public partial class RichEditCommand : DevExpress.Utils.Commands.Command
    {
        public RichEditCommand(IRichEditControl control) { Control = control; }

        public IRichEditControl Control { get; }
    }

    public partial class SaveDocumentCommand : RichEditCommand
    {
        public SaveDocumentCommand(IRichEditControl control) : base(control) { }
    }

    public partial class SaveDocumentAsCommand : RichEditCommand
    {
        public SaveDocumentAsCommand(IRichEditControl control) : base(control) { }
        protected override void ExecuteCore() { ((RichEditControl)Control).SaveDocumentAs(); }
    }

    public partial class PrintPreviewCommand : RichEditCommand
    {
        public PrintPreviewCommand(IRichEditControl control) : base(control) { }
    }
}
