namespace EvveTia.Forms
{
    partial class FrmFilProd
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        public Janus.Windows.GridEX.GridEX Grid;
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
            Janus.Windows.GridEX.GridEXLayout dgResultado_Layout_0 = new Janus.Windows.GridEX.GridEXLayout();
            Janus.Windows.Common.Layouts.JanusLayoutReference dgResultado_Layout_0_Reference_0 = new Janus.Windows.Common.Layouts.JanusLayoutReference("GridEXLayoutData.RootTable.Columns.Column1.ButtonImage");
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FrmFilProd));
            Janus.Windows.Common.Layouts.JanusLayoutReference dgResultado_Layout_0_Reference_1 = new Janus.Windows.Common.Layouts.JanusLayoutReference("GridEXLayoutData.SelectedFormatStyle.BackgroundImage");
            Janus.Windows.Common.Layouts.JanusLayoutReference dgResultado_Layout_0_Reference_2 = new Janus.Windows.Common.Layouts.JanusLayoutReference("GridEXLayoutData.SelectedInactiveFormatStyle.BackgroundImage");
            this.dgResultado = new Janus.Windows.GridEX.GridEX();
            this.label3 = new System.Windows.Forms.Label();
            this.cmdCancela = new System.Windows.Forms.Button();
            this.cmdOk = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.dgResultado)).BeginInit();
            this.SuspendLayout();
            // 
            // dgResultado
            // 
            this.dgResultado.AlternatingColors = true;
            this.dgResultado.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(230)))), ((int)(((byte)(239)))), ((int)(((byte)(248)))));
            this.dgResultado.DynamicFiltering = true;
            this.dgResultado.EnterKeyBehavior = Janus.Windows.GridEX.EnterKeyBehavior.MoveToNextField;
            this.dgResultado.FilterMode = Janus.Windows.GridEX.FilterMode.Automatic;
            this.dgResultado.FilterRowButtonStyle = Janus.Windows.GridEX.FilterRowButtonStyle.ConditionOperatorDropDown;
            this.dgResultado.FilterRowUpdateMode = Janus.Windows.GridEX.FilterRowUpdateMode.WhenValueChanges;
            this.dgResultado.FocusStyle = Janus.Windows.GridEX.FocusStyle.Dotted;
            this.dgResultado.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.dgResultado.GridLines = Janus.Windows.GridEX.GridLines.None;
            this.dgResultado.GridLineStyle = Janus.Windows.GridEX.GridLineStyle.Dotted;
            this.dgResultado.GroupByBoxVisible = false;
            this.dgResultado.GroupExpandBoxStyle = Janus.Windows.GridEX.ExpandBoxStyle.Hover;
            this.dgResultado.GroupRowVisualStyle = Janus.Windows.GridEX.GroupRowVisualStyle.UseControlStyle;
            this.dgResultado.HideSelection = Janus.Windows.GridEX.HideSelection.HighlightInactive;
            dgResultado_Layout_0.Description = "tes";
            dgResultado_Layout_0.IsCurrentLayout = true;
            dgResultado_Layout_0.Key = "Grid1";
            dgResultado_Layout_0_Reference_0.Instance = ((object)(resources.GetObject("dgResultado_Layout_0_Reference_0.Instance")));
            dgResultado_Layout_0_Reference_1.Instance = ((object)(resources.GetObject("dgResultado_Layout_0_Reference_1.Instance")));
            dgResultado_Layout_0_Reference_2.Instance = ((object)(resources.GetObject("dgResultado_Layout_0_Reference_2.Instance")));
            dgResultado_Layout_0.LayoutReferences.AddRange(new Janus.Windows.Common.Layouts.JanusLayoutReference[] {
            dgResultado_Layout_0_Reference_0,
            dgResultado_Layout_0_Reference_1,
            dgResultado_Layout_0_Reference_2});
            dgResultado_Layout_0.LayoutString = resources.GetString("dgResultado_Layout_0.LayoutString");
            this.dgResultado.Layouts.AddRange(new Janus.Windows.GridEX.GridEXLayout[] {
            dgResultado_Layout_0});
            this.dgResultado.Location = new System.Drawing.Point(1, 28);
            this.dgResultado.Name = "dgResultado";
            this.dgResultado.RowHeaders = Janus.Windows.GridEX.InheritableBoolean.True;
            this.dgResultado.ScrollBars = Janus.Windows.GridEX.ScrollBars.Horizontal;
            this.dgResultado.SelectedFormatStyle.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("dgResultado.SelectedFormatStyle.BackgroundImage")));
            this.dgResultado.SelectedFormatStyle.BackgroundImageDrawMode = Janus.Windows.GridEX.BackgroundImageDrawMode.OntoHeader;
            this.dgResultado.SelectedFormatStyle.ForeColor = System.Drawing.Color.Blue;
            this.dgResultado.SelectedInactiveFormatStyle.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("dgResultado.SelectedInactiveFormatStyle.BackgroundImage")));
            this.dgResultado.SelectedInactiveFormatStyle.BackgroundImageDrawMode = Janus.Windows.GridEX.BackgroundImageDrawMode.OntoHeader;
            this.dgResultado.SelectionMode = Janus.Windows.GridEX.SelectionMode.MultipleSelection;
            this.dgResultado.Size = new System.Drawing.Size(466, 359);
            this.dgResultado.TabIndex = 318;
            this.dgResultado.TableHeaders = Janus.Windows.GridEX.InheritableBoolean.True;
            this.dgResultado.TotalRowPosition = Janus.Windows.GridEX.TotalRowPosition.BottomFixed;
            this.dgResultado.UseGroupRowSelector = true;
            this.dgResultado.VisualStyle = Janus.Windows.GridEX.VisualStyle.Office2007;
            this.dgResultado.ColumnButtonClick += new Janus.Windows.GridEX.ColumnActionEventHandler(this.dgResultado_ColumnButtonClick);
            // 
            // label3
            // 
            this.label3.BackColor = System.Drawing.Color.DodgerBlue;
            this.label3.Location = new System.Drawing.Point(-3, 0);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(482, 23);
            this.label3.TabIndex = 319;
            this.label3.Text = "Criar Formula/Valor";
            this.label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // cmdCancela
            // 
            this.cmdCancela.Image = global::EvveTia.Properties.Resources.Error;
            this.cmdCancela.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.cmdCancela.Location = new System.Drawing.Point(319, 393);
            this.cmdCancela.Name = "cmdCancela";
            this.cmdCancela.Size = new System.Drawing.Size(146, 46);
            this.cmdCancela.TabIndex = 321;
            this.cmdCancela.Text = "Cancela          ";
            this.cmdCancela.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.cmdCancela.UseVisualStyleBackColor = true;
            this.cmdCancela.Click += new System.EventHandler(this.cmdCancela_Click);
            // 
            // cmdOk
            // 
            this.cmdOk.Image = global::EvveTia.Properties.Resources.Confirm;
            this.cmdOk.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.cmdOk.Location = new System.Drawing.Point(187, 393);
            this.cmdOk.Name = "cmdOk";
            this.cmdOk.Size = new System.Drawing.Size(126, 46);
            this.cmdOk.TabIndex = 320;
            this.cmdOk.Text = "Confirma      ";
            this.cmdOk.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.cmdOk.UseVisualStyleBackColor = true;
            this.cmdOk.Click += new System.EventHandler(this.cmdOk_Click);
            // 
            // FrmFilProd
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(469, 438);
            this.Controls.Add(this.cmdCancela);
            this.Controls.Add(this.cmdOk);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.dgResultado);
            this.DoubleBuffered = true;
            this.Name = "FrmFilProd";
            this.Text = "Filtro de Produto";
            this.Load += new System.EventHandler(this.FrmFilProd_Load);
            ((System.ComponentModel.ISupportInitialize)(this.dgResultado)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion
        public Janus.Windows.GridEX.GridEX dgResultado;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Button cmdCancela;
        private System.Windows.Forms.Button cmdOk;
    }
}
