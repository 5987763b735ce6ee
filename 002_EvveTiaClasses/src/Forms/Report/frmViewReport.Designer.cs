namespace EvveTia.Classes.Forms.Report
{
    partial class frmViewReport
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmViewReport));
            Janus.Windows.GridEX.GridEXLayout gridResultadoConsulta_Layout_0 = new Janus.Windows.GridEX.GridEXLayout();
            Janus.Windows.Common.Layouts.JanusLayoutReference gridResultadoConsulta_Layout_0_Reference_0 = new Janus.Windows.Common.Layouts.JanusLayoutReference("GridEXLayoutData.SelectedFormatStyle.BackgroundImage");
            Janus.Windows.Common.Layouts.JanusLayoutReference gridResultadoConsulta_Layout_0_Reference_1 = new Janus.Windows.Common.Layouts.JanusLayoutReference("GridEXLayoutData.SelectedInactiveFormatStyle.BackgroundImage");
            Janus.Windows.Common.Layouts.JanusLayoutReference gridResultadoConsulta_Layout_0_Reference_2 = new Janus.Windows.Common.Layouts.JanusLayoutReference("GridEXLayoutData.TotalRowFormatStyle.BackgroundImage");
            Janus.Windows.GridEX.GridEXLayout gridRelatorio_Layout_0 = new Janus.Windows.GridEX.GridEXLayout();
            Janus.Windows.Common.Layouts.JanusLayoutReference gridRelatorio_Layout_0_Reference_0 = new Janus.Windows.Common.Layouts.JanusLayoutReference("GridEXLayoutData.SelectedFormatStyle.BackgroundImage");
            Janus.Windows.Common.Layouts.JanusLayoutReference gridRelatorio_Layout_0_Reference_1 = new Janus.Windows.Common.Layouts.JanusLayoutReference("GridEXLayoutData.SelectedInactiveFormatStyle.BackgroundImage");
            Janus.Windows.Common.Layouts.JanusLayoutReference gridRelatorio_Layout_0_Reference_2 = new Janus.Windows.Common.Layouts.JanusLayoutReference("GridEXLayoutData.TotalRowFormatStyle.BackgroundImage");
            Janus.Windows.GridEX.GridEXLayout gridParametrosView_Layout_0 = new Janus.Windows.GridEX.GridEXLayout();
            Janus.Windows.Common.Layouts.JanusLayoutReference gridParametrosView_Layout_0_Reference_0 = new Janus.Windows.Common.Layouts.JanusLayoutReference("GridEXLayoutData.SelectedFormatStyle.BackgroundImage");
            Janus.Windows.Common.Layouts.JanusLayoutReference gridParametrosView_Layout_0_Reference_1 = new Janus.Windows.Common.Layouts.JanusLayoutReference("GridEXLayoutData.SelectedInactiveFormatStyle.BackgroundImage");
            Janus.Windows.Common.Layouts.JanusLayoutReference gridParametrosView_Layout_0_Reference_2 = new Janus.Windows.Common.Layouts.JanusLayoutReference("GridEXLayoutData.TotalRowFormatStyle.BackgroundImage");
            this.barMenu = new DevComponents.DotNetBar.Bar();
            this.btnConsultarRptView = new DevComponents.DotNetBar.ButtonItem();
            this.btnImprimir = new DevComponents.DotNetBar.ButtonItem();
            this.btnExportarExcel = new DevComponents.DotNetBar.ButtonItem();
            this.BtnAltFiltro = new DevComponents.DotNetBar.ButtonItem();
            this.panelResultadoConsulta = new DevComponents.DotNetBar.ExpandablePanel();
            this.gridResultadoConsulta = new Janus.Windows.GridEX.GridEX();
            this.panelRelatorio = new DevComponents.DotNetBar.PanelEx();
            this.gridRelatorio = new Janus.Windows.GridEX.GridEX();
            this.panelCriterioConsulta = new DevComponents.DotNetBar.ExpandablePanel();
            this.gridParametrosView = new Janus.Windows.GridEX.GridEX();
            ((System.ComponentModel.ISupportInitialize)(this.barMenu)).BeginInit();
            this.panelResultadoConsulta.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.gridResultadoConsulta)).BeginInit();
            this.panelRelatorio.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.gridRelatorio)).BeginInit();
            this.panelCriterioConsulta.SuspendLayout();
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
            this.btnConsultarRptView,
            this.btnImprimir,
            this.btnExportarExcel,
            this.BtnAltFiltro});
            this.barMenu.Location = new System.Drawing.Point(0, 0);
            this.barMenu.Name = "barMenu";
            this.barMenu.RoundCorners = false;
            this.barMenu.ShowToolTips = false;
            this.barMenu.Size = new System.Drawing.Size(942, 57);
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
            // btnImprimir
            // 
            this.btnImprimir.BeginGroup = true;
            this.btnImprimir.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
            this.btnImprimir.Image = ((System.Drawing.Image)(resources.GetObject("btnImprimir.Image")));
            this.btnImprimir.Name = "btnImprimir";
            this.btnImprimir.Text = "Imprimir";
            this.btnImprimir.Click += new System.EventHandler(this.btnImprimir_Click);
            // 
            // btnExportarExcel
            // 
            this.btnExportarExcel.BeginGroup = true;
            this.btnExportarExcel.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
            this.btnExportarExcel.Image = ((System.Drawing.Image)(resources.GetObject("btnExportarExcel.Image")));
            this.btnExportarExcel.Name = "btnExportarExcel";
            this.btnExportarExcel.Text = "Exportar Excel";
            this.btnExportarExcel.Click += new System.EventHandler(this.btnExportarExcel_Click);
            // 
            // BtnAltFiltro
            // 
            this.BtnAltFiltro.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
            this.BtnAltFiltro.Image = global::EvveTia.Properties.Resources.filter;
            this.BtnAltFiltro.Name = "BtnAltFiltro";
            this.BtnAltFiltro.Text = "Alterar Filtro";
            this.BtnAltFiltro.Visible = false;
            this.BtnAltFiltro.Click += new System.EventHandler(this.BtnAltFiltro_Click);
            // 
            // panelResultadoConsulta
            // 
            this.panelResultadoConsulta.CanvasColor = System.Drawing.SystemColors.Control;
            this.panelResultadoConsulta.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
            this.panelResultadoConsulta.Controls.Add(this.gridResultadoConsulta);
            this.panelResultadoConsulta.Controls.Add(this.panelRelatorio);
            this.panelResultadoConsulta.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panelResultadoConsulta.ExpandButtonVisible = false;
            this.panelResultadoConsulta.Location = new System.Drawing.Point(313, 57);
            this.panelResultadoConsulta.Name = "panelResultadoConsulta";
            this.panelResultadoConsulta.Size = new System.Drawing.Size(629, 444);
            this.panelResultadoConsulta.Style.Alignment = System.Drawing.StringAlignment.Center;
            this.panelResultadoConsulta.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
            this.panelResultadoConsulta.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2;
            this.panelResultadoConsulta.Style.Border = DevComponents.DotNetBar.eBorderType.RaisedInner;
            this.panelResultadoConsulta.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarDockedBorder;
            this.panelResultadoConsulta.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText;
            this.panelResultadoConsulta.Style.GradientAngle = 90;
            this.panelResultadoConsulta.TabIndex = 15;
            this.panelResultadoConsulta.TitleStyle.Alignment = System.Drawing.StringAlignment.Center;
            this.panelResultadoConsulta.TitleStyle.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
            this.panelResultadoConsulta.TitleStyle.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2;
            this.panelResultadoConsulta.TitleStyle.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
            this.panelResultadoConsulta.TitleStyle.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.panelResultadoConsulta.TitleStyle.BorderSide = DevComponents.DotNetBar.eBorderSide.None;
            this.panelResultadoConsulta.TitleStyle.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText;
            this.panelResultadoConsulta.TitleStyle.GradientAngle = 90;
            this.panelResultadoConsulta.TitleText = "Resultado Consulta";
            // 
            // gridResultadoConsulta
            // 
            this.gridResultadoConsulta.AllowEdit = Janus.Windows.GridEX.InheritableBoolean.False;
            this.gridResultadoConsulta.AlternatingColors = true;
            this.gridResultadoConsulta.BackColor = System.Drawing.Color.White;
            this.gridResultadoConsulta.BorderStyle = Janus.Windows.GridEX.BorderStyle.None;
            this.gridResultadoConsulta.CellToolTip = Janus.Windows.GridEX.CellToolTip.Cell;
            this.gridResultadoConsulta.Dock = System.Windows.Forms.DockStyle.Fill;
            this.gridResultadoConsulta.EnterKeyBehavior = Janus.Windows.GridEX.EnterKeyBehavior.MoveToNextCell;
            this.gridResultadoConsulta.FilterRowButtonStyle = Janus.Windows.GridEX.FilterRowButtonStyle.ConditionOperatorDropDown;
            this.gridResultadoConsulta.FocusCellDisplayMode = Janus.Windows.GridEX.FocusCellDisplayMode.AlwaysHighlight;
            this.gridResultadoConsulta.FocusCellFormatStyle.BackgroundImageDrawMode = Janus.Windows.GridEX.BackgroundImageDrawMode.CenterTile;
            this.gridResultadoConsulta.FocusCellFormatStyle.ImageHorizontalAlignment = Janus.Windows.GridEX.ImageHorizontalAlignment.Near;
            this.gridResultadoConsulta.FocusCellFormatStyle.ImageVerticalAlignment = Janus.Windows.GridEX.ImageVerticalAlignment.Near;
            this.gridResultadoConsulta.FocusCellFormatStyle.LineAlignment = Janus.Windows.GridEX.TextAlignment.Center;
            this.gridResultadoConsulta.FocusStyle = Janus.Windows.GridEX.FocusStyle.None;
            this.gridResultadoConsulta.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.gridResultadoConsulta.GridLines = Janus.Windows.GridEX.GridLines.None;
            this.gridResultadoConsulta.GridLineStyle = Janus.Windows.GridEX.GridLineStyle.Dotted;
            this.gridResultadoConsulta.GroupByBoxVisible = false;
            this.gridResultadoConsulta.GroupExpandBoxStyle = Janus.Windows.GridEX.ExpandBoxStyle.Office2007;
            this.gridResultadoConsulta.GroupRowVisualStyle = Janus.Windows.GridEX.GroupRowVisualStyle.BoldOnly;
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
            this.gridResultadoConsulta.Location = new System.Drawing.Point(0, 270);
            this.gridResultadoConsulta.Name = "gridResultadoConsulta";
            this.gridResultadoConsulta.ScrollBars = Janus.Windows.GridEX.ScrollBars.Both;
            this.gridResultadoConsulta.SelectedFormatStyle.BackColor = System.Drawing.Color.White;
            this.gridResultadoConsulta.SelectedFormatStyle.BackColorGradient = System.Drawing.Color.White;
            this.gridResultadoConsulta.SelectedFormatStyle.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("gridResultadoConsulta.SelectedFormatStyle.BackgroundImage")));
            this.gridResultadoConsulta.SelectedFormatStyle.BackgroundImageDrawMode = Janus.Windows.GridEX.BackgroundImageDrawMode.CenterTile;
            this.gridResultadoConsulta.SelectedFormatStyle.ForeColor = System.Drawing.Color.MediumBlue;
            this.gridResultadoConsulta.SelectedFormatStyle.ImageHorizontalAlignment = Janus.Windows.GridEX.ImageHorizontalAlignment.Near;
            this.gridResultadoConsulta.SelectedFormatStyle.ImageVerticalAlignment = Janus.Windows.GridEX.ImageVerticalAlignment.Near;
            this.gridResultadoConsulta.SelectedFormatStyle.LineAlignment = Janus.Windows.GridEX.TextAlignment.Center;
            this.gridResultadoConsulta.SelectedInactiveFormatStyle.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("gridResultadoConsulta.SelectedInactiveFormatStyle.BackgroundImage")));
            this.gridResultadoConsulta.SelectedInactiveFormatStyle.BackgroundImageDrawMode = Janus.Windows.GridEX.BackgroundImageDrawMode.CenterTile;
            this.gridResultadoConsulta.SelectedInactiveFormatStyle.ForeColor = System.Drawing.Color.MediumBlue;
            this.gridResultadoConsulta.SelectedInactiveFormatStyle.ImageHorizontalAlignment = Janus.Windows.GridEX.ImageHorizontalAlignment.Near;
            this.gridResultadoConsulta.SelectedInactiveFormatStyle.ImageVerticalAlignment = Janus.Windows.GridEX.ImageVerticalAlignment.Near;
            this.gridResultadoConsulta.SelectedInactiveFormatStyle.LineAlignment = Janus.Windows.GridEX.TextAlignment.Center;
            this.gridResultadoConsulta.SelectionMode = Janus.Windows.GridEX.SelectionMode.MultipleSelection;
            this.gridResultadoConsulta.Size = new System.Drawing.Size(629, 174);
            this.gridResultadoConsulta.TabIndex = 332;
            this.gridResultadoConsulta.Tag = "gridItensNota";
            this.gridResultadoConsulta.TotalRow = Janus.Windows.GridEX.InheritableBoolean.True;
            this.gridResultadoConsulta.TotalRowFormatStyle.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("gridResultadoConsulta.TotalRowFormatStyle.BackgroundImage")));
            this.gridResultadoConsulta.TotalRowFormatStyle.BackgroundImageDrawMode = Janus.Windows.GridEX.BackgroundImageDrawMode.CenterTile;
            this.gridResultadoConsulta.TotalRowPosition = Janus.Windows.GridEX.TotalRowPosition.BottomFixed;
            this.gridResultadoConsulta.UseGroupRowSelector = true;
            this.gridResultadoConsulta.VisualStyle = Janus.Windows.GridEX.VisualStyle.Office2007;
            // 
            // panelRelatorio
            // 
            this.panelRelatorio.CanvasColor = System.Drawing.SystemColors.Control;
            this.panelRelatorio.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
            this.panelRelatorio.Controls.Add(this.gridRelatorio);
            this.panelRelatorio.Dock = System.Windows.Forms.DockStyle.Top;
            this.panelRelatorio.Location = new System.Drawing.Point(0, 26);
            this.panelRelatorio.Name = "panelRelatorio";
            this.panelRelatorio.Size = new System.Drawing.Size(629, 244);
            this.panelRelatorio.Style.Alignment = System.Drawing.StringAlignment.Center;
            this.panelRelatorio.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
            this.panelRelatorio.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2;
            this.panelRelatorio.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
            this.panelRelatorio.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.panelRelatorio.Style.BorderSide = DevComponents.DotNetBar.eBorderSide.Right;
            this.panelRelatorio.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText;
            this.panelRelatorio.Style.GradientAngle = 90;
            this.panelRelatorio.TabIndex = 6;
            // 
            // gridRelatorio
            // 
            this.gridRelatorio.AllowEdit = Janus.Windows.GridEX.InheritableBoolean.False;
            this.gridRelatorio.AlternatingColors = true;
            this.gridRelatorio.BackColor = System.Drawing.Color.White;
            this.gridRelatorio.BorderStyle = Janus.Windows.GridEX.BorderStyle.None;
            this.gridRelatorio.CellToolTip = Janus.Windows.GridEX.CellToolTip.Cell;
            this.gridRelatorio.Dock = System.Windows.Forms.DockStyle.Fill;
            this.gridRelatorio.DynamicFiltering = true;
            this.gridRelatorio.EnterKeyBehavior = Janus.Windows.GridEX.EnterKeyBehavior.MoveToNextCell;
            this.gridRelatorio.FilterMode = Janus.Windows.GridEX.FilterMode.Automatic;
            this.gridRelatorio.FilterRowButtonStyle = Janus.Windows.GridEX.FilterRowButtonStyle.ConditionOperatorDropDown;
            this.gridRelatorio.FilterRowUpdateMode = Janus.Windows.GridEX.FilterRowUpdateMode.WhenValueChanges;
            this.gridRelatorio.FocusCellDisplayMode = Janus.Windows.GridEX.FocusCellDisplayMode.AlwaysHighlight;
            this.gridRelatorio.FocusCellFormatStyle.BackgroundImageDrawMode = Janus.Windows.GridEX.BackgroundImageDrawMode.CenterTile;
            this.gridRelatorio.FocusCellFormatStyle.ImageHorizontalAlignment = Janus.Windows.GridEX.ImageHorizontalAlignment.Near;
            this.gridRelatorio.FocusCellFormatStyle.ImageVerticalAlignment = Janus.Windows.GridEX.ImageVerticalAlignment.Near;
            this.gridRelatorio.FocusCellFormatStyle.LineAlignment = Janus.Windows.GridEX.TextAlignment.Center;
            this.gridRelatorio.FocusStyle = Janus.Windows.GridEX.FocusStyle.None;
            this.gridRelatorio.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.gridRelatorio.GridLines = Janus.Windows.GridEX.GridLines.None;
            this.gridRelatorio.GridLineStyle = Janus.Windows.GridEX.GridLineStyle.Dotted;
            this.gridRelatorio.GroupByBoxVisible = false;
            this.gridRelatorio.GroupExpandBoxStyle = Janus.Windows.GridEX.ExpandBoxStyle.Office2007;
            this.gridRelatorio.GroupRowVisualStyle = Janus.Windows.GridEX.GroupRowVisualStyle.BoldOnly;
            this.gridRelatorio.HideSelection = Janus.Windows.GridEX.HideSelection.Highlight;
            this.gridRelatorio.Hierarchical = true;
            gridRelatorio_Layout_0.Description = "tes";
            gridRelatorio_Layout_0.IsCurrentLayout = true;
            gridRelatorio_Layout_0.Key = "Grid1";
            gridRelatorio_Layout_0_Reference_0.Instance = ((object)(resources.GetObject("gridRelatorio_Layout_0_Reference_0.Instance")));
            gridRelatorio_Layout_0_Reference_1.Instance = ((object)(resources.GetObject("gridRelatorio_Layout_0_Reference_1.Instance")));
            gridRelatorio_Layout_0_Reference_2.Instance = ((object)(resources.GetObject("gridRelatorio_Layout_0_Reference_2.Instance")));
            gridRelatorio_Layout_0.LayoutReferences.AddRange(new Janus.Windows.Common.Layouts.JanusLayoutReference[] {
            gridRelatorio_Layout_0_Reference_0,
            gridRelatorio_Layout_0_Reference_1,
            gridRelatorio_Layout_0_Reference_2});
            gridRelatorio_Layout_0.LayoutString = resources.GetString("gridRelatorio_Layout_0.LayoutString");
            this.gridRelatorio.Layouts.AddRange(new Janus.Windows.GridEX.GridEXLayout[] {
            gridRelatorio_Layout_0});
            this.gridRelatorio.Location = new System.Drawing.Point(0, 0);
            this.gridRelatorio.Name = "gridRelatorio";
            this.gridRelatorio.RowHeaders = Janus.Windows.GridEX.InheritableBoolean.False;
            this.gridRelatorio.ScrollBars = Janus.Windows.GridEX.ScrollBars.Both;
            this.gridRelatorio.SelectedFormatStyle.BackColor = System.Drawing.Color.White;
            this.gridRelatorio.SelectedFormatStyle.BackColorGradient = System.Drawing.Color.White;
            this.gridRelatorio.SelectedFormatStyle.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("gridRelatorio.SelectedFormatStyle.BackgroundImage")));
            this.gridRelatorio.SelectedFormatStyle.BackgroundImageDrawMode = Janus.Windows.GridEX.BackgroundImageDrawMode.CenterTile;
            this.gridRelatorio.SelectedFormatStyle.ForeColor = System.Drawing.Color.MediumBlue;
            this.gridRelatorio.SelectedFormatStyle.ImageHorizontalAlignment = Janus.Windows.GridEX.ImageHorizontalAlignment.Near;
            this.gridRelatorio.SelectedFormatStyle.ImageVerticalAlignment = Janus.Windows.GridEX.ImageVerticalAlignment.Near;
            this.gridRelatorio.SelectedFormatStyle.LineAlignment = Janus.Windows.GridEX.TextAlignment.Center;
            this.gridRelatorio.SelectedInactiveFormatStyle.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("gridRelatorio.SelectedInactiveFormatStyle.BackgroundImage")));
            this.gridRelatorio.SelectedInactiveFormatStyle.BackgroundImageDrawMode = Janus.Windows.GridEX.BackgroundImageDrawMode.CenterTile;
            this.gridRelatorio.SelectedInactiveFormatStyle.ForeColor = System.Drawing.Color.MediumBlue;
            this.gridRelatorio.SelectedInactiveFormatStyle.ImageHorizontalAlignment = Janus.Windows.GridEX.ImageHorizontalAlignment.Near;
            this.gridRelatorio.SelectedInactiveFormatStyle.ImageVerticalAlignment = Janus.Windows.GridEX.ImageVerticalAlignment.Near;
            this.gridRelatorio.SelectedInactiveFormatStyle.LineAlignment = Janus.Windows.GridEX.TextAlignment.Center;
            this.gridRelatorio.SelectionMode = Janus.Windows.GridEX.SelectionMode.MultipleSelection;
            this.gridRelatorio.Size = new System.Drawing.Size(629, 244);
            this.gridRelatorio.TabIndex = 333;
            this.gridRelatorio.Tag = "gridItensNota";
            this.gridRelatorio.TotalRowFormatStyle.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("gridRelatorio.TotalRowFormatStyle.BackgroundImage")));
            this.gridRelatorio.TotalRowFormatStyle.BackgroundImageDrawMode = Janus.Windows.GridEX.BackgroundImageDrawMode.CenterTile;
            this.gridRelatorio.TotalRowPosition = Janus.Windows.GridEX.TotalRowPosition.BottomFixed;
            this.gridRelatorio.UseGroupRowSelector = true;
            this.gridRelatorio.VisualStyle = Janus.Windows.GridEX.VisualStyle.Office2007;
            this.gridRelatorio.CurrentCellChanged += new System.EventHandler(this.gridRelatorio_CurrentCellChanged);
            // 
            // panelCriterioConsulta
            // 
            this.panelCriterioConsulta.CanvasColor = System.Drawing.SystemColors.Control;
            this.panelCriterioConsulta.CollapseDirection = DevComponents.DotNetBar.eCollapseDirection.DownOrRight;
            this.panelCriterioConsulta.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
            this.panelCriterioConsulta.Controls.Add(this.gridParametrosView);
            this.panelCriterioConsulta.Dock = System.Windows.Forms.DockStyle.Left;
            this.panelCriterioConsulta.Location = new System.Drawing.Point(0, 57);
            this.panelCriterioConsulta.Name = "panelCriterioConsulta";
            this.panelCriterioConsulta.Size = new System.Drawing.Size(313, 444);
            this.panelCriterioConsulta.Style.Alignment = System.Drawing.StringAlignment.Center;
            this.panelCriterioConsulta.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
            this.panelCriterioConsulta.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2;
            this.panelCriterioConsulta.Style.Border = DevComponents.DotNetBar.eBorderType.RaisedInner;
            this.panelCriterioConsulta.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarDockedBorder;
            this.panelCriterioConsulta.Style.BorderSide = DevComponents.DotNetBar.eBorderSide.Right;
            this.panelCriterioConsulta.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText;
            this.panelCriterioConsulta.Style.GradientAngle = 90;
            this.panelCriterioConsulta.TabIndex = 14;
            this.panelCriterioConsulta.TitleStyle.Alignment = System.Drawing.StringAlignment.Center;
            this.panelCriterioConsulta.TitleStyle.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
            this.panelCriterioConsulta.TitleStyle.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2;
            this.panelCriterioConsulta.TitleStyle.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
            this.panelCriterioConsulta.TitleStyle.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.panelCriterioConsulta.TitleStyle.BorderSide = DevComponents.DotNetBar.eBorderSide.Right;
            this.panelCriterioConsulta.TitleStyle.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText;
            this.panelCriterioConsulta.TitleStyle.GradientAngle = 90;
            this.panelCriterioConsulta.TitleText = "Críterio Consulta";
            // 
            // gridParametrosView
            // 
            this.gridParametrosView.AccessibleName = "NC";
            this.gridParametrosView.AlternatingColors = true;
            this.gridParametrosView.BackColor = System.Drawing.Color.White;
            this.gridParametrosView.BorderStyle = Janus.Windows.GridEX.BorderStyle.FixedSingle;
            this.gridParametrosView.CardCaptionFormatStyle.BackColor = System.Drawing.SystemColors.Control;
            this.gridParametrosView.CardCaptionFormatStyle.Font = new System.Drawing.Font("Tahoma", 9F);
            this.gridParametrosView.CardCaptionFormatStyle.FontBold = Janus.Windows.GridEX.TriState.True;
            this.gridParametrosView.CardCaptionFormatStyle.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(8)))), ((int)(((byte)(55)))), ((int)(((byte)(114)))));
            this.gridParametrosView.CardCaptionFormatStyle.TextAlignment = Janus.Windows.GridEX.TextAlignment.Center;
            this.gridParametrosView.CardColumnHeaderFormatStyle.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(8)))), ((int)(((byte)(55)))), ((int)(((byte)(114)))));
            this.gridParametrosView.CardHeaders = false;
            this.gridParametrosView.CardInnerSpacing = 3;
            this.gridParametrosView.CardSpacing = 3;
            this.gridParametrosView.CardViewGridlines = Janus.Windows.GridEX.CardViewGridlines.Both;
            this.gridParametrosView.CardWidth = 300;
            this.gridParametrosView.CellToolTip = Janus.Windows.GridEX.CellToolTip.Cell;
            this.gridParametrosView.Dock = System.Windows.Forms.DockStyle.Fill;
            this.gridParametrosView.EnterKeyBehavior = Janus.Windows.GridEX.EnterKeyBehavior.MoveToNextColumn;
            this.gridParametrosView.ExpandableCards = false;
            this.gridParametrosView.ExpandableGroups = Janus.Windows.GridEX.InheritableBoolean.False;
            this.gridParametrosView.FilterMode = Janus.Windows.GridEX.FilterMode.Automatic;
            this.gridParametrosView.FilterRowButtonStyle = Janus.Windows.GridEX.FilterRowButtonStyle.ConditionOperatorDropDown;
            this.gridParametrosView.FocusCellDisplayMode = Janus.Windows.GridEX.FocusCellDisplayMode.AlwaysHighlight;
            this.gridParametrosView.FocusCellFormatStyle.BackgroundImageDrawMode = Janus.Windows.GridEX.BackgroundImageDrawMode.CenterTile;
            this.gridParametrosView.FocusCellFormatStyle.ImageHorizontalAlignment = Janus.Windows.GridEX.ImageHorizontalAlignment.Near;
            this.gridParametrosView.FocusCellFormatStyle.ImageVerticalAlignment = Janus.Windows.GridEX.ImageVerticalAlignment.Near;
            this.gridParametrosView.FocusCellFormatStyle.LineAlignment = Janus.Windows.GridEX.TextAlignment.Center;
            this.gridParametrosView.FocusStyle = Janus.Windows.GridEX.FocusStyle.None;
            this.gridParametrosView.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.gridParametrosView.GridLineStyle = Janus.Windows.GridEX.GridLineStyle.Dotted;
            this.gridParametrosView.GroupByBoxVisible = false;
            this.gridParametrosView.GroupExpandBoxStyle = Janus.Windows.GridEX.ExpandBoxStyle.Office2007;
            this.gridParametrosView.GroupRowVisualStyle = Janus.Windows.GridEX.GroupRowVisualStyle.BoldOnly;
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
            this.gridParametrosView.SelectedFormatStyle.BackgroundImageDrawMode = Janus.Windows.GridEX.BackgroundImageDrawMode.CenterTile;
            this.gridParametrosView.SelectedFormatStyle.ForeColor = System.Drawing.Color.MediumBlue;
            this.gridParametrosView.SelectedFormatStyle.ImageHorizontalAlignment = Janus.Windows.GridEX.ImageHorizontalAlignment.Near;
            this.gridParametrosView.SelectedFormatStyle.ImageVerticalAlignment = Janus.Windows.GridEX.ImageVerticalAlignment.Near;
            this.gridParametrosView.SelectedFormatStyle.LineAlignment = Janus.Windows.GridEX.TextAlignment.Center;
            this.gridParametrosView.SelectedInactiveFormatStyle.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("gridParametrosView.SelectedInactiveFormatStyle.BackgroundImage")));
            this.gridParametrosView.SelectedInactiveFormatStyle.BackgroundImageDrawMode = Janus.Windows.GridEX.BackgroundImageDrawMode.CenterTile;
            this.gridParametrosView.SelectedInactiveFormatStyle.ForeColor = System.Drawing.Color.MediumBlue;
            this.gridParametrosView.SelectedInactiveFormatStyle.ImageHorizontalAlignment = Janus.Windows.GridEX.ImageHorizontalAlignment.Near;
            this.gridParametrosView.SelectedInactiveFormatStyle.ImageVerticalAlignment = Janus.Windows.GridEX.ImageVerticalAlignment.Near;
            this.gridParametrosView.SelectedInactiveFormatStyle.LineAlignment = Janus.Windows.GridEX.TextAlignment.Center;
            this.gridParametrosView.Size = new System.Drawing.Size(313, 418);
            this.gridParametrosView.TabIndex = 335;
            this.gridParametrosView.TableHeaders = Janus.Windows.GridEX.InheritableBoolean.True;
            this.gridParametrosView.Tag = "";
            this.gridParametrosView.TotalRow = Janus.Windows.GridEX.InheritableBoolean.True;
            this.gridParametrosView.TotalRowFormatStyle.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("gridParametrosView.TotalRowFormatStyle.BackgroundImage")));
            this.gridParametrosView.TotalRowFormatStyle.BackgroundImageDrawMode = Janus.Windows.GridEX.BackgroundImageDrawMode.CenterTile;
            this.gridParametrosView.TotalRowPosition = Janus.Windows.GridEX.TotalRowPosition.BottomFixed;
            this.gridParametrosView.TreeLineColor = System.Drawing.SystemColors.ControlDarkDark;
            this.gridParametrosView.UseGroupRowSelector = true;
            this.gridParametrosView.View = Janus.Windows.GridEX.View.TableView;
            this.gridParametrosView.VisualStyle = Janus.Windows.GridEX.VisualStyle.Office2007;
            // 
            // frmViewReport
            // 
            this.ClientSize = new System.Drawing.Size(942, 501);
            this.Controls.Add(this.panelResultadoConsulta);
            this.Controls.Add(this.panelCriterioConsulta);
            this.Controls.Add(this.barMenu);
            this.EnableGlass = false;
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmViewReport";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Gerador Consulta/Relatório";
            this.WindowState = System.Windows.Forms.FormWindowState.Maximized;
            this.Load += new System.EventHandler(this.frmViewReport_Load);
            ((System.ComponentModel.ISupportInitialize)(this.barMenu)).EndInit();
            this.panelResultadoConsulta.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.gridResultadoConsulta)).EndInit();
            this.panelRelatorio.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.gridRelatorio)).EndInit();
            this.panelCriterioConsulta.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.gridParametrosView)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private DevComponents.DotNetBar.Bar barMenu;
        public Janus.Windows.GridEX.GridEX gridParametrosView;
        private DevComponents.DotNetBar.ButtonItem btnImprimir;
        private DevComponents.DotNetBar.ButtonItem btnExportarExcel;
        public Janus.Windows.GridEX.GridEX gridResultadoConsulta;
        public Janus.Windows.GridEX.GridEX gridRelatorio;
        public DevComponents.DotNetBar.ExpandablePanel panelCriterioConsulta;
        public DevComponents.DotNetBar.ExpandablePanel panelResultadoConsulta;
        public DevComponents.DotNetBar.PanelEx panelRelatorio;
        public DevComponents.DotNetBar.ButtonItem btnConsultarRptView;
        private DevComponents.DotNetBar.ButtonItem BtnAltFiltro;
    }
}
