/*
 * Builds a fixed, centred message dialog in code: a padded label fills the form and a strip of
 * buttons sits at the bottom, laid out right to left. The Mensagem value picks the buttons. Each
 * button stores its ButoesMensagem value and closes the form, and Retorno reads that value back as
 * a byte. Closing the form any other way leaves Cancela.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace EvveTia
{
    /// <summary>
    /// Message box of the program. Retorno gives the button pressed as a ButoesMensagem value.
    /// </summary>
    public class FrmMessagem : Form
    {
        private readonly Label lblTexto = new Label();
        private readonly FlowLayoutPanel pnlBotoes = new FlowLayoutPanel();
        private ButoesMensagem retorno = ButoesMensagem.Cancela;

        public FrmMessagem(string texto) : this(texto, TipoMensagem.Normal, Mensagem.Ok) { }

        public FrmMessagem(string texto, TipoMensagem tipo) : this(texto, tipo, Mensagem.Ok) { }

        public FrmMessagem(string texto, TipoMensagem tipo, Mensagem mensagem)
        {
            Text = tipo == TipoMensagem.Normal ? "Mensagem" : tipo.ToString();
            StartPosition = FormStartPosition.CenterScreen;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MinimizeBox = MaximizeBox = false;
            ClientSize = new Size(420, 160);
            lblTexto.Text = texto;
            lblTexto.Dock = DockStyle.Fill;
            lblTexto.Padding = new Padding(12);
            pnlBotoes.Dock = DockStyle.Bottom;
            pnlBotoes.Height = 40;
            pnlBotoes.FlowDirection = FlowDirection.RightToLeft;
            Controls.Add(lblTexto);
            Controls.Add(pnlBotoes);
            // A progress box gets no buttons, so only Fechar or the window's close box closes it,
            // and Retorno then gives Cancela.
            if (tipo == TipoMensagem.Progress) return;
            switch (mensagem)
            {
                // With right-to-left flow the first button added sits rightmost, so "Sim" ends up
                // to the left of "Não".
                case Mensagem.Question: Botao("Não", ButoesMensagem.No); Botao("Sim", ButoesMensagem.Yes); break;
                case Mensagem.QuestionCancela: Botao("Cancelar", ButoesMensagem.Cancela); Botao("Não", ButoesMensagem.No); Botao("Sim", ButoesMensagem.Yes); break;
                case Mensagem.OKCancela: Botao("Cancelar", ButoesMensagem.Cancela); Botao("OK", ButoesMensagem.Ok); break;
                default: Botao("OK", ButoesMensagem.Ok); break;
            }
        }

        private void Botao(string texto, ButoesMensagem valor)
        {
            var btn = new Button { Text = texto, Width = 90 };
            btn.Click += (s, e) => { retorno = valor; Close(); };
            pnlBotoes.Controls.Add(btn);
        }

        public byte Retorno() => (byte)retorno;

        public void Fechar() => Close();
    }
}
