/*
 * Puts a monospaced, tab-accepting SQL text box above an OK button; shown as a dialog, the form
 * closes with DialogResult.OK when that button is clicked.
 */
using System.Drawing;
using System.Windows.Forms;

namespace EvveTia.Classes.Forms.Report
{
    /// <summary>Larger editor for a report view's SQL: StringSql(text) fills it, StringSql() reads it back.</summary>
    public class frmViewSql : Form
    {
        private readonly TextBox txtSql = new TextBox { Multiline = true, ScrollBars = ScrollBars.Both, Dock = DockStyle.Fill, AcceptsTab = true, Font = new Font("Courier New", 9) };

        public frmViewSql()
        {
            Text = "SQL";
            ClientSize = new Size(800, 500);
            StartPosition = FormStartPosition.CenterParent;
            var btnOk = new Button { Text = "OK", Dock = DockStyle.Bottom, DialogResult = DialogResult.OK };
            // Adding the Fill box first lets the bottom button dock before it, so the box takes
            // only the space the button leaves.
            Controls.Add(txtSql);
            Controls.Add(btnOk);
        }

        public void StringSql(string sql) => txtSql.Text = sql;

        public string StringSql() => txtSql.Text;
    }
}
