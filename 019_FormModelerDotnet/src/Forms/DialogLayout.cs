/*
 * Builds the shared layout of the small dialogs: caption, centred start, a form that sizes itself
 * to its content, and one flow panel holding the editors and then the buttons.
 */
using System.Windows.Forms;
using DevExpress.XtraEditors;

namespace FormModeler_Dotnet
{
    /// <summary>Lays out the small dialogs: their editors left to right, then one button per dialog result.</summary>
    internal static class DialogLayout
    {
        public static void Build(Form form, string title, System.Windows.Forms.Control[] editors, params (string Text, DialogResult Result)[] buttons)
        {
            form.Text = title;
            form.StartPosition = FormStartPosition.CenterScreen;
            form.AutoSize = true;
            form.AutoSizeMode = AutoSizeMode.GrowAndShrink;
            var panel = new FlowLayoutPanel { AutoSize = true, Dock = DockStyle.Fill };
            panel.Controls.AddRange(editors);
            foreach (var b in buttons)
            {
                // Under ShowDialog, clicking a button closes the dialog with that button's result.
                // Its name is the result plus "_btn", so OK gives "OK_btn".
                panel.Controls.Add(new SimpleButton { Text = b.Text, DialogResult = b.Result, Name = b.Result + "_btn" });
            }
            form.Controls.Add(panel);
        }
    }
}
