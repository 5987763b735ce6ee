/*
 * Lists every scalar leaf of a JSON text as a path/value row in a read-only grid, and writes those
 * rows to a CSV file when the button is clicked. The caller must set json_data before the form
 * loads, because OnLoad parses it, and must set m_outpath before exporting.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using Newtonsoft.Json.Linq;

namespace FormModeler_Dotnet
{
    /// <summary>
    /// Shows the host's quantity json (e.g. {"EURO":{"1200":{"W600*H1200":4}}}) one value a row, and
    /// exports the rows to ExportData.csv in m_outpath.
    /// </summary>
    public class ExportDataForm : XtraForm
    {
        public string m_outpath;
        public string json_data;
        private readonly DataGridView grid = new DataGridView { Name = "grid", Dock = DockStyle.Fill, ReadOnly = true, AllowUserToAddRows = false };

        public ExportDataForm()
        {
            Name = "ExportDataForm";
            Text = "Export";
            grid.Columns.Add("Item", "Item");
            grid.Columns.Add("Value", "Value");
            var export = new SimpleButton { Name = "Export_btn", Text = "Export", Dock = DockStyle.Bottom };
            export.Click += (s, e) => Export();
            Controls.Add(grid);
            Controls.Add(export);
        }

        protected override void OnLoad(EventArgs e)
        {
            // The root must be an object or an array because of the JContainer cast. Each leaf's
            // Path from the root fills the Item column.
            foreach (JValue v in ((JContainer)JToken.Parse(json_data)).Descendants().OfType<JValue>())
            {
                grid.Rows.Add(v.Path, v.ToString());
            }
            base.OnLoad(e);
        }

        private void Export()
        {
            // Each item is wrapped in quotes but each value is not, and an existing ExportData.csv
            // is overwritten.
            File.WriteAllLines(Path.Combine(m_outpath, "ExportData.csv"),
                grid.Rows.Cast<DataGridViewRow>().Select(r => "\"" + r.Cells[0].Value + "\"," + r.Cells[1].Value));
        }
    }
}
