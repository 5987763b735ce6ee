namespace Max.Desktop.Forms
{
    partial class FrmDownloadXmlNFe
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FrmDownloadXmlNFe));
            this.notifyIcon1 = new System.Windows.Forms.NotifyIcon(this.components);
            this.toolStrip1 = new System.Windows.Forms.ToolStrip();
            this.lblInfo = new System.Windows.Forms.Label();
            this.btnIniciarBusca = new System.Windows.Forms.ToolStripButton();
            this.btnFrmConfig = new System.Windows.Forms.ToolStripButton();
            this.btnOcultar = new System.Windows.Forms.ToolStripButton();
            this.btnFechar = new System.Windows.Forms.ToolStripButton();
            this.btnParar = new System.Windows.Forms.ToolStripButton();
            this.toolStrip1.SuspendLayout();
            this.SuspendLayout();
            // 
            // notifyIcon1
            // 
            this.notifyIcon1.Icon = ((System.Drawing.Icon)(resources.GetObject("notifyIcon1.Icon")));
            this.notifyIcon1.Text = "Download Xml NFe";
            this.notifyIcon1.Visible = true;
            this.notifyIcon1.MouseDoubleClick += new System.Windows.Forms.MouseEventHandler(this.NotifyIcon1_MouseDoubleClick);
            // 
            // toolStrip1
            // 
            this.toolStrip1.ImageScalingSize = new System.Drawing.Size(48, 48);
            this.toolStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.btnIniciarBusca,
            this.btnParar,
            this.btnFrmConfig,
            this.btnOcultar,
            this.btnFechar});
            this.toolStrip1.Location = new System.Drawing.Point(0, 0);
            this.toolStrip1.Name = "toolStrip1";
            this.toolStrip1.Size = new System.Drawing.Size(496, 55);
            this.toolStrip1.TabIndex = 62;
            this.toolStrip1.Text = "toolStrip1";
            // 
            // lblInfo
            // 
            this.lblInfo.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lblInfo.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblInfo.Location = new System.Drawing.Point(0, 55);
            this.lblInfo.Name = "lblInfo";
            this.lblInfo.Size = new System.Drawing.Size(496, 316);
            this.lblInfo.TabIndex = 63;
            this.lblInfo.Text = "lbl";
            // 
            // btnIniciarBusca
            // 
            this.btnIniciarBusca.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnIniciarBusca.Image = global::Max.Desktop.Properties.Resources.download_resume_48px;
            this.btnIniciarBusca.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnIniciarBusca.Name = "btnIniciarBusca";
            this.btnIniciarBusca.Size = new System.Drawing.Size(52, 52);
            this.btnIniciarBusca.Text = "INICIAR";
            this.btnIniciarBusca.Click += new System.EventHandler(this.btnIniciarBusca_Click);
            // 
            // btnFrmConfig
            // 
            this.btnFrmConfig.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnFrmConfig.Image = global::Max.Desktop.Properties.Resources.administrative_tools_48px;
            this.btnFrmConfig.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnFrmConfig.Name = "btnFrmConfig";
            this.btnFrmConfig.Size = new System.Drawing.Size(52, 52);
            this.btnFrmConfig.Text = "CONFIGURAR";
            this.btnFrmConfig.Click += new System.EventHandler(this.btnFrmConfig_Click);
            // 
            // btnOcultar
            // 
            this.btnOcultar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnOcultar.Image = global::Max.Desktop.Properties.Resources.mark_view_as_hidden_48px;
            this.btnOcultar.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnOcultar.Name = "btnOcultar";
            this.btnOcultar.Size = new System.Drawing.Size(52, 52);
            this.btnOcultar.Text = "OCULTAR";
            this.btnOcultar.Click += new System.EventHandler(this.btnOcultar_Click);
            // 
            // btnFechar
            // 
            this.btnFechar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnFechar.Image = global::Max.Desktop.Properties.Resources.export_48px;
            this.btnFechar.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnFechar.Name = "btnFechar";
            this.btnFechar.Size = new System.Drawing.Size(52, 52);
            this.btnFechar.Text = "SAIR";
            this.btnFechar.Click += new System.EventHandler(this.btnFechar_Click);
            // 
            // btnParar
            // 
            this.btnParar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnParar.Image = global::Max.Desktop.Properties.Resources.private_48px;
            this.btnParar.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnParar.Name = "btnParar";
            this.btnParar.Size = new System.Drawing.Size(52, 52);
            this.btnParar.Text = "PARAR";
            this.btnParar.Click += new System.EventHandler(this.btnParar_Click);
            // 
            // FrmDownloadXmlNFe
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.White;
            this.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center;
            this.ClientSize = new System.Drawing.Size(496, 371);
            this.ControlBox = false;
            this.Controls.Add(this.lblInfo);
            this.Controls.Add(this.toolStrip1);
            this.DoubleBuffered = true;
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "FrmDownloadXmlNFe";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Download Xml NFe";
            this.WindowState = System.Windows.Forms.FormWindowState.Minimized;
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.FrmDownloadXmlNFe_FormClosing);
            this.Load += new System.EventHandler(this.FrmDownloadXmlNFe_Load);
            this.Resize += new System.EventHandler(this.FrmDownloadXmlNFe_Resize);
            this.toolStrip1.ResumeLayout(false);
            this.toolStrip1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.NotifyIcon notifyIcon1;
        private System.Windows.Forms.ToolStrip toolStrip1;
        private System.Windows.Forms.ToolStripButton btnIniciarBusca;
        private System.Windows.Forms.ToolStripButton btnFrmConfig;
        private System.Windows.Forms.ToolStripButton btnOcultar;
        private System.Windows.Forms.Label lblInfo;
        private System.Windows.Forms.ToolStripButton btnFechar;
        private System.Windows.Forms.ToolStripButton btnParar;
    }
}
