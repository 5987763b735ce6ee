/*
 * Edits one InitConfig record in a fixed-size dialog. When the form is first shown, it loads the
 * stored configuration into bindingSource1, and the bound controls edit that object's properties.
 * Saving writes the current object back through InitConfig.SerializarInitConfig and then closes
 * the form.
 */
using System.Windows.Forms;
using Max.Desktop.Utils;

namespace Max.Desktop.Forms
{
    public class FrmInitConfig : Form
    {
        private System.ComponentModel.IContainer components = null;
        private BindingSource bindingSource1;
        private NumericUpDown duranteMinutosNumericUpDown;
        private NumericUpDown numeroLojaNumericUpDown;
        private TextBox stringConexaoTextBox;
        private Button btnSalvar;
        private Button btnSair;
        private NumericUpDown numeroTerminalNumericUpDown;
        private NumericUpDown qtdRequisicaonumericUpDown;

        public FrmInitConfig()
        {
            InitializeComponent();
            Init();
        }

        private void Init()
        {
            Shown += (sender, args) =>
            {
                // Replaces the typeof(InitConfig) data source set in InitializeComponent with a
                // loaded instance, so the bound controls show the stored values.
                bindingSource1.DataSource = InitConfig.DeserializeInitConfig();
            };
            btnSair.Click += (e, l) => { Close(); };
            btnSalvar.Click += (e, l) =>
            {
                // Checks the text box rather than the bound property. An empty connection string
                // blocks saving and leaves the form open.
                if (string.IsNullOrEmpty(stringConexaoTextBox.Text))
                {
                    MessageBox.Show("Obrigatório preencher a string conexão!");
                }
                else
                {
                    var x = bindingSource1.Current as InitConfig;
                    InitConfig.SerializarInitConfig(x);
                    // Reuses the exit button's Close handler, so saving and leaving share one
                    // closing path.
                    btnSair.PerformClick();
                }
            };
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.duranteMinutosNumericUpDown = new System.Windows.Forms.NumericUpDown();
            this.numeroLojaNumericUpDown = new System.Windows.Forms.NumericUpDown();
            this.stringConexaoTextBox = new System.Windows.Forms.TextBox();
            this.btnSalvar = new System.Windows.Forms.Button();
            this.btnSair = new System.Windows.Forms.Button();
            this.numeroTerminalNumericUpDown = new System.Windows.Forms.NumericUpDown();
            this.qtdRequisicaonumericUpDown = new System.Windows.Forms.NumericUpDown();
            this.bindingSource1 = new System.Windows.Forms.BindingSource(this.components);
            ((System.ComponentModel.ISupportInitialize)(this.duranteMinutosNumericUpDown)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numeroLojaNumericUpDown)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numeroTerminalNumericUpDown)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.qtdRequisicaonumericUpDown)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSource1)).BeginInit();
            this.SuspendLayout();
            // 
            // intervaloImportacaoLabel
            // 
            var intervaloImportacaoLabel = new System.Windows.Forms.Label();
            intervaloImportacaoLabel.AutoSize = true;
            intervaloImportacaoLabel.Location = new System.Drawing.Point(349, 9);
            intervaloImportacaoLabel.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            intervaloImportacaoLabel.Name = "intervaloImportacaoLabel";
            intervaloImportacaoLabel.Size = new System.Drawing.Size(112, 17);
            intervaloImportacaoLabel.TabIndex = 4;
            intervaloImportacaoLabel.Text = "Durante Minutos";
            // 
            // numeroLojaLabel
            // 
            var numeroLojaLabel = new System.Windows.Forms.Label();
            numeroLojaLabel.AutoSize = true;
            numeroLojaLabel.Location = new System.Drawing.Point(16, 11);
            numeroLojaLabel.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            numeroLojaLabel.Name = "numeroLojaLabel";
            numeroLojaLabel.Size = new System.Drawing.Size(35, 17);
            numeroLojaLabel.TabIndex = 0;
            numeroLojaLabel.Text = "Loja";
            // 
            // stringConexaoLabel
            // 
            var stringConexaoLabel = new System.Windows.Forms.Label();
            stringConexaoLabel.AutoSize = true;
            stringConexaoLabel.Location = new System.Drawing.Point(16, 59);
            stringConexaoLabel.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            stringConexaoLabel.Name = "stringConexaoLabel";
            stringConexaoLabel.Size = new System.Drawing.Size(142, 17);
            stringConexaoLabel.TabIndex = 6;
            stringConexaoLabel.Text = "Caminho da Conexão";
            // 
            // label1
            // 
            var Terminal = new System.Windows.Forms.Label();
            Terminal.AutoSize = true;
            Terminal.Location = new System.Drawing.Point(164, 11);
            Terminal.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            Terminal.Name = "label1";
            Terminal.Size = new System.Drawing.Size(63, 17);
            Terminal.TabIndex = 2;
            Terminal.Text = "Terminal";
            // 
            // duranteMinutosNumericUpDown
            // 
            this.duranteMinutosNumericUpDown.DataBindings.Add(new System.Windows.Forms.Binding("Value", this.bindingSource1, "DuranteMinutos", true));
            this.duranteMinutosNumericUpDown.Location = new System.Drawing.Point(352, 31);
            this.duranteMinutosNumericUpDown.Margin = new System.Windows.Forms.Padding(4);
            this.duranteMinutosNumericUpDown.Maximum = new decimal(new int[] {
            9999999,
            0,
            0,
            0});
            this.duranteMinutosNumericUpDown.Name = "duranteMinutosNumericUpDown";
            this.duranteMinutosNumericUpDown.Size = new System.Drawing.Size(109, 22);
            this.duranteMinutosNumericUpDown.TabIndex = 5;
            this.duranteMinutosNumericUpDown.Value = new decimal(new int[] {
            60,
            0,
            0,
            0});
            // 
            // numeroLojaNumericUpDown
            // 
            this.numeroLojaNumericUpDown.DataBindings.Add(new System.Windows.Forms.Binding("Value", this.bindingSource1, "NumeroLoja", true, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged));
            this.numeroLojaNumericUpDown.Location = new System.Drawing.Point(20, 31);
            this.numeroLojaNumericUpDown.Margin = new System.Windows.Forms.Padding(4);
            this.numeroLojaNumericUpDown.Maximum = new decimal(new int[] {
            9999,
            0,
            0,
            0});
            this.numeroLojaNumericUpDown.Name = "numeroLojaNumericUpDown";
            this.numeroLojaNumericUpDown.Size = new System.Drawing.Size(140, 22);
            this.numeroLojaNumericUpDown.TabIndex = 1;
            // 
            // stringConexaoTextBox
            // 
            this.stringConexaoTextBox.DataBindings.Add(new System.Windows.Forms.Binding("Text", this.bindingSource1, "StringConexao", true, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged));
            this.stringConexaoTextBox.Location = new System.Drawing.Point(20, 79);
            this.stringConexaoTextBox.Margin = new System.Windows.Forms.Padding(4);
            this.stringConexaoTextBox.Name = "stringConexaoTextBox";
            this.stringConexaoTextBox.Size = new System.Drawing.Size(444, 22);
            this.stringConexaoTextBox.TabIndex = 7;
            // 
            // btnSalvar
            // 
            this.btnSalvar.Location = new System.Drawing.Point(364, 112);
            this.btnSalvar.Margin = new System.Windows.Forms.Padding(4);
            this.btnSalvar.Name = "btnSalvar";
            this.btnSalvar.Size = new System.Drawing.Size(100, 28);
            this.btnSalvar.TabIndex = 8;
            this.btnSalvar.Text = "Salvar";
            this.btnSalvar.UseVisualStyleBackColor = true;
            // 
            // btnSair
            // 
            this.btnSair.Location = new System.Drawing.Point(20, 112);
            this.btnSair.Margin = new System.Windows.Forms.Padding(4);
            this.btnSair.Name = "btnSair";
            this.btnSair.Size = new System.Drawing.Size(100, 28);
            this.btnSair.TabIndex = 9;
            this.btnSair.Text = "Sair";
            this.btnSair.UseVisualStyleBackColor = true;
            // 
            // numeroTerminalNumericUpDown
            // 
            this.numeroTerminalNumericUpDown.DataBindings.Add(new System.Windows.Forms.Binding("Value", this.bindingSource1, "NumeroTerminal", true, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged));
            this.numeroTerminalNumericUpDown.Location = new System.Drawing.Point(168, 31);
            this.numeroTerminalNumericUpDown.Margin = new System.Windows.Forms.Padding(4);
            this.numeroTerminalNumericUpDown.Maximum = new decimal(new int[] {
            9999,
            0,
            0,
            0});
            this.numeroTerminalNumericUpDown.Name = "numeroTerminalNumericUpDown";
            this.numeroTerminalNumericUpDown.Size = new System.Drawing.Size(59, 22);
            this.numeroTerminalNumericUpDown.TabIndex = 3;
            // 
            // qtdRequisicaonumericUpDown
            // 
            this.qtdRequisicaonumericUpDown.DataBindings.Add(new System.Windows.Forms.Binding("Value", this.bindingSource1, "QtdRequisicao", true));
            this.qtdRequisicaonumericUpDown.Location = new System.Drawing.Point(235, 31);
            this.qtdRequisicaonumericUpDown.Margin = new System.Windows.Forms.Padding(4);
            this.qtdRequisicaonumericUpDown.Maximum = new decimal(new int[] {
            9999999,
            0,
            0,
            0});
            this.qtdRequisicaonumericUpDown.Name = "qtdRequisicaonumericUpDown";
            this.qtdRequisicaonumericUpDown.Size = new System.Drawing.Size(109, 22);
            this.qtdRequisicaonumericUpDown.TabIndex = 11;
            this.qtdRequisicaonumericUpDown.Value = new decimal(new int[] {
            20,
            0,
            0,
            0});
            // 
            // bindingSource1
            // 
            this.bindingSource1.DataSource = typeof(Utils.InitConfig);
            // 
            // Qtd Requisicões
            // 
            var QtdRequisicaos = new System.Windows.Forms.Label();
            QtdRequisicaos.AutoSize = true;
            QtdRequisicaos.Location = new System.Drawing.Point(232, 11);
            QtdRequisicaos.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            QtdRequisicaos.Name = "label2";
            QtdRequisicaos.Size = new System.Drawing.Size(112, 17);
            QtdRequisicaos.TabIndex = 10;
            QtdRequisicaos.Text = "Qtd Requisicões";
            // 
            // FrmInitConfig
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 16F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(474, 150);
            this.Controls.Add(QtdRequisicaos);
            this.Controls.Add(this.qtdRequisicaonumericUpDown);
            this.Controls.Add(Terminal);
            this.Controls.Add(this.numeroTerminalNumericUpDown);
            this.Controls.Add(this.btnSair);
            this.Controls.Add(this.btnSalvar);
            this.Controls.Add(intervaloImportacaoLabel);
            this.Controls.Add(this.duranteMinutosNumericUpDown);
            this.Controls.Add(numeroLojaLabel);
            this.Controls.Add(this.numeroLojaNumericUpDown);
            this.Controls.Add(stringConexaoLabel);
            this.Controls.Add(this.stringConexaoTextBox);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Margin = new System.Windows.Forms.Padding(4);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FrmInitConfig";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Configuração Inicial";
            ((System.ComponentModel.ISupportInitialize)(this.duranteMinutosNumericUpDown)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numeroLojaNumericUpDown)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numeroTerminalNumericUpDown)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.qtdRequisicaonumericUpDown)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSource1)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
