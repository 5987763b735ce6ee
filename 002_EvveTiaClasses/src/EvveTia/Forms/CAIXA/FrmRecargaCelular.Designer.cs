namespace EvveTia.Forms.CAIXA
{
    partial class FrmRecargaCelular
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.lblSelOp = new System.Windows.Forms.Label();
            this.button2 = new System.Windows.Forms.Button();
            this.cmbOutras = new System.Windows.Forms.ComboBox();
            this.btnClaro = new System.Windows.Forms.Button();
            this.btnOI = new System.Windows.Forms.Button();
            this.btnTIM = new System.Windows.Forms.Button();
            this.btnVivo = new System.Windows.Forms.Button();
            this.pnfone = new System.Windows.Forms.Panel();
            this.txtFone = new System.Windows.Forms.TextBox();
            this.txtDDD = new System.Windows.Forms.TextBox();
            this.lblTelefone = new System.Windows.Forms.Label();
            this.lblDDD = new System.Windows.Forms.Label();
            this.pnValGeral = new System.Windows.Forms.Panel();
            this.txtSelValor = new System.Windows.Forms.TextBox();
            this.pnvalores = new System.Windows.Forms.Panel();
            this.lblSelVal = new System.Windows.Forms.Label();
            this.btnAmostra = new System.Windows.Forms.Button();
            this.grpConfirm = new System.Windows.Forms.GroupBox();
            this.btnDesfazer = new System.Windows.Forms.Button();
            this.btnAutorizar = new System.Windows.Forms.Button();
            this.lblCValor = new System.Windows.Forms.Label();
            this.label8 = new System.Windows.Forms.Label();
            this.lblCFone = new System.Windows.Forms.Label();
            this.lblTituloCFone = new System.Windows.Forms.Label();
            this.lblCOper = new System.Windows.Forms.Label();
            this.labelX1 = new DevComponents.DotNetBar.LabelX();
            this.pngeral = new System.Windows.Forms.Panel();
            this.BtnSairVisibilitade = new DevExpress.XtraEditors.SimpleButton();
            this.BtnLimpar = new DevExpress.XtraEditors.SimpleButton();
            this.BtnConfirmarPrincipal = new DevExpress.XtraEditors.SimpleButton();
            this.pnCodCompra = new System.Windows.Forms.Panel();
            this.txtCodCompra = new System.Windows.Forms.TextBox();
            this.label1 = new System.Windows.Forms.Label();
            this.pnOperadoras = new System.Windows.Forms.Panel();
            this.label13 = new System.Windows.Forms.Label();
            this.txtOperadora = new System.Windows.Forms.TextBox();
            this.label12 = new System.Windows.Forms.Label();
            this.lblOper = new System.Windows.Forms.Label();
            this.cmbTipo = new System.Windows.Forms.ComboBox();
            this.label7 = new System.Windows.Forms.Label();
            this.label11 = new System.Windows.Forms.Label();
            this.label10 = new System.Windows.Forms.Label();
            this.label9 = new System.Windows.Forms.Label();
            this.button1 = new System.Windows.Forms.Button();
            this.txtValRec = new System.Windows.Forms.TextBox();
            this.lblAmostra = new System.Windows.Forms.Label();
            this.pnfone.SuspendLayout();
            this.pnValGeral.SuspendLayout();
            this.grpConfirm.SuspendLayout();
            this.pngeral.SuspendLayout();
            this.pnCodCompra.SuspendLayout();
            this.pnOperadoras.SuspendLayout();
            this.SuspendLayout();
            // 
            // lblSelOp
            // 
            this.lblSelOp.AutoSize = true;
            this.lblSelOp.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblSelOp.ForeColor = System.Drawing.Color.Gray;
            this.lblSelOp.Location = new System.Drawing.Point(3, 6);
            this.lblSelOp.Name = "lblSelOp";
            this.lblSelOp.Size = new System.Drawing.Size(169, 20);
            this.lblSelOp.TabIndex = 49;
            this.lblSelOp.Text = "Selecione a operadora";
            // 
            // button2
            // 
            this.button2.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
            this.button2.Font = new System.Drawing.Font("Microsoft Sans Serif", 11.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.button2.Location = new System.Drawing.Point(412, 40);
            this.button2.Name = "button2";
            this.button2.Size = new System.Drawing.Size(82, 53);
            this.button2.TabIndex = 5;
            this.button2.Text = "Outra";
            this.button2.UseVisualStyleBackColor = true;
            this.button2.Click += new System.EventHandler(this.button2_Click);
            // 
            // cmbOutras
            // 
            this.cmbOutras.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.cmbOutras.FormattingEnabled = true;
            this.cmbOutras.Location = new System.Drawing.Point(500, 56);
            this.cmbOutras.Name = "cmbOutras";
            this.cmbOutras.Size = new System.Drawing.Size(180, 24);
            this.cmbOutras.TabIndex = 6;
            this.cmbOutras.Visible = false;
            this.cmbOutras.SelectedIndexChanged += new System.EventHandler(this.cmbOutras_SelectedIndexChanged);
            // 
            // btnClaro
            // 
            this.btnClaro.AccessibleName = "CLARO";
            this.btnClaro.BackgroundImage = global::EvveTia.Properties.Resources.LogoClaro;
            this.btnClaro.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom;
            this.btnClaro.FlatAppearance.BorderSize = 0;
            this.btnClaro.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnClaro.Font = new System.Drawing.Font("Microsoft Sans Serif", 36F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnClaro.ForeColor = System.Drawing.Color.Red;
            this.btnClaro.Location = new System.Drawing.Point(26, 38);
            this.btnClaro.Name = "btnClaro";
            this.btnClaro.Size = new System.Drawing.Size(75, 55);
            this.btnClaro.TabIndex = 1;
            this.btnClaro.UseVisualStyleBackColor = true;
            this.btnClaro.Click += new System.EventHandler(this.btnOperadora_Click);
            // 
            // btnOI
            // 
            this.btnOI.AccessibleName = "OI";
            this.btnOI.BackgroundImage = global::EvveTia.Properties.Resources.LogoOi;
            this.btnOI.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom;
            this.btnOI.Enabled = false;
            this.btnOI.FlatAppearance.BorderSize = 0;
            this.btnOI.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnOI.Font = new System.Drawing.Font("Microsoft Sans Serif", 36F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnOI.ForeColor = System.Drawing.Color.Red;
            this.btnOI.Location = new System.Drawing.Point(129, 38);
            this.btnOI.Name = "btnOI";
            this.btnOI.Size = new System.Drawing.Size(64, 55);
            this.btnOI.TabIndex = 2;
            this.btnOI.UseVisualStyleBackColor = true;
            this.btnOI.Click += new System.EventHandler(this.btnOperadora_Click);
            // 
            // btnTIM
            // 
            this.btnTIM.AccessibleName = "TIM";
            this.btnTIM.BackgroundImage = global::EvveTia.Properties.Resources.LogoTim;
            this.btnTIM.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom;
            this.btnTIM.FlatAppearance.BorderSize = 0;
            this.btnTIM.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnTIM.Font = new System.Drawing.Font("Microsoft Sans Serif", 36F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnTIM.ForeColor = System.Drawing.Color.Red;
            this.btnTIM.Location = new System.Drawing.Point(313, 40);
            this.btnTIM.Name = "btnTIM";
            this.btnTIM.Size = new System.Drawing.Size(75, 54);
            this.btnTIM.TabIndex = 4;
            this.btnTIM.UseVisualStyleBackColor = true;
            this.btnTIM.Click += new System.EventHandler(this.btnOperadora_Click);
            // 
            // btnVivo
            // 
            this.btnVivo.AccessibleName = "VIVO";
            this.btnVivo.BackgroundImage = global::EvveTia.Properties.Resources.LogoVivo;
            this.btnVivo.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom;
            this.btnVivo.FlatAppearance.BorderSize = 0;
            this.btnVivo.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnVivo.Font = new System.Drawing.Font("Microsoft Sans Serif", 36F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnVivo.ForeColor = System.Drawing.Color.Red;
            this.btnVivo.Location = new System.Drawing.Point(221, 38);
            this.btnVivo.Name = "btnVivo";
            this.btnVivo.Size = new System.Drawing.Size(75, 55);
            this.btnVivo.TabIndex = 3;
            this.btnVivo.UseVisualStyleBackColor = true;
            this.btnVivo.Click += new System.EventHandler(this.btnOperadora_Click);
            // 
            // pnfone
            // 
            this.pnfone.Controls.Add(this.txtFone);
            this.pnfone.Controls.Add(this.txtDDD);
            this.pnfone.Controls.Add(this.lblTelefone);
            this.pnfone.Controls.Add(this.lblDDD);
            this.pnfone.Location = new System.Drawing.Point(3, 105);
            this.pnfone.Name = "pnfone";
            this.pnfone.Size = new System.Drawing.Size(286, 64);
            this.pnfone.TabIndex = 56;
            // 
            // txtFone
            // 
            this.txtFone.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtFone.Location = new System.Drawing.Point(88, 27);
            this.txtFone.MaxLength = 9;
            this.txtFone.Name = "txtFone";
            this.txtFone.Size = new System.Drawing.Size(184, 26);
            this.txtFone.TabIndex = 8;
            this.txtFone.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txtFone_KeyDown);
            // 
            // txtDDD
            // 
            this.txtDDD.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtDDD.Location = new System.Drawing.Point(12, 27);
            this.txtDDD.MaxLength = 2;
            this.txtDDD.Name = "txtDDD";
            this.txtDDD.Size = new System.Drawing.Size(70, 26);
            this.txtDDD.TabIndex = 7;
            this.txtDDD.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txtDDD_KeyDown);
            // 
            // lblTelefone
            // 
            this.lblTelefone.AutoSize = true;
            this.lblTelefone.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblTelefone.ForeColor = System.Drawing.Color.Gray;
            this.lblTelefone.Location = new System.Drawing.Point(87, 4);
            this.lblTelefone.Name = "lblTelefone";
            this.lblTelefone.Size = new System.Drawing.Size(143, 20);
            this.lblTelefone.TabIndex = 60;
            this.lblTelefone.Text = "Informe o Telefone";
            // 
            // lblDDD
            // 
            this.lblDDD.AutoSize = true;
            this.lblDDD.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblDDD.ForeColor = System.Drawing.Color.Gray;
            this.lblDDD.Location = new System.Drawing.Point(8, 4);
            this.lblDDD.Name = "lblDDD";
            this.lblDDD.Size = new System.Drawing.Size(45, 20);
            this.lblDDD.TabIndex = 59;
            this.lblDDD.Text = "DDD";
            // 
            // pnValGeral
            // 
            this.pnValGeral.Controls.Add(this.txtSelValor);
            this.pnValGeral.Controls.Add(this.pnvalores);
            this.pnValGeral.Controls.Add(this.lblSelVal);
            this.pnValGeral.Location = new System.Drawing.Point(3, 175);
            this.pnValGeral.Name = "pnValGeral";
            this.pnValGeral.Size = new System.Drawing.Size(685, 219);
            this.pnValGeral.TabIndex = 57;
            // 
            // txtSelValor
            // 
            this.txtSelValor.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtSelValor.Location = new System.Drawing.Point(166, 11);
            this.txtSelValor.MaxLength = 2;
            this.txtSelValor.Name = "txtSelValor";
            this.txtSelValor.Size = new System.Drawing.Size(46, 21);
            this.txtSelValor.TabIndex = 9;
            this.txtSelValor.Enter += new System.EventHandler(this.txtSelValor_Enter);
            this.txtSelValor.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txtSelValor_KeyDown);
            // 
            // pnvalores
            // 
            this.pnvalores.AutoScroll = true;
            this.pnvalores.Location = new System.Drawing.Point(3, 37);
            this.pnvalores.Name = "pnvalores";
            this.pnvalores.Size = new System.Drawing.Size(677, 179);
            this.pnvalores.TabIndex = 52;
            // 
            // lblSelVal
            // 
            this.lblSelVal.AutoSize = true;
            this.lblSelVal.Font = new System.Drawing.Font("Microsoft Sans Serif", 14.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblSelVal.ForeColor = System.Drawing.Color.Gray;
            this.lblSelVal.Location = new System.Drawing.Point(8, 8);
            this.lblSelVal.Name = "lblSelVal";
            this.lblSelVal.Size = new System.Drawing.Size(156, 24);
            this.lblSelVal.TabIndex = 51;
            this.lblSelVal.Text = "Selecione o valor";
            // 
            // btnAmostra
            // 
            this.btnAmostra.BackColor = System.Drawing.Color.DodgerBlue;
            this.btnAmostra.FlatAppearance.BorderSize = 0;
            this.btnAmostra.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnAmostra.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnAmostra.ForeColor = System.Drawing.Color.White;
            this.btnAmostra.Location = new System.Drawing.Point(681, 432);
            this.btnAmostra.Name = "btnAmostra";
            this.btnAmostra.Size = new System.Drawing.Size(10, 10);
            this.btnAmostra.TabIndex = 0;
            this.btnAmostra.Text = "button1";
            this.btnAmostra.UseVisualStyleBackColor = false;
            this.btnAmostra.Visible = false;
            // 
            // grpConfirm
            // 
            this.grpConfirm.Controls.Add(this.btnDesfazer);
            this.grpConfirm.Controls.Add(this.btnAutorizar);
            this.grpConfirm.Controls.Add(this.lblCValor);
            this.grpConfirm.Controls.Add(this.label8);
            this.grpConfirm.Controls.Add(this.lblCFone);
            this.grpConfirm.Controls.Add(this.lblTituloCFone);
            this.grpConfirm.Controls.Add(this.lblCOper);
            this.grpConfirm.Controls.Add(this.labelX1);
            this.grpConfirm.Location = new System.Drawing.Point(187, 175);
            this.grpConfirm.Name = "grpConfirm";
            this.grpConfirm.Size = new System.Drawing.Size(310, 194);
            this.grpConfirm.TabIndex = 61;
            this.grpConfirm.TabStop = false;
            this.grpConfirm.Visible = false;
            // 
            // btnDesfazer
            // 
            this.btnDesfazer.BackColor = System.Drawing.Color.LightCoral;
            this.btnDesfazer.FlatAppearance.BorderSize = 0;
            this.btnDesfazer.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnDesfazer.Image = global::EvveTia.Properties.Resources.cancel_32x32;
            this.btnDesfazer.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnDesfazer.Location = new System.Drawing.Point(168, 141);
            this.btnDesfazer.Name = "btnDesfazer";
            this.btnDesfazer.Size = new System.Drawing.Size(116, 47);
            this.btnDesfazer.TabIndex = 60;
            this.btnDesfazer.Text = "Cancelar";
            this.btnDesfazer.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this.btnDesfazer.UseVisualStyleBackColor = false;
            this.btnDesfazer.Click += new System.EventHandler(this.btnDesfazer_Click);
            // 
            // btnAutorizar
            // 
            this.btnAutorizar.BackColor = System.Drawing.Color.LightGreen;
            this.btnAutorizar.FlatAppearance.BorderSize = 0;
            this.btnAutorizar.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnAutorizar.Image = global::EvveTia.Properties.Resources.apply_32x32;
            this.btnAutorizar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnAutorizar.Location = new System.Drawing.Point(36, 141);
            this.btnAutorizar.Name = "btnAutorizar";
            this.btnAutorizar.Size = new System.Drawing.Size(126, 47);
            this.btnAutorizar.TabIndex = 59;
            this.btnAutorizar.Text = "Confirmar";
            this.btnAutorizar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this.btnAutorizar.UseVisualStyleBackColor = false;
            this.btnAutorizar.Click += new System.EventHandler(this.btnAutorizar_Click);
            // 
            // lblCValor
            // 
            this.lblCValor.AutoSize = true;
            this.lblCValor.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblCValor.Location = new System.Drawing.Point(62, 100);
            this.lblCValor.Name = "lblCValor";
            this.lblCValor.Size = new System.Drawing.Size(40, 20);
            this.lblCValor.TabIndex = 53;
            this.lblCValor.Text = "0.00";
            // 
            // label8
            // 
            this.label8.AutoSize = true;
            this.label8.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label8.Location = new System.Drawing.Point(6, 99);
            this.label8.Name = "label8";
            this.label8.Size = new System.Drawing.Size(50, 20);
            this.label8.TabIndex = 52;
            this.label8.Text = "Valor:";
            // 
            // lblCFone
            // 
            this.lblCFone.AutoSize = true;
            this.lblCFone.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblCFone.Location = new System.Drawing.Point(56, 68);
            this.lblCFone.Name = "lblCFone";
            this.lblCFone.Size = new System.Drawing.Size(0, 20);
            this.lblCFone.TabIndex = 51;
            // 
            // lblTituloCFone
            // 
            this.lblTituloCFone.AutoSize = true;
            this.lblTituloCFone.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblTituloCFone.Location = new System.Drawing.Point(6, 68);
            this.lblTituloCFone.Name = "lblTituloCFone";
            this.lblTituloCFone.Size = new System.Drawing.Size(50, 20);
            this.lblTituloCFone.TabIndex = 50;
            this.lblTituloCFone.Text = "Fone:";
            // 
            // lblCOper
            // 
            this.lblCOper.AutoSize = true;
            this.lblCOper.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblCOper.Location = new System.Drawing.Point(134, 40);
            this.lblCOper.Name = "lblCOper";
            this.lblCOper.Size = new System.Drawing.Size(39, 20);
            this.lblCOper.TabIndex = 49;
            this.lblCOper.Text = "TIM";
            // 
            // labelX1
            // 
            this.labelX1.BackColor = System.Drawing.Color.Transparent;
            this.labelX1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch;
            // 
            // 
            // 
            this.labelX1.BackgroundStyle.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(255)))), ((int)(((byte)(0)))));
            this.labelX1.BackgroundStyle.BackColor2 = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(195)))), ((int)(((byte)(0)))));
            this.labelX1.BackgroundStyle.BackColorGradientAngle = 90;
            this.labelX1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.labelX1.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelX1.ForeColor = System.Drawing.Color.White;
            this.labelX1.Location = new System.Drawing.Point(0, 4);
            this.labelX1.Name = "labelX1";
            this.labelX1.Size = new System.Drawing.Size(310, 33);
            this.labelX1.Style = DevComponents.DotNetBar.eDotNetBarStyle.Windows7;
            this.labelX1.TabIndex = 48;
            this.labelX1.Text = "Confirmar Recarga";
            this.labelX1.TextAlignment = System.Drawing.StringAlignment.Center;
            // 
            // pngeral
            // 
            this.pngeral.Controls.Add(this.BtnSairVisibilitade);
            this.pngeral.Controls.Add(this.BtnLimpar);
            this.pngeral.Controls.Add(this.BtnConfirmarPrincipal);
            this.pngeral.Controls.Add(this.pnCodCompra);
            this.pngeral.Controls.Add(this.pnOperadoras);
            this.pngeral.Controls.Add(this.button1);
            this.pngeral.Controls.Add(this.txtValRec);
            this.pngeral.Controls.Add(this.lblAmostra);
            this.pngeral.Controls.Add(this.btnAmostra);
            this.pngeral.Controls.Add(this.pnValGeral);
            this.pngeral.Controls.Add(this.pnfone);
            this.pngeral.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pngeral.Location = new System.Drawing.Point(0, 0);
            this.pngeral.Name = "pngeral";
            this.pngeral.Size = new System.Drawing.Size(696, 456);
            this.pngeral.TabIndex = 62;
            // 
            // BtnSairVisibilitade
            // 
            this.BtnSairVisibilitade.ImageOptions.Image = global::EvveTia.Properties.Resources.hide_32x32;
            this.BtnSairVisibilitade.Location = new System.Drawing.Point(398, 400);
            this.BtnSairVisibilitade.Name = "BtnSairVisibilitade";
            this.BtnSairVisibilitade.Size = new System.Drawing.Size(117, 46);
            this.BtnSairVisibilitade.TabIndex = 66;
            this.BtnSairVisibilitade.Text = "OCULTAR";
            this.BtnSairVisibilitade.Click += new System.EventHandler(this.BtnSairVisibilitade_Click);
            // 
            // BtnLimpar
            // 
            this.BtnLimpar.ImageOptions.Image = global::EvveTia.Properties.Resources.deletelist_32x32;
            this.BtnLimpar.Location = new System.Drawing.Point(265, 400);
            this.BtnLimpar.Name = "BtnLimpar";
            this.BtnLimpar.Size = new System.Drawing.Size(127, 46);
            this.BtnLimpar.TabIndex = 65;
            this.BtnLimpar.Text = "LIMPAR";
            this.BtnLimpar.Click += new System.EventHandler(this.BtnLimpar_Click);
            // 
            // BtnConfirmarPrincipal
            // 
            this.BtnConfirmarPrincipal.ImageOptions.Image = global::EvveTia.Properties.Resources.apply_32x32;
            this.BtnConfirmarPrincipal.Location = new System.Drawing.Point(132, 400);
            this.BtnConfirmarPrincipal.Name = "BtnConfirmarPrincipal";
            this.BtnConfirmarPrincipal.Size = new System.Drawing.Size(127, 46);
            this.BtnConfirmarPrincipal.TabIndex = 64;
            this.BtnConfirmarPrincipal.Text = "CONFIRMAR";
            this.BtnConfirmarPrincipal.Click += new System.EventHandler(this.BtnConfirmarPrincipal_Click);
            // 
            // pnCodCompra
            // 
            this.pnCodCompra.Controls.Add(this.txtCodCompra);
            this.pnCodCompra.Controls.Add(this.label1);
            this.pnCodCompra.Location = new System.Drawing.Point(466, 105);
            this.pnCodCompra.Name = "pnCodCompra";
            this.pnCodCompra.Size = new System.Drawing.Size(222, 64);
            this.pnCodCompra.TabIndex = 61;
            this.pnCodCompra.Visible = false;
            // 
            // txtCodCompra
            // 
            this.txtCodCompra.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtCodCompra.Location = new System.Drawing.Point(23, 30);
            this.txtCodCompra.MaxLength = 9;
            this.txtCodCompra.Name = "txtCodCompra";
            this.txtCodCompra.Size = new System.Drawing.Size(175, 26);
            this.txtCodCompra.TabIndex = 12;
            this.txtCodCompra.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtCodCompra_KeyPress);
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Font = new System.Drawing.Font("Microsoft Sans Serif", 14.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label1.ForeColor = System.Drawing.Color.Gray;
            this.label1.Location = new System.Drawing.Point(3, 4);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(206, 24);
            this.label1.TabIndex = 51;
            this.label1.Text = "Informe o Cod. Compra";
            // 
            // pnOperadoras
            // 
            this.pnOperadoras.Controls.Add(this.label13);
            this.pnOperadoras.Controls.Add(this.txtOperadora);
            this.pnOperadoras.Controls.Add(this.label12);
            this.pnOperadoras.Controls.Add(this.lblOper);
            this.pnOperadoras.Controls.Add(this.cmbTipo);
            this.pnOperadoras.Controls.Add(this.label7);
            this.pnOperadoras.Controls.Add(this.label11);
            this.pnOperadoras.Controls.Add(this.label10);
            this.pnOperadoras.Controls.Add(this.label9);
            this.pnOperadoras.Controls.Add(this.btnVivo);
            this.pnOperadoras.Controls.Add(this.lblSelOp);
            this.pnOperadoras.Controls.Add(this.btnTIM);
            this.pnOperadoras.Controls.Add(this.btnOI);
            this.pnOperadoras.Controls.Add(this.btnClaro);
            this.pnOperadoras.Controls.Add(this.cmbOutras);
            this.pnOperadoras.Controls.Add(this.button2);
            this.pnOperadoras.Location = new System.Drawing.Point(3, 3);
            this.pnOperadoras.Name = "pnOperadoras";
            this.pnOperadoras.Size = new System.Drawing.Size(685, 96);
            this.pnOperadoras.TabIndex = 0;
            // 
            // label13
            // 
            this.label13.AutoSize = true;
            this.label13.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label13.Location = new System.Drawing.Point(392, 38);
            this.label13.Name = "label13";
            this.label13.Size = new System.Drawing.Size(14, 13);
            this.label13.TabIndex = 67;
            this.label13.Text = "5";
            // 
            // txtOperadora
            // 
            this.txtOperadora.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtOperadora.Location = new System.Drawing.Point(178, 6);
            this.txtOperadora.MaxLength = 1;
            this.txtOperadora.Name = "txtOperadora";
            this.txtOperadora.Size = new System.Drawing.Size(46, 21);
            this.txtOperadora.TabIndex = 0;
            this.txtOperadora.Enter += new System.EventHandler(this.txtOperadora_Enter);
            this.txtOperadora.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txtOperadora_KeyDown);
            // 
            // label12
            // 
            this.label12.AutoSize = true;
            this.label12.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label12.Location = new System.Drawing.Point(302, 38);
            this.label12.Name = "label12";
            this.label12.Size = new System.Drawing.Size(14, 13);
            this.label12.TabIndex = 67;
            this.label12.Text = "4";
            // 
            // lblOper
            // 
            this.lblOper.AutoSize = true;
            this.lblOper.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblOper.Location = new System.Drawing.Point(230, 9);
            this.lblOper.Name = "lblOper";
            this.lblOper.Size = new System.Drawing.Size(0, 20);
            this.lblOper.TabIndex = 60;
            // 
            // cmbTipo
            // 
            this.cmbTipo.FormattingEnabled = true;
            this.cmbTipo.Items.AddRange(new object[] {
            "Recarga ONLINE",
            "PIN ( Número Cartão )",
            "Recarga Balcão"});
            this.cmbTipo.Location = new System.Drawing.Point(500, 8);
            this.cmbTipo.Name = "cmbTipo";
            this.cmbTipo.Size = new System.Drawing.Size(180, 21);
            this.cmbTipo.TabIndex = 62;
            this.cmbTipo.SelectedIndexChanged += new System.EventHandler(this.cmbTipo_SelectedIndexChanged);
            // 
            // label7
            // 
            this.label7.AutoSize = true;
            this.label7.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label7.ForeColor = System.Drawing.Color.Gray;
            this.label7.Location = new System.Drawing.Point(415, 7);
            this.label7.Name = "label7";
            this.label7.Size = new System.Drawing.Size(79, 20);
            this.label7.TabIndex = 61;
            this.label7.Text = "Operação";
            // 
            // label11
            // 
            this.label11.AutoSize = true;
            this.label11.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label11.Location = new System.Drawing.Point(201, 39);
            this.label11.Name = "label11";
            this.label11.Size = new System.Drawing.Size(14, 13);
            this.label11.TabIndex = 66;
            this.label11.Text = "3";
            // 
            // label10
            // 
            this.label10.AutoSize = true;
            this.label10.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label10.Location = new System.Drawing.Point(109, 39);
            this.label10.Name = "label10";
            this.label10.Size = new System.Drawing.Size(14, 13);
            this.label10.TabIndex = 65;
            this.label10.Text = "2";
            // 
            // label9
            // 
            this.label9.AutoSize = true;
            this.label9.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label9.ForeColor = System.Drawing.Color.Black;
            this.label9.Location = new System.Drawing.Point(6, 39);
            this.label9.Name = "label9";
            this.label9.Size = new System.Drawing.Size(14, 13);
            this.label9.TabIndex = 64;
            this.label9.Text = "1";
            // 
            // button1
            // 
            this.button1.Location = new System.Drawing.Point(9, 414);
            this.button1.Name = "button1";
            this.button1.Size = new System.Drawing.Size(60, 27);
            this.button1.TabIndex = 63;
            this.button1.Text = "button1";
            this.button1.UseVisualStyleBackColor = true;
            this.button1.Visible = false;
            this.button1.Click += new System.EventHandler(this.button1_Click_1);
            // 
            // txtValRec
            // 
            this.txtValRec.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtValRec.Location = new System.Drawing.Point(552, 398);
            this.txtValRec.Name = "txtValRec";
            this.txtValRec.Size = new System.Drawing.Size(131, 22);
            this.txtValRec.TabIndex = 0;
            this.txtValRec.Visible = false;
            // 
            // lblAmostra
            // 
            this.lblAmostra.AutoSize = true;
            this.lblAmostra.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblAmostra.Location = new System.Drawing.Point(686, 414);
            this.lblAmostra.Name = "lblAmostra";
            this.lblAmostra.Size = new System.Drawing.Size(0, 15);
            this.lblAmostra.TabIndex = 53;
            // 
            // FrmRecargaCelular
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(696, 456);
            this.Controls.Add(this.grpConfirm);
            this.Controls.Add(this.pngeral);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FrmRecargaCelular";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "RECARGA DE CELULAR";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.FrmRecargaCelular_FormClosing);
            this.Load += new System.EventHandler(this.FrmRecargaCelular_Load);
            this.pnfone.ResumeLayout(false);
            this.pnfone.PerformLayout();
            this.pnValGeral.ResumeLayout(false);
            this.pnValGeral.PerformLayout();
            this.grpConfirm.ResumeLayout(false);
            this.grpConfirm.PerformLayout();
            this.pngeral.ResumeLayout(false);
            this.pngeral.PerformLayout();
            this.pnCodCompra.ResumeLayout(false);
            this.pnCodCompra.PerformLayout();
            this.pnOperadoras.ResumeLayout(false);
            this.pnOperadoras.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.Label lblSelOp;
        private System.Windows.Forms.Button button2;
        private System.Windows.Forms.ComboBox cmbOutras;
        private System.Windows.Forms.Button btnClaro;
        private System.Windows.Forms.Button btnOI;
        private System.Windows.Forms.Button btnTIM;
        private System.Windows.Forms.Button btnVivo;
        private System.Windows.Forms.Panel pnfone;
        private System.Windows.Forms.Label lblTelefone;
        private System.Windows.Forms.Label lblDDD;
        private System.Windows.Forms.TextBox txtFone;
        private System.Windows.Forms.TextBox txtDDD;
        private System.Windows.Forms.Panel pnValGeral;
        private System.Windows.Forms.Panel pnvalores;
        private System.Windows.Forms.Label lblSelVal;
        private System.Windows.Forms.Button btnAmostra;
        private System.Windows.Forms.GroupBox grpConfirm;
        private System.Windows.Forms.Button btnDesfazer;
        private System.Windows.Forms.Button btnAutorizar;
        private System.Windows.Forms.Label lblCValor;
        private System.Windows.Forms.Label label8;
        private System.Windows.Forms.Label lblCFone;
        private System.Windows.Forms.Label lblTituloCFone;
        private System.Windows.Forms.Label lblCOper;
        private DevComponents.DotNetBar.LabelX labelX1;
        private System.Windows.Forms.Panel pngeral;
        private System.Windows.Forms.Label lblOper;
        private System.Windows.Forms.Label lblAmostra;
        private System.Windows.Forms.TextBox txtValRec;
        private System.Windows.Forms.ComboBox cmbTipo;
        private System.Windows.Forms.Label label7;
        private System.Windows.Forms.Button button1;
        private System.Windows.Forms.TextBox txtOperadora;
        private System.Windows.Forms.Label label13;
        private System.Windows.Forms.Label label12;
        private System.Windows.Forms.Label label11;
        private System.Windows.Forms.Label label10;
        private System.Windows.Forms.Label label9;
        private System.Windows.Forms.TextBox txtSelValor;
        private System.Windows.Forms.Panel pnOperadoras;
        private System.Windows.Forms.Panel pnCodCompra;
        private System.Windows.Forms.TextBox txtCodCompra;
        private System.Windows.Forms.Label label1;
        private DevExpress.XtraEditors.SimpleButton BtnConfirmarPrincipal;
        private DevExpress.XtraEditors.SimpleButton BtnLimpar;
        private DevExpress.XtraEditors.SimpleButton BtnSairVisibilitade;
    }
}
