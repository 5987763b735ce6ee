/*
 * Builds a fixed, centred wait dialog whose one label fills the client area; the label is public
 * so its text can be changed after construction.
 */
using System.Drawing;
using System.Windows.Forms;

namespace EvveTia.Classes.Config
{
    /// <summary>"Please wait" box that WaitForm shows on its own thread.</summary>
    public class frmWait : Form
    {
        public Label lblTexto = new Label();

        public frmWait()
        {
            Text = "Aguarde";
            StartPosition = FormStartPosition.CenterScreen;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            // No title-bar buttons, so the box offers no close button.
            ControlBox = false;
            ClientSize = new Size(320, 80);
            lblTexto.Text = "Aguarde...";
            lblTexto.Dock = DockStyle.Fill;
            lblTexto.TextAlign = ContentAlignment.MiddleCenter;
            Controls.Add(lblTexto);
        }
    }
}
