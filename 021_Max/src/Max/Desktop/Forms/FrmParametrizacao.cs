/*
 * A fixed-size dialog for the local settings row. The constructor lays out the fields and then
 * Carregar fills them from Parametrizacao.Consulta. Salvar checks the tax id, state and
 * certificate, then deletes the stored row and inserts a new one built from the form. Anything the
 * form does not show must therefore be carried over in fields such as _certDig and _ultimoNsu. On
 * success the dialog closes with DialogResult.OK.
 */
using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using Max.Desktop.Dados;
using Max.Desktop.Utils;

namespace Max.Desktop.Forms
{
    /// <summary>
    /// Edits the local settings row (NFeDb.db): store, tax id, state, environment, interval,
    /// store connection, replication and the A1 certificate file with its password.
    /// </summary>
    public class FrmParametrizacao : Form
    {
        /// <summary>
        /// Both NumericUpDown fields keep the default minimum of 0 and allow at most 9999;
        /// assigning a loaded value outside that range throws.
        /// </summary>
        private readonly NumericUpDown numLoja = new NumericUpDown { Maximum = 9999 };
        private readonly TextBox txtCnpj = new TextBox();
        private readonly TextBox txtUF = new TextBox();
        /// <summary>
        /// The item text is stored as it is: TipoAmbiente holds "1" or "2", and Replicacao holds
        /// "SIM" or "NAO".
        /// </summary>
        private readonly ComboBox cboAmbiente = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Items = { "1", "2" } };
        private readonly NumericUpDown numIntervalo = new NumericUpDown { Maximum = 9999 };
        private readonly TextBox txtConexao = new TextBox();
        private readonly ComboBox cboReplicacao = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Items = { "SIM", "NAO" } };
        private readonly TextBox txtCertificado = new TextBox();
        private readonly TextBox txtSenha = new TextBox { UseSystemPasswordChar = true };
        private readonly Button btnSalvar = new Button { Text = "Salvar" };
        /// <summary>
        /// Certificate bytes from the loaded row, which Salvar reuses when no new file is picked.
        /// </summary>
        private byte[] _certDig;
        /// <summary>
        /// Last NSU from the loaded row. The form has no field for it, so it is kept here to
        /// survive the delete and insert in Salvar.
        /// </summary>
        private string _ultimoNsu = "0";

        public FrmParametrizacao()
        {
            Text = "Parametrização";
            StartPosition = FormStartPosition.CenterScreen;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = MinimizeBox = false;
            ClientSize = new Size(470, 330);
            var campos = new (string, Control)[] { ("Loja", numLoja), ("CNPJ", txtCnpj), ("UF", txtUF), ("Ambiente (1 Produção, 2 Homolog.)", cboAmbiente),
                ("Intervalo Importação", numIntervalo), ("String Conexão Loja", txtConexao), ("Replicação", cboReplicacao), ("Certificado Digital (.pfx)", txtCertificado), ("Senha Certificado", txtSenha) };
            // Rows are 30 pixels apart, with labels at y = 15 + 30i and inputs at 12 + 30i. The
            // certificate box (i = 7) therefore sits at y = 222, beside the "..." button at 221.
            for (int i = 0; i < campos.Length; i++)
            {
                Controls.Add(new Label { Text = campos[i].Item1, Location = new Point(12, 15 + i * 30), AutoSize = true });
                campos[i].Item2.SetBounds(230, 12 + i * 30, 200, 22);
                Controls.Add(campos[i].Item2);
            }
            var btnArquivo = new Button { Text = "...", Bounds = new Rectangle(434, 221, 26, 22) };
            btnArquivo.Click += (s, e) =>
            {
                // The chosen path only goes into the text box; Salvar reads the file.
                using (var dlg = new OpenFileDialog { Filter = "Certificado (*.pfx;*.p12)|*.pfx;*.p12" })
                    if (dlg.ShowDialog(this) == DialogResult.OK) txtCertificado.Text = dlg.FileName;
            };
            var btnSair = new Button { Text = "Sair", Bounds = new Rectangle(12, 292, 100, 28) };
            btnSair.Click += (s, e) => Close();
            btnSalvar.Bounds = new Rectangle(358, 292, 100, 28);
            btnSalvar.Click += (s, e) => Salvar();
            Controls.AddRange(new Control[] { btnArquivo, btnSair, btnSalvar });
            // Runs last, after every control exists; Consulta may return null, and Carregar
            // handles that case.
            Carregar(Parametrizacao.Consulta());
        }

        private void Carregar(Parametrizacao p)
        {
            // When there is no settings row, the store number falls back to ConfigGeral.Config and
            // then to 0.
            numLoja.Value = p?.NumeroLoja ?? ConfigGeral.Config?.NumeroLoja ?? 0;
            cboAmbiente.SelectedItem = p?.TipoAmbiente ?? "1";
            cboReplicacao.SelectedItem = p?.Replicacao ?? "NAO";
            // Without a row the other fields stay empty and _ultimoNsu keeps "0".
            if (p == null) return;
            txtCnpj.Text = p.CnpjEmpresa;
            txtUF.Text = p.UF;
            numIntervalo.Value = p.IntervaloImportacao;
            txtConexao.Text = p.StringConexaoLoja;
            txtSenha.Text = p.SenhaCertDig;
            _certDig = p.CertDig;
            // An empty stored NSU is saved back as "0".
            _ultimoNsu = string.IsNullOrEmpty(p.UltimoNsuRetSefaz) ? "0" : p.UltimoNsuRetSefaz;
        }

        /// <summary>Replaces the settings row once the certificate opens with its password.</summary>
        private void Salvar()
        {
            if (string.IsNullOrWhiteSpace(txtCnpj.Text) || string.IsNullOrWhiteSpace(txtUF.Text))
            {
                MessageBox.Show("Obrigatório preencher CNPJ e UF!", "Atenção", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                return;
            }
            // An empty path reuses the stored certificate; a typed path replaces it with that
            // file's bytes.
            var certDig = txtCertificado.Text.Length > 0 ? File.ReadAllBytes(txtCertificado.Text) : _certDig;
            // The certificate must open with the typed password. When ValidaArquivoCertDigital
            // returns null, nothing is saved and no message is shown here.
            if (certDig == null || Util.ValidaArquivoCertDigital(certDig, txtSenha.Text) == null)
            {
                if (certDig == null) MessageBox.Show("Certificado não configurado!", "Atenção", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                return;
            }
            // The row is replaced, not updated, so every column below is written from the form or
            // from the carried-over fields.
            Parametrizacao.Delete();
            Parametrizacao.Insert(new Parametrizacao
            {
                NumeroLoja = (int)numLoja.Value, CnpjEmpresa = txtCnpj.Text.Trim(), UF = txtUF.Text.Trim().ToUpper(),
                TipoAmbiente = (string)cboAmbiente.SelectedItem, IntervaloImportacao = (int)numIntervalo.Value,
                // Consulta decrypts this column, so it is stored encrypted.
                StringConexaoLoja = DalviZa.Cripto.Encrypt(txtConexao.Text), Replicacao = (string)cboReplicacao.SelectedItem,
                UltimoNsuRetSefaz = _ultimoNsu, CertDig = certDig, SenhaCertDig = txtSenha.Text
            });
            // Setting DialogResult before Close lets the caller of ShowDialog see OK; closing
            // through Sair leaves the default Cancel.
            DialogResult = DialogResult.OK;
            Close();
        }
    }
}
