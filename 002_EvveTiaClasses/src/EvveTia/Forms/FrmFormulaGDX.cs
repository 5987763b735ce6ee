/*
 * Lets the user define formulas for columns of a Janus grid that the caller supplies, and writes
 * the results into that grid's rows. On load, the columns of the grid's first table are copied
 * into local tables. These feed a drag-source list, the target-column combo and the percentage
 * helper. Dragging a column into the formula box inserts its bracketed data member. Each added
 * formula is stored with its target key and the names it references. On confirm, a formula
 * containing brackets has the row's values substituted and is cast by the database to
 * Numeric(18,2), while a plain value is written as typed.
 */
using DevExpress.XtraEditors;
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Config;
using EvveTia.Classes.Geral;
using Janus.Windows.GridEX;
using System;
using System.Data;
using System.Globalization;
using System.Linq;
using System.Data;
using System.Text;
namespace EvveTia.Forms
{
    /// <summary>
    /// The caller must assign Grid before the form loads, and after closing it reads Alterado to
    /// know whether the grid's data was changed.
    /// </summary>
    public class FrmFormulaGDX : XtraForm
    {
        #region Campos

        /// <summary>
        /// Target grid; only Tables[0] is read and written, and it must be set before Load because
        /// BuscarColunas reads it immediately.
        /// </summary>
        public GridEX Grid;
        /// <summary>
        /// One row per grid column: caption, DataMember and Editavel (1 or 0); it maps captions
        /// typed in cmbColunas to data members.
        /// </summary>
        private DataTable DtColunas;
        /// <summary>
        /// Formula list bound to dgResultado; Key holds the target DataMember and ColunasUsadas the
        /// comma-joined bracketed names from the formula.
        /// </summary>
        private DataTable DtFormula;
        /// <summary>
        /// Source for the percentage helper combo, whose ValueMember is the column's DataMember.
        /// </summary>
        private DataTable DtColsPerc;
        #endregion

        #region Propriedades

        /// <summary>
        /// Reset to false on Load and on Cancel and set to true only by Confirma, so closing the
        /// window any other way leaves it false.
        /// </summary>
        public bool Alterado { get; set; }
        #endregion

        #region Construtores

        public FrmFormulaGDX()
        {
            InitializeComponent();
        }
        #endregion

        #region Métodos

        /// <summary>
        /// Rebuilds all three tables from scratch on each call; a column is offered as a target in
        /// cmbColunas only when its edit type is not NoEdit, it is selectable, and the table's
        /// AllowEdit is not False.
        /// </summary>
        void BuscarColunas()
        {
            this.DtFormula = new DataTable();
            this.DtFormula.Columns.Add("Coluna", typeof(string));
            this.DtFormula.Columns.Add("Formula", typeof(string));
            this.DtFormula.Columns.Add("Key", typeof(string));
            this.DtFormula.Columns.Add("ColunasUsadas", typeof(string));

            this.DtColunas = new DataTable();
            this.DtColunas.Columns.Add("Coluna", typeof(string));
            this.DtColunas.Columns.Add("DataMember", typeof(string));
            this.DtColunas.Columns.Add("Editavel", typeof(int));

            this.cmbColunas.Items.Clear();

            this.DtColsPerc = new DataTable();
            this.DtColsPerc.Columns.Add("Coluna", typeof(string));
            this.DtColsPerc.Columns.Add("Key", typeof(string));

            for (var i = 0; i < this.Grid.Tables[0].Columns.Count; i++)
            {
                DataRow Dw = this.DtColunas.NewRow();
                Dw[0] = this.Grid.Tables[0].Columns[i].Caption;
                Dw[1] = this.Grid.Tables[0].Columns[i].DataMember;

                if (this.Grid.Tables[0].Columns[i].GetType() != typeof(string))
                {
                    DataRow DwP = this.DtColsPerc.NewRow();
                    DwP[0] = this.Grid.Tables[0].Columns[i].Caption;
                    DwP[1] = this.Grid.Tables[0].Columns[i].DataMember;
                    this.DtColsPerc.Rows.Add(DwP);
                }

                if (this.Grid.Tables[0].Columns[i].EditType != EditType.NoEdit && this.Grid.Tables[0].Columns[i].Selectable && this.Grid.Tables[0].AllowEdit != InheritableBoolean.False)
                {
                    this.cmbColunas.Items.Add(this.Grid.Tables[0].Columns[i].Caption);
                    Dw[2] = 1;
                }
                else
                    Dw[2] = 0;
                this.DtColunas.Rows.Add(Dw);
            }
            this.lstColunas.DataSource = this.DtColunas;
            this.lstColunas.DisplayMember = "Coluna";

            this.cmbColPErc.DataSource = this.DtColsPerc;
            this.cmbColPErc.DisplayMember = "Coluna";
            this.cmbColPErc.ValueMember = "Key";
            // Index 0 selects "-", the first item the designer adds to cmbPercM.
            this.cmbPercM.SelectedIndex = 0;
        }

        #endregion

        #region Eventos

        private void FrmFormulaGDX_Load(object sender, EventArgs e)
        {
            this.Alterado = false;
            this.BuscarColunas();
        }

        /// <summary>
        /// Starts a drag carrying the selected item's DataMember (not its caption), so the formula
        /// box receives the name that RetornaValorFormula later looks up in the row.
        /// </summary>
        private void lstColunas_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            if (e.Button == System.Windows.Forms.MouseButtons.Left)
            {
                this.lstColunas.DoDragDrop(Convert.ToString(((System.Data.DataRowView)(this.lstColunas.SelectedItem))["DataMember"]), System.Windows.Forms.DragDropEffects.All);
            }
        }

        /// <summary>
        /// Only string payloads are accepted; for anything else Effect keeps its default of None
        /// and the drop is refused.
        /// </summary>
        private void txtFormula_DragEnter(object sender, System.Windows.Forms.DragEventArgs e)
        {
            if (e.Data.GetDataPresent(typeof(System.String)))
            {
                e.Effect = System.Windows.Forms.DragDropEffects.Copy;
            }
        }

        private void txtFormula_DragDrop(object sender, System.Windows.Forms.DragEventArgs e)
        {

            string item = e.Data.GetData(typeof(System.String)) as System.String;
            if (item != null)
            {
                // Appends rather than inserting at the caret; the leading space keeps consecutive
                // drops apart, e.g. " [Preco] [Qtd]".
                this.txtFormula.Text += " [" + item + "]";
            }
        }

        /// <summary>
        /// Collects the text between each '[' and the next ']' and joins the pieces with commas,
        /// e.g. "[Preco] * [Qtd] + 2" gives "Preco,Qtd"; a repeated name appears twice, and a
        /// formula without brackets gives an empty result.
        /// </summary>
        private string RetornaColunasUsadas(string Formula)
        {
            bool bColuna = false;
            StringBuilder sFormula = new StringBuilder(Formula);

            StringBuilder sColunasUsadas = new StringBuilder();

            for (int i = 0; i < sFormula.Length; i++)
            {
                if (sFormula[i] == '[')
                {
                    bColuna = true;
                    continue;
                }

                // The flag is cleared before the append check below, so the ']' itself is never
                // copied.
                if (sFormula[i] == ']')
                {
                    sColunasUsadas.Append(',');
                    bColuna = false;
                }
                if (bColuna)
                {
                    sColunasUsadas.Append(sFormula[i]);
                }

            }

            // Drops the comma written after the last closing bracket.
            if (sColunasUsadas.Length > 0)
                sColunasUsadas.Remove(sColunasUsadas.Length - 1, 1);


            return sColunasUsadas.ToString();
        }

        private void btnAdd_Click(object sender, EventArgs e)
        {
            DataRow Dw = this.DtFormula.NewRow();
            Dw[0] = this.cmbColunas.Text;
            Dw[1] = this.txtFormula.Text;
            // The lookup runs over every grid column in DtColunas, not only the editable ones
            // listed in the combo; the first caption that matches supplies the key.
            for (int kk = 0; kk < this.DtColunas.Rows.Count; kk++)
            {
                if (Convert.ToString(DtColunas.Rows[kk]["Coluna"]) == this.cmbColunas.Text)
                {
                    Dw[2] = this.DtColunas.Rows[kk]["DataMember"];
                    break;
                }
            }

            // When no caption matched, Key is still DBNull; the detached row is discarded and
            // nothing is added.
            if (Dw[2] == DBNull.Value)
            {
                Geral.Message.Show("Coluna Inválida!");
                return;
            }

            Dw[3] = this.RetornaColunasUsadas(this.txtFormula.Text);

            this.DtFormula.Rows.Add(Dw);

            // Clearing the DataSource first forces the grid to rebind and show the new row.
            this.dgResultado.DataSource = null;
            this.dgResultado.DataSource = this.DtFormula;
            this.txtFormula.Text = "";
        }

        private void btnExcluir_Click(object sender, EventArgs e)
        {
            if (this.dgResultado.RowCount > 0)
                this.dgResultado.CurrentRow.Delete();
        }

        /// <summary>
        /// Copies a formula back into the editors; the existing row stays, so pressing Add again
        /// creates a second row instead of replacing it.
        /// </summary>
        private void dgResultado_DoubleClick(object sender, EventArgs e)
        {
            if (this.dgResultado.RowCount > 0)
            {
                DataRowView Dw = (DataRowView)this.dgResultado.CurrentRow.DataRow;
                this.cmbColunas.Text = Convert.ToString(Dw["Coluna"]);
                this.txtFormula.Text = Convert.ToString(Dw["Formula"]);
            }
        }

        private void cmdCancela_Click(object sender, EventArgs e)
        {
            this.Alterado = false;
            this.Close();
        }

        /// <summary>
        /// A formula without '[' is returned unchanged as a literal value. Otherwise each listed
        /// name is replaced by the row's value, e.g. "[Preco] * 2" with Preco "10,5" becomes "10.5
        /// * 2". The query then returns that value cast to Numeric(18,2), i.e. 21.00. A formula
        /// that yields text fails the numeric cast in SQL.
        /// </summary>
        private string RetornaValorFormula(DataRowView Linha, string Formula, string ColunasUsadas)
        {
            if (!Formula.Contains("["))
                return Formula;
            string[] Colunas = ColunasUsadas.Split(',');
            Formula = Colunas.Aggregate(Formula, (current, lc) => current.Replace("[" + lc + "]", this.ValorSqlColuna(Linha[lc])));


            // Commas become dots so that decimal commas typed into the formula reach SQL in
            // invariant form.
            return Convert.ToString(DAL.ExecuteScalar(CommandSql.Select("SELECT CAST(" + Formula.Replace(",", ".") + " as Numeric(18,2))")));

        }

        /// <summary>
        /// Numbers are emitted bare with a dot decimal (e.g. "12,5" becomes 12.5), and anything
        /// that fails the invariant parse becomes an N'...' literal with embedded quotes doubled.
        /// </summary>
        private string ValorSqlColuna(object Valor)
        {
            string sValor = Convert.ToString(Valor);
            string sNumero = sValor.Replace(",", ".");
            double dNumero;
            if (double.TryParse(sNumero, NumberStyles.Float, CultureInfo.InvariantCulture, out dNumero))
                return sNumero;
            return "N'" + sValor.Replace("'", "''") + "'";
        }

        /// <summary>
        /// Formula rows are applied in grid order to each target row, and each is committed before
        /// the next runs. A later formula therefore sees values written by earlier ones, and a
        /// later formula for the same Key overwrites an earlier one.
        /// </summary>
        private void cmdOk_Click(object sender, EventArgs e)
        {
            if (this.dgResultado.RowCount > 0)
            {

                if (this.rbSelecionados.Checked)
                {
                    // Keeps only selected entries that carry a DataRow.
                    var lista = (this.Grid.SelectedItems.OfType<GridEXSelectedItem>().ToList()).Where(l => l.GetRow().DataRow != null).ToList();
                    // The message does not stop the method; the loop simply runs zero times and
                    // the form still closes with Alterado set to true.
                    if (lista.Count == 0)
                        Geral.Message.Show("Não há dados Selecionados!!!", TipoMensagem.Information);
                    foreach (var l in lista)
                    {
                        for (int i = 0; i < this.dgResultado.RowCount; i++)
                        {
                            // Moving the current row is how each formula row's DataRowView is
                            // reached.
                            this.dgResultado.Row = i;
                            DataRowView L = (DataRowView)this.dgResultado.CurrentRow.DataRow;
                            DataRowView L2 = (DataRowView)l.GetRow().DataRow;
                            L2.BeginEdit();

                            L2[Convert.ToString(L["Key"])] = this.RetornaValorFormula(L2, Convert.ToString(L["Formula"]), Convert.ToString(L["ColunasUsadas"]));

                            // Setting Alterado on the row is attempted for every write, and the
                            // exception is swallowed when the bound data has no such column.
                            try
                            {
                                L2["Alterado"] = true;
                            }
                            catch
                            {

                            }
                            L2.EndEdit();
                            // Lets the UI repaint between rows during long runs, since each
                            // formula with brackets costs a database round trip.
                            System.Windows.Forms.Application.DoEvents();
                        }
                    }

                }
                else
                {
                    for (int jj = 0; jj < this.Grid.RowCount; jj++)
                    {

                        for (int i = 0; i < this.dgResultado.RowCount; i++)
                        {
                            // The grid's current row is moved to reach each row's DataRowView;
                            // SelectAll afterwards leaves every row highlighted.
                            this.Grid.Row = jj;
                            this.dgResultado.Row = i;
                            DataRowView L = (DataRowView)this.dgResultado.CurrentRow.DataRow;
                            DataRowView L2 = (DataRowView)this.Grid.GetRow().DataRow;
                            L2.BeginEdit();

                            L2[Convert.ToString(L["Key"])] = this.RetornaValorFormula(L2, Convert.ToString(L["Formula"]), Convert.ToString(L["ColunasUsadas"]));

                            try
                            {
                                L2["Alterado"] = true;
                            }
                            catch
                            { }
                            L2.EndEdit();
                            System.Windows.Forms.Application.DoEvents();
                        }
                    }
                    this.Grid.SelectAll();
                }
            }

            this.Alterado = true;
            this.Close();
        }

        /// <summary>
        /// Builds a formula that adds or subtracts a percentage of a column from itself, and
        /// replaces the formula box text with it. With column Preco, "-" and 10, it yields "[Preco]
        /// -([Preco] * ( cast(10 as float)/ cast(100 as float)))", so Preco 200 gives 180.00. The
        /// user must still pick the target column and press Add.
        /// </summary>
        private void txtPercGerar_Click(object sender, EventArgs e)
        {
            if (string.IsNullOrEmpty(this.txtPercValor.Text))
            {
                Geral.Message.Show("Preencha o valor!");
                return;
            }
            if (!this.txtPercValor.Text.IsNumeric())
            {
                Geral.Message.Show("Valor Inválido!");
                return;
            }
            // Negative percentages are rejected; the sign comes only from the "-" or "+" combo.
            if (Convert.ToDouble(this.txtPercValor.Text) < 0)
            {
                Geral.Message.Show("Valor Inválido!");
                return;
            }
            string Valor = "[" + cmbColPErc.SelectedValue + "] " + this.cmbPercM.Text + "([" + cmbColPErc.SelectedValue + "] * ( cast(" + this.txtPercValor.Text + " as float)/ cast(100 as float)))";
            this.txtFormula.Text = Valor;
        }

        private void btnPerc_Click(object sender, EventArgs e)
        {
            // The percentage panel starts hidden from the designer, and this button toggles it.
            this.pnPerc.Visible = !this.pnPerc.Visible;
        }

        private void panel2_Paint(object sender, System.Windows.Forms.PaintEventArgs e)
        {

        }
        #endregion

        #region Designer

        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.Panel panel2;
        public GridEX dgResultado;
        private System.Windows.Forms.TextBox txtFormula;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.ComboBox cmbColunas;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Button btnExcluir;
        private System.Windows.Forms.Button btnAdd;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.ListBox lstColunas;
        private System.Windows.Forms.RadioButton rbSelecionados;
        private System.Windows.Forms.RadioButton radioButton2;
        private System.Windows.Forms.Button cmdCancela;
        private System.Windows.Forms.Button cmdOk;
        private System.Windows.Forms.Panel pnPerc;
        private System.Windows.Forms.Button txtPercGerar;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.TextBox txtPercValor;
        private System.Windows.Forms.ComboBox cmbPercM;
        private System.Windows.Forms.ComboBox cmbColPErc;
        private System.Windows.Forms.Button btnPerc;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Designer layout: "Linhas Selecionadas" starts checked, so by default only selected rows
        /// are updated. The formula grid is read-only, the formula box accepts drops, and the drag,
        /// click and double-click handlers above are wired here.
        /// </summary>
        private void InitializeComponent()
        {
            Janus.Windows.GridEX.GridEXLayout dgResultado_Layout_0 = new Janus.Windows.GridEX.GridEXLayout();
            Janus.Windows.Common.Layouts.JanusLayoutReference dgResultado_Layout_0_Reference_0 = new Janus.Windows.Common.Layouts.JanusLayoutReference("GridEXLayoutData.SelectedFormatStyle.BackgroundImage");
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FrmFormulaGDX));
            Janus.Windows.Common.Layouts.JanusLayoutReference dgResultado_Layout_0_Reference_1 = new Janus.Windows.Common.Layouts.JanusLayoutReference("GridEXLayoutData.SelectedInactiveFormatStyle.BackgroundImage");
            this.panel1 = new System.Windows.Forms.Panel();
            this.dgResultado = new Janus.Windows.GridEX.GridEX();
            this.panel2 = new System.Windows.Forms.Panel();
            this.pnPerc = new System.Windows.Forms.Panel();
            this.txtPercGerar = new System.Windows.Forms.Button();
            this.label5 = new System.Windows.Forms.Label();
            this.txtPercValor = new System.Windows.Forms.TextBox();
            this.cmbPercM = new System.Windows.Forms.ComboBox();
            this.cmbColPErc = new System.Windows.Forms.ComboBox();
            this.btnPerc = new System.Windows.Forms.Button();
            this.btnExcluir = new System.Windows.Forms.Button();
            this.btnAdd = new System.Windows.Forms.Button();
            this.label3 = new System.Windows.Forms.Label();
            this.txtFormula = new System.Windows.Forms.TextBox();
            this.label2 = new System.Windows.Forms.Label();
            this.cmbColunas = new System.Windows.Forms.ComboBox();
            this.label1 = new System.Windows.Forms.Label();
            this.label4 = new System.Windows.Forms.Label();
            this.lstColunas = new System.Windows.Forms.ListBox();
            this.rbSelecionados = new System.Windows.Forms.RadioButton();
            this.radioButton2 = new System.Windows.Forms.RadioButton();
            this.cmdCancela = new System.Windows.Forms.Button();
            this.cmdOk = new System.Windows.Forms.Button();
            this.panel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgResultado)).BeginInit();
            this.panel2.SuspendLayout();
            this.pnPerc.SuspendLayout();
            this.SuspendLayout();
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.dgResultado);
            this.panel1.Location = new System.Drawing.Point(0, 121);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(434, 329);
            this.panel1.TabIndex = 0;
            // 
            // dgResultado
            // 
            this.dgResultado.AllowEdit = Janus.Windows.GridEX.InheritableBoolean.False;
            this.dgResultado.AlternatingColors = true;
            this.dgResultado.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(230)))), ((int)(((byte)(239)))), ((int)(((byte)(248)))));
            this.dgResultado.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dgResultado.DynamicFiltering = true;
            this.dgResultado.EnterKeyBehavior = Janus.Windows.GridEX.EnterKeyBehavior.NextCell;
            this.dgResultado.FilterMode = Janus.Windows.GridEX.FilterMode.Automatic;
            this.dgResultado.FilterRowButtonStyle = Janus.Windows.GridEX.FilterRowButtonStyle.ConditionOperatorDropDown;
            this.dgResultado.FilterRowUpdateMode = Janus.Windows.GridEX.FilterRowUpdateMode.WhenValueChanges;
            this.dgResultado.FocusStyle = Janus.Windows.GridEX.FocusStyle.Solid;
            this.dgResultado.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.dgResultado.GridLines = Janus.Windows.GridEX.GridLines.None;
            this.dgResultado.GridLineStyle = Janus.Windows.GridEX.GridLineStyle.Solid;
            this.dgResultado.GroupByBoxVisible = false;
            this.dgResultado.GroupExpandBoxStyle = Janus.Windows.GridEX.ExpandBoxStyle.SquareBox;
            this.dgResultado.GroupRowVisualStyle = Janus.Windows.GridEX.GroupRowVisualStyle.Outlook2003;
            this.dgResultado.HideSelection = Janus.Windows.GridEX.HideSelection.Highlight;
            dgResultado_Layout_0.Description = "tes";
            dgResultado_Layout_0.IsCurrentLayout = true;
            dgResultado_Layout_0.Key = "Grid1";
            dgResultado_Layout_0_Reference_0.Instance = ((object)(resources.GetObject("dgResultado_Layout_0_Reference_0.Instance")));
            dgResultado_Layout_0_Reference_1.Instance = ((object)(resources.GetObject("dgResultado_Layout_0_Reference_1.Instance")));
            dgResultado_Layout_0.LayoutReferences.AddRange(new Janus.Windows.Common.Layouts.JanusLayoutReference[] {
            dgResultado_Layout_0_Reference_0,
            dgResultado_Layout_0_Reference_1});
            dgResultado_Layout_0.LayoutString = resources.GetString("dgResultado_Layout_0.LayoutString");
            this.dgResultado.Layouts.AddRange(new Janus.Windows.GridEX.GridEXLayout[] {
            dgResultado_Layout_0});
            this.dgResultado.Location = new System.Drawing.Point(0, 0);
            this.dgResultado.Name = "dgResultado";
            this.dgResultado.RowHeaders = Janus.Windows.GridEX.InheritableBoolean.True;
            this.dgResultado.ScrollBars = Janus.Windows.GridEX.ScrollBars.Automatic;
            this.dgResultado.SelectedFormatStyle.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("dgResultado.SelectedFormatStyle.BackgroundImage")));
            this.dgResultado.SelectedFormatStyle.BackgroundImageDrawMode = Janus.Windows.GridEX.BackgroundImageDrawMode.Stretch;
            this.dgResultado.SelectedFormatStyle.ForeColor = System.Drawing.Color.Blue;
            this.dgResultado.SelectedInactiveFormatStyle.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("dgResultado.SelectedInactiveFormatStyle.BackgroundImage")));
            this.dgResultado.SelectedInactiveFormatStyle.BackgroundImageDrawMode = Janus.Windows.GridEX.BackgroundImageDrawMode.Stretch;
            this.dgResultado.SelectionMode = Janus.Windows.GridEX.SelectionMode.MultipleSelection;
            this.dgResultado.Size = new System.Drawing.Size(434, 329);
            this.dgResultado.TabIndex = 317;
            this.dgResultado.TableHeaders = Janus.Windows.GridEX.InheritableBoolean.True;
            this.dgResultado.TotalRowPosition = Janus.Windows.GridEX.TotalRowPosition.BottomFixed;
            this.dgResultado.UseGroupRowSelector = true;
            this.dgResultado.VisualStyle = Janus.Windows.GridEX.VisualStyle.Office2007;
            this.dgResultado.DoubleClick += new System.EventHandler(this.dgResultado_DoubleClick);
            // 
            // panel2
            // 
            this.panel2.Controls.Add(this.pnPerc);
            this.panel2.Controls.Add(this.btnPerc);
            this.panel2.Controls.Add(this.btnExcluir);
            this.panel2.Controls.Add(this.btnAdd);
            this.panel2.Controls.Add(this.label3);
            this.panel2.Controls.Add(this.txtFormula);
            this.panel2.Controls.Add(this.label2);
            this.panel2.Controls.Add(this.cmbColunas);
            this.panel2.Controls.Add(this.label1);
            this.panel2.Location = new System.Drawing.Point(0, 0);
            this.panel2.Name = "panel2";
            this.panel2.Size = new System.Drawing.Size(433, 119);
            this.panel2.TabIndex = 1;
            this.panel2.Paint += new System.Windows.Forms.PaintEventHandler(this.panel2_Paint);
            // 
            // pnPerc
            // 
            this.pnPerc.Controls.Add(this.txtPercGerar);
            this.pnPerc.Controls.Add(this.label5);
            this.pnPerc.Controls.Add(this.txtPercValor);
            this.pnPerc.Controls.Add(this.cmbPercM);
            this.pnPerc.Controls.Add(this.cmbColPErc);
            this.pnPerc.Location = new System.Drawing.Point(33, 93);
            this.pnPerc.Name = "pnPerc";
            this.pnPerc.Size = new System.Drawing.Size(396, 24);
            this.pnPerc.TabIndex = 8;
            this.pnPerc.Visible = false;
            // 
            // txtPercGerar
            // 
            this.txtPercGerar.FlatAppearance.BorderSize = 0;
            this.txtPercGerar.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.txtPercGerar.Image = global::EvveTia.Properties.Resources.Gerar32_32;
            this.txtPercGerar.Location = new System.Drawing.Point(343, 1);
            this.txtPercGerar.Name = "txtPercGerar";
            this.txtPercGerar.Size = new System.Drawing.Size(30, 22);
            this.txtPercGerar.TabIndex = 4;
            this.txtPercGerar.UseVisualStyleBackColor = true;
            this.txtPercGerar.Click += new System.EventHandler(this.txtPercGerar_Click);
            // 
            // label5
            // 
            this.label5.AutoSize = true;
            this.label5.Location = new System.Drawing.Point(312, 6);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(18, 13);
            this.label5.TabIndex = 3;
            this.label5.Text = "%";
            // 
            // txtPercValor
            // 
            this.txtPercValor.Location = new System.Drawing.Point(238, 2);
            this.txtPercValor.Name = "txtPercValor";
            this.txtPercValor.Size = new System.Drawing.Size(70, 21);
            this.txtPercValor.TabIndex = 2;
            // 
            // cmbPercM
            // 
            this.cmbPercM.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbPercM.FormattingEnabled = true;
            this.cmbPercM.Items.AddRange(new object[] {
            "-",
            "+"});
            this.cmbPercM.Location = new System.Drawing.Point(179, 2);
            this.cmbPercM.Name = "cmbPercM";
            this.cmbPercM.Size = new System.Drawing.Size(54, 21);
            this.cmbPercM.TabIndex = 1;
            // 
            // cmbColPErc
            // 
            this.cmbColPErc.FormattingEnabled = true;
            this.cmbColPErc.Location = new System.Drawing.Point(3, 2);
            this.cmbColPErc.Name = "cmbColPErc";
            this.cmbColPErc.Size = new System.Drawing.Size(170, 21);
            this.cmbColPErc.TabIndex = 0;
            // 
            // btnPerc
            // 
            this.btnPerc.Location = new System.Drawing.Point(3, 92);
            this.btnPerc.Name = "btnPerc";
            this.btnPerc.Size = new System.Drawing.Size(25, 26);
            this.btnPerc.TabIndex = 7;
            this.btnPerc.Text = "%";
            this.btnPerc.UseVisualStyleBackColor = true;
            this.btnPerc.Click += new System.EventHandler(this.btnPerc_Click);
            // 
            // btnExcluir
            // 
            this.btnExcluir.FlatAppearance.BorderSize = 0;
            this.btnExcluir.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnExcluir.Image = global::EvveTia.Properties.Resources.cancel_32x32;
            this.btnExcluir.Location = new System.Drawing.Point(393, 60);
            this.btnExcluir.Name = "btnExcluir";
            this.btnExcluir.Size = new System.Drawing.Size(32, 32);
            this.btnExcluir.TabIndex = 6;
            this.btnExcluir.UseVisualStyleBackColor = true;
            this.btnExcluir.Click += new System.EventHandler(this.btnExcluir_Click);
            // 
            // btnAdd
            // 
            this.btnAdd.FlatAppearance.BorderSize = 0;
            this.btnAdd.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnAdd.Image = global::EvveTia.Properties.Resources.add_32x32;
            this.btnAdd.Location = new System.Drawing.Point(393, 24);
            this.btnAdd.Name = "btnAdd";
            this.btnAdd.Size = new System.Drawing.Size(32, 32);
            this.btnAdd.TabIndex = 5;
            this.btnAdd.UseVisualStyleBackColor = true;
            this.btnAdd.Click += new System.EventHandler(this.btnAdd_Click);
            // 
            // label3
            // 
            this.label3.BackColor = System.Drawing.Color.DodgerBlue;
            this.label3.Location = new System.Drawing.Point(-1, 0);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(434, 23);
            this.label3.TabIndex = 4;
            this.label3.Text = "Criar Formula/Valor";
            this.label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // txtFormula
            // 
            this.txtFormula.AllowDrop = true;
            this.txtFormula.Location = new System.Drawing.Point(83, 63);
            this.txtFormula.Name = "txtFormula";
            this.txtFormula.Size = new System.Drawing.Size(277, 21);
            this.txtFormula.TabIndex = 3;
            this.txtFormula.DragDrop += new System.Windows.Forms.DragEventHandler(this.txtFormula_DragDrop);
            this.txtFormula.DragEnter += new System.Windows.Forms.DragEventHandler(this.txtFormula_DragEnter);
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(7, 64);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(73, 13);
            this.label2.TabIndex = 2;
            this.label2.Text = "Formula/Valor";
            // 
            // cmbColunas
            // 
            this.cmbColunas.FormattingEnabled = true;
            this.cmbColunas.Location = new System.Drawing.Point(82, 31);
            this.cmbColunas.Name = "cmbColunas";
            this.cmbColunas.Size = new System.Drawing.Size(278, 21);
            this.cmbColunas.TabIndex = 1;
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(3, 34);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(40, 13);
            this.label1.TabIndex = 0;
            this.label1.Text = "Coluna";
            // 
            // label4
            // 
            this.label4.BackColor = System.Drawing.Color.DodgerBlue;
            this.label4.Location = new System.Drawing.Point(433, 0);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(170, 23);
            this.label4.TabIndex = 5;
            this.label4.Text = "Colunas";
            this.label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // lstColunas
            // 
            this.lstColunas.FormattingEnabled = true;
            this.lstColunas.Location = new System.Drawing.Point(435, 25);
            this.lstColunas.Name = "lstColunas";
            this.lstColunas.Size = new System.Drawing.Size(167, 420);
            this.lstColunas.TabIndex = 6;
            this.lstColunas.MouseMove += new System.Windows.Forms.MouseEventHandler(this.lstColunas_MouseMove);
            // 
            // rbSelecionados
            // 
            this.rbSelecionados.AutoSize = true;
            this.rbSelecionados.Checked = true;
            this.rbSelecionados.Location = new System.Drawing.Point(11, 465);
            this.rbSelecionados.Name = "rbSelecionados";
            this.rbSelecionados.Size = new System.Drawing.Size(120, 17);
            this.rbSelecionados.TabIndex = 7;
            this.rbSelecionados.TabStop = true;
            this.rbSelecionados.Text = "Linhas Selecionadas";
            this.rbSelecionados.UseVisualStyleBackColor = true;
            // 
            // radioButton2
            // 
            this.radioButton2.AutoSize = true;
            this.radioButton2.Location = new System.Drawing.Point(140, 465);
            this.radioButton2.Name = "radioButton2";
            this.radioButton2.Size = new System.Drawing.Size(54, 17);
            this.radioButton2.TabIndex = 8;
            this.radioButton2.TabStop = true;
            this.radioButton2.Text = "Todas";
            this.radioButton2.UseVisualStyleBackColor = true;
            // 
            // cmdCancela
            // 
            this.cmdCancela.Image = global::EvveTia.Properties.Resources.Error;
            this.cmdCancela.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.cmdCancela.Location = new System.Drawing.Point(456, 455);
            this.cmdCancela.Name = "cmdCancela";
            this.cmdCancela.Size = new System.Drawing.Size(146, 46);
            this.cmdCancela.TabIndex = 10;
            this.cmdCancela.Text = "Cancela          ";
            this.cmdCancela.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.cmdCancela.UseVisualStyleBackColor = true;
            this.cmdCancela.Click += new System.EventHandler(this.cmdCancela_Click);
            // 
            // cmdOk
            // 
            this.cmdOk.Image = global::EvveTia.Properties.Resources.Confirm;
            this.cmdOk.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.cmdOk.Location = new System.Drawing.Point(324, 455);
            this.cmdOk.Name = "cmdOk";
            this.cmdOk.Size = new System.Drawing.Size(126, 46);
            this.cmdOk.TabIndex = 9;
            this.cmdOk.Text = "Confirma      ";
            this.cmdOk.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.cmdOk.UseVisualStyleBackColor = true;
            this.cmdOk.Click += new System.EventHandler(this.cmdOk_Click);
            // 
            // FrmFormulaGDX
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(602, 501);
            this.Controls.Add(this.cmdCancela);
            this.Controls.Add(this.cmdOk);
            this.Controls.Add(this.radioButton2);
            this.Controls.Add(this.rbSelecionados);
            this.Controls.Add(this.lstColunas);
            this.Controls.Add(this.label4);
            this.Controls.Add(this.panel2);
            this.Controls.Add(this.panel1);
            this.DoubleBuffered = true;
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FrmFormulaGDX";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Formulário de GDX";
            this.Load += new System.EventHandler(this.FrmFormulaGDX_Load);
            this.panel1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgResultado)).EndInit();
            this.panel2.ResumeLayout(false);
            this.panel2.PerformLayout();
            this.pnPerc.ResumeLayout(false);
            this.pnPerc.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
        #endregion
    }
}
