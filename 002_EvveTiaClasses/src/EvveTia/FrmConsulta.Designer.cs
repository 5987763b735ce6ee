namespace EvveTia
{
    partial class FrmCons
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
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
            Janus.Windows.GridEX.GridEXLayout dgConsulta_Layout_0 = new Janus.Windows.GridEX.GridEXLayout();
            Janus.Windows.Common.Layouts.JanusLayoutReference dgConsulta_Layout_0_Reference_0 = new Janus.Windows.Common.Layouts.JanusLayoutReference("GridEXLayoutData.SelectedFormatStyle.BackgroundImage");
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FrmCons));
            Janus.Windows.Common.Layouts.JanusLayoutReference dgConsulta_Layout_0_Reference_1 = new Janus.Windows.Common.Layouts.JanusLayoutReference("GridEXLayoutData.SelectedInactiveFormatStyle.BackgroundImage");
            this.panel1 = new System.Windows.Forms.Panel();
            this.dgConsulta = new Janus.Windows.GridEX.GridEX();
            this.panel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgConsulta)).BeginInit();
            this.SuspendLayout();
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.dgConsulta);
            this.panel1.Location = new System.Drawing.Point(2, 37);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(976, 363);
            this.panel1.TabIndex = 0;
            // 
            // dgConsulta
            // 
            this.dgConsulta.AllowEdit = Janus.Windows.GridEX.InheritableBoolean.False;
            this.dgConsulta.AlternatingColors = true;
            this.dgConsulta.BackColor = System.Drawing.Color.FromArgb(230, 239, 248);
            this.dgConsulta.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dgConsulta.DynamicFiltering = true;
            this.dgConsulta.EnterKeyBehavior = Janus.Windows.GridEX.EnterKeyBehavior.None;
            this.dgConsulta.FilterMode = Janus.Windows.GridEX.FilterMode.Automatic;
            this.dgConsulta.FilterRowButtonStyle = Janus.Windows.GridEX.FilterRowButtonStyle.ConditionOperatorDropDown;
            this.dgConsulta.FilterRowUpdateMode = Janus.Windows.GridEX.FilterRowUpdateMode.WhenValueChanges;
            this.dgConsulta.FocusStyle = Janus.Windows.GridEX.FocusStyle.Solid;
            this.dgConsulta.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.dgConsulta.GridLines = Janus.Windows.GridEX.GridLines.Both;
            this.dgConsulta.GridLineStyle = Janus.Windows.GridEX.GridLineStyle.Solid;
            this.dgConsulta.GroupByBoxVisible = false;
            this.dgConsulta.GroupExpandBoxStyle = Janus.Windows.GridEX.ExpandBoxStyle.SquareBox;
            this.dgConsulta.GroupRowVisualStyle = Janus.Windows.GridEX.GroupRowVisualStyle.UseRowStyle;
            this.dgConsulta.HideSelection = Janus.Windows.GridEX.HideSelection.Highlight;
            dgConsulta_Layout_0.Description = "tes";
            dgConsulta_Layout_0.IsCurrentLayout = true;
            dgConsulta_Layout_0.Key = "Grid1";
            dgConsulta_Layout_0_Reference_0.Instance = ((object)(resources.GetObject("dgConsulta_Layout_0_Reference_0.Instance")));
            dgConsulta_Layout_0_Reference_1.Instance = ((object)(resources.GetObject("dgConsulta_Layout_0_Reference_1.Instance")));
            dgConsulta_Layout_0.LayoutReferences.AddRange(new Janus.Windows.Common.Layouts.JanusLayoutReference[] {
            dgConsulta_Layout_0_Reference_0,
            dgConsulta_Layout_0_Reference_1});
            dgConsulta_Layout_0.LayoutString = resources.GetString("dgConsulta_Layout_0.LayoutString");
            this.dgConsulta.Layouts.AddRange(new Janus.Windows.GridEX.GridEXLayout[] {
            dgConsulta_Layout_0});
            this.dgConsulta.Location = new System.Drawing.Point(0, 0);
            this.dgConsulta.Name = "dgConsulta";
            this.dgConsulta.RowHeaders = Janus.Windows.GridEX.InheritableBoolean.True;
            this.dgConsulta.ScrollBars = Janus.Windows.GridEX.ScrollBars.Automatic;
            this.dgConsulta.SelectedFormatStyle.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("dgConsulta.SelectedFormatStyle.BackgroundImage")));
            this.dgConsulta.SelectedFormatStyle.BackgroundImageDrawMode = Janus.Windows.GridEX.BackgroundImageDrawMode.Stretch;
            this.dgConsulta.SelectedFormatStyle.ForeColor = System.Drawing.Color.Blue;
            this.dgConsulta.SelectedInactiveFormatStyle.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("dgConsulta.SelectedInactiveFormatStyle.BackgroundImage")));
            this.dgConsulta.SelectedInactiveFormatStyle.BackgroundImageDrawMode = Janus.Windows.GridEX.BackgroundImageDrawMode.Stretch;
            this.dgConsulta.SelectionMode = Janus.Windows.GridEX.SelectionMode.MultipleSelection;
            this.dgConsulta.Size = new System.Drawing.Size(976, 363);
            this.dgConsulta.TabIndex = 316;
            this.dgConsulta.TableHeaders = Janus.Windows.GridEX.InheritableBoolean.True;
            this.dgConsulta.TotalRowPosition = Janus.Windows.GridEX.TotalRowPosition.BottomFixed;
            this.dgConsulta.UseGroupRowSelector = true;
            this.dgConsulta.VisualStyle = Janus.Windows.GridEX.VisualStyle.Office2007;
            this.dgConsulta.FormattingRow += new Janus.Windows.GridEX.RowLoadEventHandler(this.dgConsulta_FormattingRow);
            this.dgConsulta.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.dgConsulta_KeyPress);
            // 
            // FrmCons
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(977, 401);
            this.Controls.Add(this.panel1);
            this.DoubleBuffered = true;
            this.Name = "FrmCons";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Consulta";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.FrmCons_FormClosing);
            this.Load += new System.EventHandler(this.FrmCons_Load);
            this.KeyUp += new System.Windows.Forms.KeyEventHandler(this.FrmCons_KeyUp);
            this.panel1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgConsulta)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.Panel panel1;
        public Janus.Windows.GridEX.GridEX dgConsulta;
    }
}
