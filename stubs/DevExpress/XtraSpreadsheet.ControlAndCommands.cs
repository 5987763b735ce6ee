// Stand-in for DevExpress.XtraSpreadsheet (spreadsheet control and its commands): only the members
// fvp3 uses. The control is a plain grid that reads and writes comma-separated text, no other format.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils.Commands;
using DevExpress.XtraSpreadsheet.Commands;
using DevExpress.XtraSpreadsheet.Services;

namespace DevExpress.XtraSpreadsheet
{
    public partial interface ISpreadsheetControl { }

    public partial class SpreadsheetControl : DataGridView, ISpreadsheetControl, DevExpress.XtraPrinting.IPrintable
    {
        private readonly Dictionary<Type, object> services = new Dictionary<Type, object>();
        private string fileName;

        public SpreadsheetControl()
        {
            services[typeof(ISpreadsheetCommandFactoryService)] = new SpreadsheetCommandFactoryService(this);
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
            Rows.Clear();
            Columns.Clear();
            // Any other extension leaves the grid empty with no error, whereas DevExpress opens
            // xlsx, xls and other workbook formats.
            if (!string.Equals(Path.GetExtension(path), ".csv", StringComparison.OrdinalIgnoreCase)) return;
            foreach (string line in File.ReadAllLines(path))
            {
                // Cells are cut at every comma, quotes included, unlike the DevExpress CSV import,
                // which keeps quoted commas in one cell.
                string[] cells = line.Split(',');
                while (ColumnCount < cells.Length) Columns.Add("c" + ColumnCount, ((char)('A' + ColumnCount % 26)).ToString());
                Rows.Add(cells);
            }
        }

        public void SaveDocument(string path)
        {
            fileName = path;
            // Writes comma-separated text whatever the extension, where DevExpress picks the file
            // format from the extension.
            File.WriteAllLines(path, Rows.Cast<DataGridViewRow>().Where(r => !r.IsNewRow)
                .Select(r => string.Join(",", r.Cells.Cast<DataGridViewCell>().Select(c => Convert.ToString(c.Value)))));
        }

        public void SaveDocumentAs()
        {
            using (var dlg = new SaveFileDialog { FileName = fileName, Filter = "CSV (*.csv)|*.csv" })
            {
                if (dlg.ShowDialog() == DialogResult.OK) SaveDocument(dlg.FileName);
            }
        }
    }

    internal class SpreadsheetCommandFactoryService : ISpreadsheetCommandFactoryService
    {
        private readonly ISpreadsheetControl control;
        public SpreadsheetCommandFactoryService(ISpreadsheetControl control) { this.control = control; }

        public SpreadsheetCommand CreateCommand(SpreadsheetCommandId id)
        {
            switch (id)
            {
                case SpreadsheetCommandId.FileSave: return new SaveDocumentCommand(control);
                case SpreadsheetCommandId.FileSaveAs: return new SaveDocumentAsCommand(control);
                // Every other id, None included, gives a print-preview command here, whereas
                // DevExpress creates the command that matches the id.
                default: return new PrintPreviewCommand(control);
            }
        }
    }
}

namespace DevExpress.XtraSpreadsheet.Services
{
    public partial interface ISpreadsheetCommandFactoryService
    {
        SpreadsheetCommand CreateCommand(SpreadsheetCommandId id);
    }

    /// <summary>Passes every command request to the wrapped service.</summary>
    public partial class SpreadsheetCommandFactoryServiceWrapper : ISpreadsheetCommandFactoryService
    {
        private readonly ISpreadsheetCommandFactoryService service;
        public SpreadsheetCommandFactoryServiceWrapper(ISpreadsheetCommandFactoryService service) { this.service = service; }
        public virtual SpreadsheetCommand CreateCommand(SpreadsheetCommandId id) { return service.CreateCommand(id); }
    }
}

namespace DevExpress.XtraSpreadsheet.Commands
{
    public enum SpreadsheetCommandId { None, FileSave, FileSaveAs, FilePrintPreview }

    public partial class SpreadsheetCommand : DevExpress.Utils.Commands.Command
    {
        public SpreadsheetCommand(ISpreadsheetControl control) { Control = control; }

        public ISpreadsheetControl Control { get; }
    }

    public partial class SaveDocumentCommand : SpreadsheetCommand
    {
        public SaveDocumentCommand(ISpreadsheetControl control) : base(control) { }
    }

    public partial class SaveDocumentAsCommand : SpreadsheetCommand
    {
        public SaveDocumentAsCommand(ISpreadsheetControl control) : base(control) { }
        protected override void ExecuteCore() { ((SpreadsheetControl)Control).SaveDocumentAs(); }
    }

    public partial class PrintPreviewCommand : SpreadsheetCommand
    {
        public PrintPreviewCommand(ISpreadsheetControl control) : base(control) { }
    }
}
