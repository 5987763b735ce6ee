/*
 * Builds two small WinForms dialogs in code, with fixed client sizes and hand-placed controls. The
 * first shows a message, an OK button, an optional Cancel button and a help link. The second fills
 * its window with a read-only box holding FileInfoHelper's plain-text rendering of a FileInfo.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using fvp3.Helper;

namespace fvp3.Misc
{
    /// <summary>A message with an OK button and a help link that opens a web page.</summary>
    public class OkHelpDialog : XtraForm
    {
        public OkHelpDialog(string title, string message, string helpText, string helpUrl, bool showCancel, bool topMost)
        {
            Text = title;
            TopMost = topMost;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MinimizeBox = MaximizeBox = false;
            StartPosition = FormStartPosition.CenterParent;
            ClientSize = new Size(420, 170);
            // Only the "<b>" tag is removed; a plain Label shows all other text as written.
            var label = new Label { Text = message.Replace("<b>", ""), Location = new Point(12, 12), Size = new Size(396, 90) };
            var link = new LinkLabel { Text = helpText, Location = new Point(12, 108), AutoSize = true };
            // Each click opens helpUrl again through UrlHelper.OpenUrl, and the dialog stays open.
            link.LinkClicked += (s, e) => UrlHelper.OpenUrl(helpUrl);
            // Its DialogResult closes a modal dialog with OK, and AcceptButton below lets Enter
            // press it.
            var ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Location = new Point(333, 135) };
            Controls.AddRange(new Control[] { label, link, ok });
            AcceptButton = ok;
            if (showCancel)
            {
                var cancel = new Button { Text = Resources.strings.Cancel, DialogResult = DialogResult.Cancel, Location = new Point(252, 135) };
                Controls.Add(cancel);
                // When Cancel is shown, Escape presses it and the dialog returns Cancel.
                CancelButton = cancel;
            }
        }
    }

    /// <summary>The file information as plain text.</summary>
    public class FileInfoTextForm : XtraForm
    {
        public FileInfoTextForm(Data.FileInfo fileInfo)
        {
            Text = Resources.strings.FileInfo;
            ClientSize = new Size(480, 400);
            Controls.Add(new TextBox { Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Both, Dock = DockStyle.Fill, Text = FileInfoHelper.GetFileInfoPlainText(fileInfo) });
        }
    }
}
