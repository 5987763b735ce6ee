/*
 * Product search dialog that loads the product list for CodEmpresa once, when the form loads, then
 * filters that in-memory list on every keystroke and binds the result to the grid. Enter on the
 * grid, or a double-click on a row, stores that row's product in Retorno and closes the form.
 * Escape closes it without setting Retorno. Callers set CodEmpresa before showing the form and
 * read Retorno after it closes.
 */
using DevExpress.XtraEditors;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using EvveTia.Classes.Produtos;
using EvveTia.Classes.Config;
using EvveTia.Classes.Geral;

namespace EvveTia
{
    public class frmPesqProduto : XtraForm
    {
        /// <summary>
        /// Set only by the Enter and double-click handlers, so it stays null when the dialog is
        /// closed without a choice.
        /// </summary>
        public ProdutoGeral2 Retorno { get; set; }

        public int CodEmpresa { get; set; }

        /// <summary>
        /// Filled once in the Load handler; FiltrarDados only reads it.
        /// </summary>
        private List<ProdutoGeral2> lstProdutos;

        public Janus.Windows.GridEX.GridEX gridProduto;
        private DevComponents.DotNetBar.Bar toolbar;
        private DevComponents.DotNetBar.Controls.TextBoxX txtPesquisaDados;
        private DevComponents.DotNetBar.LabelItem labelItem1;
        private DevComponents.DotNetBar.ControlContainerItem controlContainerItem1;

        private System.ComponentModel.IContainer components = null;

        public frmPesqProduto()
        {
            CodEmpresa = 0;
            InitializeComponent();
        }

        /// <summary>
        /// TextChanged handler. Blank or whitespace-only text leaves the grid as it was. When
        /// IsNumeric is true, the text is matched as a prefix of each product code, and the result
        /// is sorted by code: "12" keeps codes 12, 120 and 1234. Text containing % is matched
        /// anywhere in the description, with every % removed and the list order kept. Other text is
        /// matched as a prefix of the description and sorted by description.
        /// </summary>
        private void FiltrarDados(object sender, EventArgs e)
        {
            try
            {
                List<ProdutoGeral2> lsDados = new List<ProdutoGeral2>();
                // The criterion is uppercased but not trimmed, so leading spaces take part in the
                // prefix and contains matches.
                string strCriterio = txtPesquisaDados.Text.ToUpper();

                if (txtPesquisaDados.Text.Trim().Length > 0)
                {
                    if (!txtPesquisaDados.Text.IsNumeric())
                    {
                        if (txtPesquisaDados.Text.Contains("%"))
                        {
                            lsDados = lstProdutos.Where(l => l.DescricaoProduto.ToUpper().Contains(strCriterio.Replace("%", ""))).ToList();
                        }
                        else
                        {
                            lsDados = lstProdutos.Where(l => l.DescricaoProduto.ToUpper().StartsWith(strCriterio)).ToList();
                            lsDados = lsDados.OrderBy(l => l.DescricaoProduto).ToList();
                        }
                    }
                    else
                    {
                        lsDados = lstProdutos.Where(l => l.CodProduto.ToString().StartsWith(strCriterio)).OrderBy(l => l.CodProduto).ToList();
                    }

                    // Sort keys are cleared so the grid shows the order built here rather than a
                    // column sort the user chose earlier.
                    gridProduto.RootTable.SortKeys.Clear();
                    gridProduto.DataSource = lsDados;
                }
            }
            catch (Exception ex)
            {
                Geral.Message.Show("Erro Rotina FiltrarDados " + ex.Message, TipoMensagem.Information);
            }
        }

        private void frmPesqProduto_Load(object sender, EventArgs e)
        {
            try
            {
                lstProdutos = ProdutoGeral2.ConsultaProdutos(CodEmpresa);
                ActiveControl = txtPesquisaDados;
                txtPesquisaDados.Focus();
                gridProduto.ApplicationVisualStyles();
            }
            catch (Exception ex)
            {
                Geral.Message.Show("Erro Rotina frmPesqProduto_Load " + ex.Message, TipoMensagem.Information);
            }
        }

        private void txtPesquisaDados_KeyDown(object sender, KeyEventArgs e)
        {
            try
            {
                // Enter or Down moves focus from the search box into the grid so the user can pick
                // a row with the keyboard.
                if (e.KeyCode == Keys.Return | e.KeyCode == Keys.Down)
                {
                    SendKeys.Send("{TAB}");
                    gridProduto.Focus();
                }
            }
            catch { }
        }

        private void gridProduto_KeyDown(object sender, KeyEventArgs e)
        {
            try
            {
                if (e.KeyCode == Keys.Return)
                {
                    // The grid is bound to a List of ProdutoGeral2, so the current row's DataRow
                    // is the product itself. Any exception here is caught and shown as a message.
                    Retorno = (ProdutoGeral2)gridProduto.CurrentRow.DataRow;
                    Close();
                }
            }
            catch (Exception ex)
            {
                Geral.Message.Show("Erro Rotina frmPesqProduto_Load " + ex.Message, TipoMensagem.Information);
            }
        }

        private void gridProduto_RowDoubleClick(object sender, Janus.Windows.GridEX.RowActionEventArgs e)
        {
            try
            {
                // Unlike the Enter handler, this checks that the grid has records before reading
                // the current row.
                if (gridProduto.RecordCount > 0)
                {
                    Retorno = (ProdutoGeral2)gridProduto.CurrentRow.DataRow;
                    Close();
                }
            }
            catch (Exception ex)
            {
                Geral.Message.Show("Erro Rotina frmPesqProduto_Load " + ex.Message, TipoMensagem.Information);
            }
        }

        private void frmPesqProduto_KeyDown(object sender, KeyEventArgs e)
        {
            try
            {
                // KeyPreview is true, so the form sees Escape even while the search box or the
                // grid has focus.
                if (e.KeyCode == Keys.Escape)
                {
                    Close();
                }
            }
            catch { }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// The toolbar is docked at the top and the grid fills the space below it. The search box's
        /// TextChanged event drives FiltrarDados, and the form-level KeyDown handles Escape.
        /// </summary>
        private void InitializeComponent()
        {
            Janus.Windows.GridEX.GridEXLayout gridProduto_Layout_0 = new Janus.Windows.GridEX.GridEXLayout();
            Janus.Windows.Common.Layouts.JanusLayoutReference gridProduto_Layout_0_Reference_0 = new Janus.Windows.Common.Layouts.JanusLayoutReference("GridEXLayoutData.SelectedFormatStyle.BackgroundImage");
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmPesqProduto));
            Janus.Windows.Common.Layouts.JanusLayoutReference gridProduto_Layout_0_Reference_1 = new Janus.Windows.Common.Layouts.JanusLayoutReference("GridEXLayoutData.SelectedInactiveFormatStyle.BackgroundImage");
            this.gridProduto = new Janus.Windows.GridEX.GridEX();
            this.toolbar = new DevComponents.DotNetBar.Bar();
            this.txtPesquisaDados = new DevComponents.DotNetBar.Controls.TextBoxX();
            this.labelItem1 = new DevComponents.DotNetBar.LabelItem();
            this.controlContainerItem1 = new DevComponents.DotNetBar.ControlContainerItem();
            ((System.ComponentModel.ISupportInitialize)(this.gridProduto)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.toolbar)).BeginInit();
            this.toolbar.SuspendLayout();
            this.SuspendLayout();
            // 
            // gridProduto
            // 
            this.gridProduto.AllowEdit = Janus.Windows.GridEX.InheritableBoolean.False;
            this.gridProduto.AlternatingColors = true;
            this.gridProduto.Dock = System.Windows.Forms.DockStyle.Fill;
            this.gridProduto.DynamicFiltering = true;
            this.gridProduto.EnterKeyBehavior = Janus.Windows.GridEX.EnterKeyBehavior.None;
            this.gridProduto.FilterRowButtonStyle = Janus.Windows.GridEX.FilterRowButtonStyle.ConditionOperatorDropDown;
            this.gridProduto.FilterRowUpdateMode = Janus.Windows.GridEX.FilterRowUpdateMode.WhenValueChanges;
            this.gridProduto.FocusStyle = Janus.Windows.GridEX.FocusStyle.Solid;
            this.gridProduto.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.gridProduto.GridLines = Janus.Windows.GridEX.GridLines.None;
            this.gridProduto.GridLineStyle = Janus.Windows.GridEX.GridLineStyle.Solid;
            this.gridProduto.GroupByBoxVisible = false;
            this.gridProduto.GroupExpandBoxStyle = Janus.Windows.GridEX.ExpandBoxStyle.Triangle;
            this.gridProduto.GroupRowVisualStyle = Janus.Windows.GridEX.GroupRowVisualStyle.Outlook2003;
            this.gridProduto.HideSelection = Janus.Windows.GridEX.HideSelection.Highlight;
            gridProduto_Layout_0.Description = "tes";
            gridProduto_Layout_0.IsCurrentLayout = true;
            gridProduto_Layout_0.Key = "Grid1";
            gridProduto_Layout_0_Reference_0.Instance = resources.GetObject("gridProduto_Layout_0_Reference_0.Instance");
            gridProduto_Layout_0_Reference_1.Instance = resources.GetObject("gridProduto_Layout_0_Reference_1.Instance");
            gridProduto_Layout_0.LayoutReferences.AddRange(new Janus.Windows.Common.Layouts.JanusLayoutReference[] {
            gridProduto_Layout_0_Reference_0,
            gridProduto_Layout_0_Reference_1});
            gridProduto_Layout_0.LayoutString = resources.GetString("gridProduto_Layout_0.LayoutString");
            this.gridProduto.Layouts.AddRange(new Janus.Windows.GridEX.GridEXLayout[] {
            gridProduto_Layout_0});
            this.gridProduto.Location = new System.Drawing.Point(0, 28);
            this.gridProduto.Name = "gridProduto";
            this.gridProduto.RowHeaders = Janus.Windows.GridEX.InheritableBoolean.True;
            this.gridProduto.ScrollBars = Janus.Windows.GridEX.ScrollBars.Vertical;
            this.gridProduto.SelectedFormatStyle.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("gridProduto.SelectedFormatStyle.BackgroundImage")));
            this.gridProduto.SelectedFormatStyle.BackgroundImageDrawMode = Janus.Windows.GridEX.BackgroundImageDrawMode.Stretch;
            this.gridProduto.SelectedFormatStyle.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Bold);
            this.gridProduto.SelectedFormatStyle.ForeColor = System.Drawing.Color.Blue;
            this.gridProduto.SelectedInactiveFormatStyle.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("gridProduto.SelectedInactiveFormatStyle.BackgroundImage")));
            this.gridProduto.SelectedInactiveFormatStyle.BackgroundImageDrawMode = Janus.Windows.GridEX.BackgroundImageDrawMode.Stretch;
            this.gridProduto.SelectionMode = Janus.Windows.GridEX.SelectionMode.MultipleSelection;
            this.gridProduto.Size = new System.Drawing.Size(766, 449);
            this.gridProduto.TabIndex = 294;
            this.gridProduto.TotalRowPosition = Janus.Windows.GridEX.TotalRowPosition.BottomFixed;
            this.gridProduto.UseGroupRowSelector = true;
            this.gridProduto.VisualStyle = Janus.Windows.GridEX.VisualStyle.Office2007;
            this.gridProduto.RowDoubleClick += new Janus.Windows.GridEX.RowActionEventHandler(this.gridProduto_RowDoubleClick);
            this.gridProduto.KeyDown += new System.Windows.Forms.KeyEventHandler(this.gridProduto_KeyDown);
            // 
            // toolbar
            // 
            this.toolbar.AccessibleDescription = "Navigation (bar3)";
            this.toolbar.AccessibleName = "Navigation";
            this.toolbar.AccessibleRole = System.Windows.Forms.AccessibleRole.ToolBar;
            this.toolbar.Controls.Add(this.txtPesquisaDados);
            this.toolbar.Dock = System.Windows.Forms.DockStyle.Top;
            this.toolbar.DockLine = 1;
            this.toolbar.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.toolbar.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.labelItem1,
            this.controlContainerItem1});
            this.toolbar.Location = new System.Drawing.Point(0, 0);
            this.toolbar.Name = "toolbar";
            this.toolbar.Size = new System.Drawing.Size(766, 28);
            this.toolbar.Stretch = true;
            this.toolbar.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.toolbar.TabIndex = 295;
            this.toolbar.TabStop = false;
            this.toolbar.Text = "Navigation";
            // 
            // txtPesquisaDados
            // 
            this.txtPesquisaDados.Border.Class = "TextBoxBorder";
            this.txtPesquisaDados.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.txtPesquisaDados.Location = new System.Drawing.Point(94, 2);
            this.txtPesquisaDados.Name = "txtPesquisaDados";
            this.txtPesquisaDados.Size = new System.Drawing.Size(432, 23);
            this.txtPesquisaDados.TabIndex = 340;
            this.txtPesquisaDados.WatermarkColor = System.Drawing.Color.FromArgb(((int)(((byte)(149)))), ((int)(((byte)(190)))), ((int)(((byte)(223)))));
            this.txtPesquisaDados.WatermarkText = "Informe o Código ou Descrição Produto";
            this.txtPesquisaDados.TextChanged += new System.EventHandler(this.FiltrarDados);
            this.txtPesquisaDados.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txtPesquisaDados_KeyDown);
            // 
            // labelItem1
            // 
            this.labelItem1.ForeColor = System.Drawing.Color.Black;
            this.labelItem1.Name = "labelItem1";
            this.labelItem1.Text = "Critério Pesquisa";
            // 
            // controlContainerItem1
            // 
            this.controlContainerItem1.AllowItemResize = false;
            this.controlContainerItem1.Control = this.txtPesquisaDados;
            this.controlContainerItem1.MenuVisibility = DevComponents.DotNetBar.eMenuVisibility.VisibleAlways;
            this.controlContainerItem1.Name = "controlContainerItem1";
            // 
            // frmPesqProduto
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(207)))), ((int)(((byte)(221)))), ((int)(((byte)(238)))));
            this.ClientSize = new System.Drawing.Size(766, 477);
            this.Controls.Add(this.gridProduto);
            this.Controls.Add(this.toolbar);
            this.DoubleBuffered = true;
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.KeyPreview = true;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmPesqProduto";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Pesquisa Produto";
            this.Load += new System.EventHandler(this.frmPesqProduto_Load);
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.frmPesqProduto_KeyDown);
            ((System.ComponentModel.ISupportInitialize)(this.gridProduto)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.toolbar)).EndInit();
            this.toolbar.ResumeLayout(false);
            this.ResumeLayout(false);
        }
    }
}
