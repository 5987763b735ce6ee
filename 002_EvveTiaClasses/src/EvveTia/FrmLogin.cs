/*
 * Builds a login dialog in code and checks the typed login and password against the user that
 * Usuario.Buscar returns. OK, or Enter, runs Validar. On a match it copies the user's login, type
 * and department, sets DialogResult.OK and closes; otherwise it shows a message and stays open.
 * Cancel, or Esc, closes with DialogResult.Cancel and leaves Valido false. Funcao and Tela only
 * change the caption.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using EvveTia.Classes.Config;

namespace EvveTia
{
    /// <summary>
    /// Asks a supervisor's login and password (checked against DETNEW..Usuario, password as the SHA-1
    /// of the upper-case text). Valido tells whether they matched; Tipo and Departamento are the user's.
    /// </summary>
    public class FrmLogin : Form
    {
        private readonly TextBox txtLogin = new TextBox();
        private readonly TextBox txtSenha = new TextBox { UseSystemPasswordChar = true };

        public string Funcao { get; set; }
        public string Tela { get; set; }
        public bool Valido { get; private set; }
        public string Login { get; private set; }
        public string Tipo { get; private set; } = "";
        public string Departamento { get; private set; } = "";

        public FrmLogin()
        {
            Text = "Login";
            StartPosition = FormStartPosition.CenterScreen;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MinimizeBox = MaximizeBox = false;
            ClientSize = new Size(280, 130);
            Controls.Add(new Label { Text = "Login", Location = new Point(12, 15), AutoSize = true });
            Controls.Add(new Label { Text = "Senha", Location = new Point(12, 48), AutoSize = true });
            txtLogin.SetBounds(80, 12, 180, 22);
            txtSenha.SetBounds(80, 45, 180, 22);
            var btnOk = new Button { Text = "OK", Location = new Point(104, 88), Width = 75 };
            var btnCancelar = new Button { Text = "Cancelar", Location = new Point(185, 88), Width = 75, DialogResult = DialogResult.Cancel };
            btnOk.Click += (s, e) => Validar();
            Controls.AddRange(new Control[] { txtLogin, txtSenha, btnOk, btnCancelar });
            AcceptButton = btnOk;
            CancelButton = btnCancelar;
            // This runs on Shown rather than in the constructor because Funcao and Tela are set
            // after construction. Tela wins over Funcao when both are set, so Tela "Caixa" gives
            // "Login - Caixa".
            Shown += (s, e) => { if (!string.IsNullOrEmpty(Funcao) || !string.IsNullOrEmpty(Tela)) Text = "Login - " + (Tela ?? Funcao); };
        }

        private void Validar()
        {
            var usuario = Classes.Geral.Usuario.Buscar(txtLogin.Text.Trim());
            // The login is trimmed but the password is not. The password is upper-cased before
            // hashing, so "abc" and "ABC" give the same hash. A failed attempt also sets Valido
            // back to false.
            Valido = usuario != null && usuario.Senha == Criptografia.CriptografarSHA1(txtSenha.Text.ToUpper());
            if (!Valido)
            {
                Classes.Geral.Geral.Message.Show("Login/senha inválido");
                return;
            }
            Login = usuario.Login;
            // A null type or department becomes an empty string, matching the property defaults.
            Tipo = usuario.Tipo ?? "";
            Departamento = usuario.Departamento ?? "";
            DialogResult = DialogResult.OK;
            Close();
        }
    }
}
