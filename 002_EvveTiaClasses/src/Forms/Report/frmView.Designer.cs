namespace EvveTia.Classes.Forms.Report
{
    partial class frmView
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmView));
            Janus.Windows.GridEX.GridEXLayout gridResultadoConsulta_Layout_0 = new Janus.Windows.GridEX.GridEXLayout();
            Janus.Windows.Common.Layouts.JanusLayoutReference gridResultadoConsulta_Layout_0_Reference_0 = new Janus.Windows.Common.Layouts.JanusLayoutReference("GridEXLayoutData.SelectedFormatStyle.BackgroundImage");
            Janus.Windows.Common.Layouts.JanusLayoutReference gridResultadoConsulta_Layout_0_Reference_1 = new Janus.Windows.Common.Layouts.JanusLayoutReference("GridEXLayoutData.SelectedInactiveFormatStyle.BackgroundImage");
            Janus.Windows.Common.Layouts.JanusLayoutReference gridResultadoConsulta_Layout_0_Reference_2 = new Janus.Windows.Common.Layouts.JanusLayoutReference("GridEXLayoutData.TotalRowFormatStyle.BackgroundImage");
            Janus.Windows.GridEX.GridEXLayout gridParametrosView_Layout_0 = new Janus.Windows.GridEX.GridEXLayout();
            Janus.Windows.Common.Layouts.JanusLayoutReference gridParametrosView_Layout_0_Reference_0 = new Janus.Windows.Common.Layouts.JanusLayoutReference("GridEXLayoutData.SelectedFormatStyle.BackgroundImage");
            Janus.Windows.Common.Layouts.JanusLayoutReference gridParametrosView_Layout_0_Reference_1 = new Janus.Windows.Common.Layouts.JanusLayoutReference("GridEXLayoutData.SelectedInactiveFormatStyle.BackgroundImage");
            Janus.Windows.Common.Layouts.JanusLayoutReference gridParametrosView_Layout_0_Reference_2 = new Janus.Windows.Common.Layouts.JanusLayoutReference("GridEXLayoutData.TotalRowFormatStyle.BackgroundImage");
            this.barMenu = new DevComponents.DotNetBar.Bar();
            this.btnConsultarRptView = new DevComponents.DotNetBar.ButtonItem();
            this.gridResultadoConsulta = new Janus.Windows.GridEX.GridEX();
            this.expandablePanel1 = new DevComponents.DotNetBar.ExpandablePanel();
            this.expandablePanel2 = new DevComponents.DotNetBar.ExpandablePanel();
            this.gridParametrosView = new Janus.Windows.GridEX.GridEX();
            ((System.ComponentModel.ISupportInitialize)(this.barMenu)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.gridResultadoConsulta)).BeginInit();
            this.expandablePanel1.SuspendLayout();
            this.expandablePanel2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.gridParametrosView)).BeginInit();
            this.SuspendLayout();
            // 
            // barMenu
            // 
            this.barMenu.AccessibleDescription = "bar1 (bar1)";
            this.barMenu.AccessibleName = "bar1";
            this.barMenu.AccessibleRole = System.Windows.Forms.AccessibleRole.ToolBar;
            this.barMenu.AutoCreateCaptionMenu = false;
            this.barMenu.CanAutoHide = false;
            this.barMenu.CanCustomize = false;
            this.barMenu.CanDockBottom = false;
            this.barMenu.CanDockLeft = false;
            this.barMenu.CanDockRight = false;
            this.barMenu.CanDockTab = false;
            this.barMenu.CanDockTop = false;
            this.barMenu.CanMove = false;
            this.barMenu.CanReorderTabs = false;
            this.barMenu.CanUndock = false;
            this.barMenu.Dock = System.Windows.Forms.DockStyle.Top;
            this.barMenu.DockTabAlignment = DevComponents.DotNetBar.eTabStripAlignment.Top;
            this.barMenu.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.barMenu.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.btnConsultarRptView});
            this.barMenu.Location = new System.Drawing.Point(0, 0);
            this.barMenu.Name = "barMenu";
            this.barMenu.RoundCorners = false;
            this.barMenu.ShowToolTips = false;
            this.barMenu.Size = new System.Drawing.Size(828, 41);
            this.barMenu.Stretch = true;
            this.barMenu.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
            this.barMenu.TabIndex = 13;
            this.barMenu.TabStop = false;
            this.barMenu.Text = "bar1";
            // 
            // btnConsultarRptView
            // 
            this.btnConsultarRptView.BeginGroup = true;
            this.btnConsultarRptView.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
            this.btnConsultarRptView.Image = ((System.Drawing.Image)(resources.GetObject("btnConsultarRptView.Image")));
            this.btnConsultarRptView.Name = "btnConsultarRptView";
            this.btnConsultarRptView.Text = "Consultar";
            this.btnConsultarRptView.Click += new System.EventHandler(this.btnConsultarRptView_Click);
            // 
            // gridResultadoConsulta
            // 
            this.gridResultadoConsulta.AllowEdit = Janus.Windows.GridEX.InheritableBoolean.False;
            this.gridResultadoConsulta.AlternatingColors = true;
            this.gridResultadoConsulta.BackColor = System.Drawing.Color.White;
            this.gridResultadoConsulta.BorderStyle = Janus.Windows.GridEX.BorderStyle.None;
            this.gridResultadoConsulta.CellToolTip = Janus.Windows.GridEX.CellToolTip.Display;
            this.gridResultadoConsulta.Dock = System.Windows.Forms.DockStyle.Fill;
            this.gridResultadoConsulta.EnterKeyBehavior = Janus.Windows.GridEX.EnterKeyBehavior.NextCell;
            this.gridResultadoConsulta.FilterRowButtonStyle = Janus.Windows.GridEX.FilterRowButtonStyle.ConditionOperatorDropDown;
            this.gridResultadoConsulta.FocusCellDisplayMode = Janus.Windows.GridEX.FocusCellDisplayMode.UseSelectedFormatStyle;
            this.gridResultadoConsulta.FocusCellFormatStyle.BackgroundImageDrawMode = Janus.Windows.GridEX.BackgroundImageDrawMode.CenterScaleAspectRatio;
            this.gridResultadoConsulta.FocusCellFormatStyle.ImageHorizontalAlignment = Janus.Windows.GridEX.ImageHorizontalAlignment.Near;
            this.gridResultadoConsulta.FocusCellFormatStyle.ImageVerticalAlignment = Janus.Windows.GridEX.ImageVerticalAlignment.Center;
            this.gridResultadoConsulta.FocusCellFormatStyle.LineAlignment = Janus.Windows.GridEX.TextAlignment.Center;
            this.gridResultadoConsulta.FocusStyle = Janus.Windows.GridEX.FocusStyle.Dotted;
            this.gridResultadoConsulta.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.gridResultadoConsulta.GridLines = Janus.Windows.GridEX.GridLines.None;
            this.gridResultadoConsulta.GridLineStyle = Janus.Windows.GridEX.GridLineStyle.Dotted;
            this.gridResultadoConsulta.GroupByBoxVisible = false;
            this.gridResultadoConsulta.GroupExpandBoxStyle = Janus.Windows.GridEX.ExpandBoxStyle.ExpandButton;
            this.gridResultadoConsulta.GroupRowVisualStyle = Janus.Windows.GridEX.GroupRowVisualStyle.UseControlStyle;
            this.gridResultadoConsulta.HideSelection = Janus.Windows.GridEX.HideSelection.Highlight;
            this.gridResultadoConsulta.Hierarchical = true;
            gridResultadoConsulta_Layout_0.Description = "tes";
            gridResultadoConsulta_Layout_0.IsCurrentLayout = true;
            gridResultadoConsulta_Layout_0.Key = "Grid1";
            gridResultadoConsulta_Layout_0_Reference_0.Instance = ((object)(resources.GetObject("gridResultadoConsulta_Layout_0_Reference_0.Instance")));
            gridResultadoConsulta_Layout_0_Reference_1.Instance = ((object)(resources.GetObject("gridResultadoConsulta_Layout_0_Reference_1.Instance")));
            gridResultadoConsulta_Layout_0_Reference_2.Instance = ((object)(resources.GetObject("gridResultadoConsulta_Layout_0_Reference_2.Instance")));
            gridResultadoConsulta_Layout_0.LayoutReferences.AddRange(new Janus.Windows.Common.Layouts.JanusLayoutReference[] {
            gridResultadoConsulta_Layout_0_Reference_0,
            gridResultadoConsulta_Layout_0_Reference_1,
            gridResultadoConsulta_Layout_0_Reference_2});
            gridResultadoConsulta_Layout_0.LayoutString = resources.GetString("gridResultadoConsulta_Layout_0.LayoutString");
            this.gridResultadoConsulta.Layouts.AddRange(new Janus.Windows.GridEX.GridEXLayout[] {
            gridResultadoConsulta_Layout_0});
            this.gridResultadoConsulta.Location = new System.Drawing.Point(0, 26);
            this.gridResultadoConsulta.Name = "gridResultadoConsulta";
            this.gridResultadoConsulta.ScrollBars = Janus.Windows.GridEX.ScrollBars.Both;
            this.gridResultadoConsulta.SelectedFormatStyle.BackColor = System.Drawing.Color.White;
            this.gridResultadoConsulta.SelectedFormatStyle.BackColorGradient = System.Drawing.Color.White;
            this.gridResultadoConsulta.SelectedFormatStyle.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("gridResultadoConsulta.SelectedFormatStyle.BackgroundImage")));
            this.gridResultadoConsulta.SelectedFormatStyle.BackgroundImageDrawMode = Janus.Windows.GridEX.BackgroundImageDrawMode.CenterScaleAspectRatio;
            this.gridResultadoConsulta.SelectedFormatStyle.ForeColor = System.Drawing.Color.MediumBlue;
            this.gridResultadoConsulta.SelectedFormatStyle.ImageHorizontalAlignment = Janus.Windows.GridEX.ImageHorizontalAlignment.Near;
            this.gridResultadoConsulta.SelectedFormatStyle.ImageVerticalAlignment = Janus.Windows.GridEX.ImageVerticalAlignment.Center;
            this.gridResultadoConsulta.SelectedFormatStyle.LineAlignment = Janus.Windows.GridEX.TextAlignment.Center;
            this.gridResultadoConsulta.SelectedInactiveFormatStyle.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("gridResultadoConsulta.SelectedInactiveFormatStyle.BackgroundImage")));
            this.gridResultadoConsulta.SelectedInactiveFormatStyle.BackgroundImageDrawMode = Janus.Windows.GridEX.BackgroundImageDrawMode.CenterScaleAspectRatio;
            this.gridResultadoConsulta.SelectedInactiveFormatStyle.ForeColor = System.Drawing.Color.MediumBlue;
            this.gridResultadoConsulta.SelectedInactiveFormatStyle.ImageHorizontalAlignment = Janus.Windows.GridEX.ImageHorizontalAlignment.Near;
            this.gridResultadoConsulta.SelectedInactiveFormatStyle.ImageVerticalAlignment = Janus.Windows.GridEX.ImageVerticalAlignment.Center;
            this.gridResultadoConsulta.SelectedInactiveFormatStyle.LineAlignment = Janus.Windows.GridEX.TextAlignment.Center;
            this.gridResultadoConsulta.SelectionMode = Janus.Windows.GridEX.SelectionMode.SingleSelection;
            this.gridResultadoConsulta.Size = new System.Drawing.Size(565, 434);
            this.gridResultadoConsulta.TabIndex = 331;
            this.gridResultadoConsulta.Tag = "gridItensNota";
            this.gridResultadoConsulta.TotalRow = Janus.Windows.GridEX.InheritableBoolean.True;
            this.gridResultadoConsulta.TotalRowFormatStyle.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("gridResultadoConsulta.TotalRowFormatStyle.BackgroundImage")));
            this.gridResultadoConsulta.TotalRowFormatStyle.BackgroundImageDrawMode = Janus.Windows.GridEX.BackgroundImageDrawMode.CenterScaleAspectRatio;
            this.gridResultadoConsulta.TotalRowPosition = Janus.Windows.GridEX.TotalRowPosition.BottomFixed;
            this.gridResultadoConsulta.UseGroupRowSelector = true;
            this.gridResultadoConsulta.VisualStyle = Janus.Windows.GridEX.VisualStyle.Office2007;
            this.gridResultadoConsulta.RowDoubleClick += new Janus.Windows.GridEX.RowActionEventHandler(this.gridResultadoConsulta_RowDoubleClick);
            // 
            // expandablePanel1
            // 
            this.expandablePanel1.CanvasColor = System.Drawing.SystemColors.Control;
            this.expandablePanel1.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
            this.expandablePanel1.Controls.Add(this.gridResultadoConsulta);
            this.expandablePanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.expandablePanel1.ExpandButtonVisible = false;
            this.expandablePanel1.Location = new System.Drawing.Point(263, 41);
            this.expandablePanel1.Name = "expandablePanel1";
            this.expandablePanel1.Size = new System.Drawing.Size(565, 460);
            this.expandablePanel1.Style.Alignment = System.Drawing.StringAlignment.Center;
            this.expandablePanel1.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
            this.expandablePanel1.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2;
            this.expandablePanel1.Style.Border = DevComponents.DotNetBar.eBorderType.DoubleLine;
            this.expandablePanel1.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarDockedBorder;
            this.expandablePanel1.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText;
            this.expandablePanel1.Style.GradientAngle = 90;
            this.expandablePanel1.TabIndex = 15;
            this.expandablePanel1.TitleStyle.Alignment = System.Drawing.StringAlignment.Center;
            this.expandablePanel1.TitleStyle.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
            this.expandablePanel1.TitleStyle.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2;
            this.expandablePanel1.TitleStyle.Border = DevComponents.DotNetBar.eBorderType.Etched;
            this.expandablePanel1.TitleStyle.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.expandablePanel1.TitleStyle.BorderSide = DevComponents.DotNetBar.eBorderSide.None;
            this.expandablePanel1.TitleStyle.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText;
            this.expandablePanel1.TitleStyle.GradientAngle = 90;
            this.expandablePanel1.TitleText = "Resultado Consulta";
            // 
            // expandablePanel2
            // 
            this.expandablePanel2.CanvasColor = System.Drawing.SystemColors.Control;
            this.expandablePanel2.CollapseDirection = DevComponents.DotNetBar.eCollapseDirection.LeftToRight;
            this.expandablePanel2.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
            this.expandablePanel2.Controls.Add(this.gridParametrosView);
            this.expandablePanel2.Dock = System.Windows.Forms.DockStyle.Left;
            this.expandablePanel2.Location = new System.Drawing.Point(0, 41);
            this.expandablePanel2.Name = "expandablePanel2";
            this.expandablePanel2.Size = new System.Drawing.Size(263, 460);
            this.expandablePanel2.Style.Alignment = System.Drawing.StringAlignment.Center;
            this.expandablePanel2.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
            this.expandablePanel2.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2;
            this.expandablePanel2.Style.Border = DevComponents.DotNetBar.eBorderType.DoubleLine;
            this.expandablePanel2.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarDockedBorder;
            this.expandablePanel2.Style.BorderSide = DevComponents.DotNetBar.eBorderSide.Right;
            this.expandablePanel2.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText;
            this.expandablePanel2.Style.GradientAngle = 90;
            this.expandablePanel2.TabIndex = 14;
            this.expandablePanel2.TitleStyle.Alignment = System.Drawing.StringAlignment.Center;
            this.expandablePanel2.TitleStyle.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
            this.expandablePanel2.TitleStyle.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2;
            this.expandablePanel2.TitleStyle.Border = DevComponents.DotNetBar.eBorderType.Etched;
            this.expandablePanel2.TitleStyle.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.expandablePanel2.TitleStyle.BorderSide = DevComponents.DotNetBar.eBorderSide.Right;
            this.expandablePanel2.TitleStyle.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText;
            this.expandablePanel2.TitleStyle.GradientAngle = 90;
            this.expandablePanel2.TitleText = "Críterios Consulta";
            // 
            // gridParametrosView
            // 
            this.gridParametrosView.AlternatingColors = true;
            this.gridParametrosView.BackColor = System.Drawing.Color.White;
            this.gridParametrosView.BorderStyle = Janus.Windows.GridEX.BorderStyle.Flat;
            this.gridParametrosView.CardCaptionFormatStyle.BackColor = System.Drawing.SystemColors.Control;
            this.gridParametrosView.CardCaptionFormatStyle.Font = new System.Drawing.Font("Tahoma", 9F);
            this.gridParametrosView.CardCaptionFormatStyle.FontBold = Janus.Windows.GridEX.TriState.True;
            this.gridParametrosView.CardCaptionFormatStyle.TextAlignment = Janus.Windows.GridEX.TextAlignment.Center;
            this.gridParametrosView.CardHeaders = false;
            this.gridParametrosView.CardInnerSpacing = 3;
            this.gridParametrosView.CardSpacing = 3;
            this.gridParametrosView.CardViewGridlines = Janus.Windows.GridEX.CardViewGridlines.Inner;
            this.gridParametrosView.CellToolTip = Janus.Windows.GridEX.CellToolTip.Display;
            this.gridParametrosView.Dock = System.Windows.Forms.DockStyle.Fill;
            this.gridParametrosView.EnterKeyBehavior = Janus.Windows.GridEX.EnterKeyBehavior.ExitCell;
            this.gridParametrosView.ExpandableCards = false;
            this.gridParametrosView.ExpandableGroups = Janus.Windows.GridEX.InheritableBoolean.Default;
            this.gridParametrosView.FilterMode = Janus.Windows.GridEX.FilterMode.Manual;
            this.gridParametrosView.FilterRowButtonStyle = Janus.Windows.GridEX.FilterRowButtonStyle.ConditionOperatorDropDown;
            this.gridParametrosView.FocusCellDisplayMode = Janus.Windows.GridEX.FocusCellDisplayMode.UseSelectedFormatStyle;
            this.gridParametrosView.FocusCellFormatStyle.BackgroundImageDrawMode = Janus.Windows.GridEX.BackgroundImageDrawMode.CenterScaleAspectRatio;
            this.gridParametrosView.FocusCellFormatStyle.ImageHorizontalAlignment = Janus.Windows.GridEX.ImageHorizontalAlignment.Near;
            this.gridParametrosView.FocusCellFormatStyle.ImageVerticalAlignment = Janus.Windows.GridEX.ImageVerticalAlignment.Center;
            this.gridParametrosView.FocusCellFormatStyle.LineAlignment = Janus.Windows.GridEX.TextAlignment.Center;
            this.gridParametrosView.FocusStyle = Janus.Windows.GridEX.FocusStyle.Dotted;
            this.gridParametrosView.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.gridParametrosView.GridLineStyle = Janus.Windows.GridEX.GridLineStyle.Dotted;
            this.gridParametrosView.GroupByBoxVisible = false;
            this.gridParametrosView.GroupExpandBoxStyle = Janus.Windows.GridEX.ExpandBoxStyle.ExpandButton;
            this.gridParametrosView.GroupRowVisualStyle = Janus.Windows.GridEX.GroupRowVisualStyle.UseControlStyle;
            this.gridParametrosView.HideSelection = Janus.Windows.GridEX.HideSelection.Highlight;
            this.gridParametrosView.Hierarchical = true;
            gridParametrosView_Layout_0.Description = "tes";
            gridParametrosView_Layout_0.IsCurrentLayout = true;
            gridParametrosView_Layout_0.Key = "Grid1";
            gridParametrosView_Layout_0_Reference_0.Instance = ((object)(resources.GetObject("gridParametrosView_Layout_0_Reference_0.Instance")));
            gridParametrosView_Layout_0_Reference_1.Instance = ((object)(resources.GetObject("gridParametrosView_Layout_0_Reference_1.Instance")));
            gridParametrosView_Layout_0_Reference_2.Instance = ((object)(resources.GetObject("gridParametrosView_Layout_0_Reference_2.Instance")));
            gridParametrosView_Layout_0.LayoutReferences.AddRange(new Janus.Windows.Common.Layouts.JanusLayoutReference[] {
            gridParametrosView_Layout_0_Reference_0,
            gridParametrosView_Layout_0_Reference_1,
            gridParametrosView_Layout_0_Reference_2});
            gridParametrosView_Layout_0.LayoutString = resources.GetString("gridParametrosView_Layout_0.LayoutString");
            this.gridParametrosView.Layouts.AddRange(new Janus.Windows.GridEX.GridEXLayout[] {
            gridParametrosView_Layout_0});
            this.gridParametrosView.Location = new System.Drawing.Point(0, 26);
            this.gridParametrosView.Name = "gridParametrosView";
            this.gridParametrosView.SelectedFormatStyle.BackColor = System.Drawing.Color.White;
            this.gridParametrosView.SelectedFormatStyle.BackColorGradient = System.Drawing.Color.White;
            this.gridParametrosView.SelectedFormatStyle.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("gridParametrosView.SelectedFormatStyle.BackgroundImage")));
            this.gridParametrosView.SelectedFormatStyle.BackgroundImageDrawMode = Janus.Windows.GridEX.BackgroundImageDrawMode.CenterScaleAspectRatio;
            this.gridParametrosView.SelectedFormatStyle.ForeColor = System.Drawing.Color.MediumBlue;
            this.gridParametrosView.SelectedFormatStyle.ImageHorizontalAlignment = Janus.Windows.GridEX.ImageHorizontalAlignment.Near;
            this.gridParametrosView.SelectedFormatStyle.ImageVerticalAlignment = Janus.Windows.GridEX.ImageVerticalAlignment.Center;
            this.gridParametrosView.SelectedFormatStyle.LineAlignment = Janus.Windows.GridEX.TextAlignment.Center;
            this.gridParametrosView.SelectedInactiveFormatStyle.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("gridParametrosView.SelectedInactiveFormatStyle.BackgroundImage")));
            this.gridParametrosView.SelectedInactiveFormatStyle.BackgroundImageDrawMode = Janus.Windows.GridEX.BackgroundImageDrawMode.CenterScaleAspectRatio;
            this.gridParametrosView.SelectedInactiveFormatStyle.ForeColor = System.Drawing.Color.MediumBlue;
            this.gridParametrosView.SelectedInactiveFormatStyle.ImageHorizontalAlignment = Janus.Windows.GridEX.ImageHorizontalAlignment.Near;
            this.gridParametrosView.SelectedInactiveFormatStyle.ImageVerticalAlignment = Janus.Windows.GridEX.ImageVerticalAlignment.Center;
            this.gridParametrosView.SelectedInactiveFormatStyle.LineAlignment = Janus.Windows.GridEX.TextAlignment.Center;
            this.gridParametrosView.Size = new System.Drawing.Size(263, 434);
            this.gridParametrosView.TabIndex = 334;
            this.gridParametrosView.TableHeaders = Janus.Windows.GridEX.InheritableBoolean.True;
            this.gridParametrosView.Tag = "";
            this.gridParametrosView.TotalRow = Janus.Windows.GridEX.InheritableBoolean.True;
            this.gridParametrosView.TotalRowFormatStyle.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("gridParametrosView.TotalRowFormatStyle.BackgroundImage")));
            this.gridParametrosView.TotalRowFormatStyle.BackgroundImageDrawMode = Janus.Windows.GridEX.BackgroundImageDrawMode.CenterScaleAspectRatio;
            this.gridParametrosView.TotalRowPosition = Janus.Windows.GridEX.TotalRowPosition.BottomFixed;
            this.gridParametrosView.TreeLineColor = System.Drawing.SystemColors.ControlDarkDark;
            this.gridParametrosView.UseGroupRowSelector = true;
            this.gridParametrosView.View = Janus.Windows.GridEX.View.CardView;
            this.gridParametrosView.VisualStyle = Janus.Windows.GridEX.VisualStyle.Office2007;
            // 
            // frmView
            // 
            this.ClientSize = new System.Drawing.Size(828, 501);
            this.Controls.Add(this.expandablePanel1);
            this.Controls.Add(this.expandablePanel2);
            this.Controls.Add(this.barMenu);
            this.EnableGlass = false;
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmView";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Consulta Geral";
            this.Load += new System.EventHandler(this.frmView_Load);
            ((System.ComponentModel.ISupportInitialize)(this.barMenu)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.gridResultadoConsulta)).EndInit();
            this.expandablePanel1.ResumeLayout(false);
            this.expandablePanel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.gridParametrosView)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private DevComponents.DotNetBar.Bar barMenu;
        private DevComponents.DotNetBar.ButtonItem btnConsultarRptView;
        private DevComponents.DotNetBar.ExpandablePanel expandablePanel1;
        private DevComponents.DotNetBar.ExpandablePanel expandablePanel2;
        public Janus.Windows.GridEX.GridEX gridParametrosView;
        public Janus.Windows.GridEX.GridEX gridResultadoConsulta;
    }
}
