namespace fvp3.Controls
{
    partial class HomeControl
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

        private void InitializeComponent()
        {
            this.welcomeLabel = new DevExpress.XtraEditors.LabelControl();
            this.questionLabel = new DevExpress.XtraEditors.LabelControl();
            this.simpleButton2 = new DevExpress.XtraEditors.SimpleButton();
            this.simpleButton1 = new DevExpress.XtraEditors.SimpleButton();
            this.simpleButton3 = new DevExpress.XtraEditors.SimpleButton();
            this.hyperlinkLabelControl1 = new DevExpress.XtraEditors.HyperlinkLabelControl();
            this.SuspendLayout();
            // 
            // welcomeLabel
            // 
            this.welcomeLabel.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.welcomeLabel.Appearance.Font = new System.Drawing.Font("Tahoma", 28F);
            this.welcomeLabel.Appearance.ForeColor = System.Drawing.Color.FromArgb(1, 87, 155);
            this.welcomeLabel.Appearance.Options.UseFont = true;
            this.welcomeLabel.Appearance.Options.UseForeColor = true;
            this.welcomeLabel.Location = new System.Drawing.Point(173, 139);
            this.welcomeLabel.Name = "welcomeLabel";
            this.welcomeLabel.Size = new System.Drawing.Size(455, 45);
            this.welcomeLabel.TabIndex = 11;
            this.welcomeLabel.Text = "Welcome to File Viewer Plus";
            // 
            // questionLabel
            // 
            this.questionLabel.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.questionLabel.Appearance.Font = new System.Drawing.Font("Segoe UI", 13F);
            this.questionLabel.Appearance.Options.UseFont = true;
            this.questionLabel.Location = new System.Drawing.Point(296, 203);
            this.questionLabel.Name = "questionLabel";
            this.questionLabel.Size = new System.Drawing.Size(209, 23);
            this.questionLabel.TabIndex = 10;
            this.questionLabel.Text = "What would you like to do?";
            // 
            // simpleButton2
            // 
            this.simpleButton2.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.simpleButton2.Appearance.BackColor = System.Drawing.Color.FromArgb(2, 136, 209);
            this.simpleButton2.Appearance.BorderColor = System.Drawing.Color.FromArgb(2, 136, 209);
            this.simpleButton2.Appearance.Font = new System.Drawing.Font("Segoe UI", 13F);
            this.simpleButton2.Appearance.ForeColor = System.Drawing.Color.White;
            this.simpleButton2.Appearance.Options.UseBackColor = true;
            this.simpleButton2.Appearance.Options.UseBorderColor = true;
            this.simpleButton2.Appearance.Options.UseFont = true;
            this.simpleButton2.Appearance.Options.UseForeColor = true;
            this.simpleButton2.AppearanceHovered.BackColor = System.Drawing.Color.FromArgb(3, 155, 229);
            this.simpleButton2.AppearanceHovered.Options.UseBackColor = true;
            this.simpleButton2.AppearancePressed.BackColor = System.Drawing.Color.FromArgb(2, 136, 209);
            this.simpleButton2.AppearancePressed.Options.UseBackColor = true;
            this.simpleButton2.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.simpleButton2.ImageOptions.AllowGlyphSkinning = DevExpress.Utils.DefaultBoolean.True;
            this.simpleButton2.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter;
            this.simpleButton2.ImageOptions.ImageToTextIndent = 12;
            this.simpleButton2.ImageOptions.SvgImage = fvp3.Properties.Resources.icons8_open;
            this.simpleButton2.ImageOptions.SvgImageSize = new System.Drawing.Size(32, 32);
            this.simpleButton2.Location = new System.Drawing.Point(200, 253);
            this.simpleButton2.Name = "simpleButton2";
            this.simpleButton2.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.False;
            this.simpleButton2.Size = new System.Drawing.Size(400, 64);
            this.simpleButton2.TabIndex = 13;
            this.simpleButton2.Text = "Open a file";
            this.simpleButton2.Click += new System.EventHandler(this.simpleButton2_Click);
            // 
            // simpleButton1
            // 
            this.simpleButton1.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.simpleButton1.Appearance.BackColor = System.Drawing.Color.FromArgb(2, 136, 209);
            this.simpleButton1.Appearance.BorderColor = System.Drawing.Color.FromArgb(2, 136, 209);
            this.simpleButton1.Appearance.Font = new System.Drawing.Font("Segoe UI", 13F);
            this.simpleButton1.Appearance.ForeColor = System.Drawing.Color.White;
            this.simpleButton1.Appearance.Options.UseBackColor = true;
            this.simpleButton1.Appearance.Options.UseBorderColor = true;
            this.simpleButton1.Appearance.Options.UseFont = true;
            this.simpleButton1.Appearance.Options.UseForeColor = true;
            this.simpleButton1.AppearanceHovered.BackColor = System.Drawing.Color.FromArgb(3, 155, 229);
            this.simpleButton1.AppearanceHovered.Options.UseBackColor = true;
            this.simpleButton1.AppearancePressed.BackColor = System.Drawing.Color.FromArgb(2, 136, 209);
            this.simpleButton1.AppearancePressed.Options.UseBackColor = true;
            this.simpleButton1.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.simpleButton1.ImageOptions.AllowGlyphSkinning = DevExpress.Utils.DefaultBoolean.True;
            this.simpleButton1.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter;
            this.simpleButton1.ImageOptions.ImageToTextIndent = 12;
            this.simpleButton1.ImageOptions.SvgImage = fvp3.Properties.Resources.icons8_convert;
            this.simpleButton1.ImageOptions.SvgImageSize = new System.Drawing.Size(32, 32);
            this.simpleButton1.Location = new System.Drawing.Point(200, 533);
            this.simpleButton1.Name = "simpleButton1";
            this.simpleButton1.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.False;
            this.simpleButton1.Size = new System.Drawing.Size(400, 64);
            this.simpleButton1.TabIndex = 14;
            this.simpleButton1.Text = "Convert a file";
            this.simpleButton1.Visible = false;
            this.simpleButton1.Click += new System.EventHandler(this.simpleButton1_Click);
            // 
            // simpleButton3
            // 
            this.simpleButton3.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.simpleButton3.Appearance.BackColor = System.Drawing.Color.FromArgb(2, 136, 209);
            this.simpleButton3.Appearance.BorderColor = System.Drawing.Color.FromArgb(2, 136, 209);
            this.simpleButton3.Appearance.Font = new System.Drawing.Font("Segoe UI", 13F);
            this.simpleButton3.Appearance.ForeColor = System.Drawing.Color.White;
            this.simpleButton3.Appearance.Options.UseBackColor = true;
            this.simpleButton3.Appearance.Options.UseBorderColor = true;
            this.simpleButton3.Appearance.Options.UseFont = true;
            this.simpleButton3.Appearance.Options.UseForeColor = true;
            this.simpleButton3.AppearanceHovered.BackColor = System.Drawing.Color.FromArgb(3, 155, 229);
            this.simpleButton3.AppearanceHovered.Options.UseBackColor = true;
            this.simpleButton3.AppearancePressed.BackColor = System.Drawing.Color.FromArgb(2, 136, 209);
            this.simpleButton3.AppearancePressed.Options.UseBackColor = true;
            this.simpleButton3.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.simpleButton3.ImageOptions.AllowGlyphSkinning = DevExpress.Utils.DefaultBoolean.True;
            this.simpleButton3.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter;
            this.simpleButton3.ImageOptions.ImageToTextIndent = 12;
            this.simpleButton3.ImageOptions.SvgImage = fvp3.Properties.Resources.icons8_refresh2;
            this.simpleButton3.ImageOptions.SvgImageSize = new System.Drawing.Size(32, 32);
            this.simpleButton3.Location = new System.Drawing.Point(200, 338);
            this.simpleButton3.Name = "simpleButton3";
            this.simpleButton3.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.False;
            this.simpleButton3.Size = new System.Drawing.Size(400, 64);
            this.simpleButton3.TabIndex = 15;
            this.simpleButton3.Text = "Convert files";
            this.simpleButton3.Click += new System.EventHandler(this.simpleButton3_Click);
            // 
            // hyperlinkLabelControl1
            // 
            this.hyperlinkLabelControl1.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.hyperlinkLabelControl1.Appearance.Font = new System.Drawing.Font("Segoe UI", 13F);
            this.hyperlinkLabelControl1.Appearance.Options.UseFont = true;
            this.hyperlinkLabelControl1.Cursor = System.Windows.Forms.Cursors.Hand;
            this.hyperlinkLabelControl1.Location = new System.Drawing.Point(341, 428);
            this.hyperlinkLabelControl1.Name = "hyperlinkLabelControl1";
            this.hyperlinkLabelControl1.Size = new System.Drawing.Size(119, 23);
            this.hyperlinkLabelControl1.TabIndex = 16;
            this.hyperlinkLabelControl1.Text = "Help me decide";
            this.hyperlinkLabelControl1.Click += new System.EventHandler(this.hyperlinkLabelControl1_Click);
            // 
            // HomeControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.hyperlinkLabelControl1);
            this.Controls.Add(this.simpleButton3);
            this.Controls.Add(this.simpleButton1);
            this.Controls.Add(this.simpleButton2);
            this.Controls.Add(this.welcomeLabel);
            this.Controls.Add(this.questionLabel);
            this.Name = "HomeControl";
            this.Size = new System.Drawing.Size(800, 600);
            this.Load += new System.EventHandler(this.HomeControl_Load);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private DevExpress.XtraEditors.LabelControl welcomeLabel;
        private DevExpress.XtraEditors.LabelControl questionLabel;
        private DevExpress.XtraEditors.SimpleButton simpleButton2;
        private DevExpress.XtraEditors.SimpleButton simpleButton1;
        private DevExpress.XtraEditors.SimpleButton simpleButton3;
        private DevExpress.XtraEditors.HyperlinkLabelControl hyperlinkLabelControl1;
    }
}
