/*
 * Builds a query/report definition in steps. SQL from txtStringSql goes through
 * Parametros.GerarParametroXml into txtParametrosXml. Parametros.GerarParametroGrid turns that XML
 * into rows in gridParametrosView. ReportView.DataTableDinamico runs the SQL with those rows and
 * fills gridResultadoConsulta. The DevExpress designer then works over that result and writes its
 * layout XML into txtXmlReport. Gravar inserts the definition as a new ReportView record;
 * Consultar loads a stored one; Alterar writes a loaded record back. The enabled state of the
 * Gravar/Alterar buttons and txtNumeroRelatorio.Tag (the loaded SqlBase) mark which mode the form
 * is in, and LimparCampos resets them.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using DevExpress.XtraReports.UI;
using EvveTia.Classes.Report;

namespace EvveTia.Classes.Forms.Report
{
    public partial class frmRptViewDesigner
    {
        public frmRptViewDesigner()
        {
            InitializeComponent();
        }

        private void btnEditorSql_Click(object sender, EventArgs e)
        {
            try
            {
                frmViewSql viewSql = new frmViewSql();
                // The dialog receives the current script before it opens, and its text is copied
                // back once ShowDialog returns, however the dialog was closed.
                viewSql.StringSql(txtStringSql.Text);
                viewSql.ShowDialog();
                txtStringSql.Text = viewSql.StringSql();
                viewSql.Dispose();
            }
            catch (Exception ex)
            {
                Geral.Message.Show("Erro rotina btnEditorSql_Click " + ex.Message + " !!!", TipoMensagem.Erro);
            }
        }

        private void frmRptViewDesigner_Load(object sender, EventArgs e)
        {
            try
            {
                // Binding an empty DataTable gives the result grid a source before any query runs.
                // The report buttons bind this same DataSource, so a report designed before "Gerar
                // Consulta" sees no columns.
                gridResultadoConsulta.DataSource = new DataTable();
                gridResultadoConsulta.RetrieveStructure();
            }
            catch (Exception ex)
            {
                Geral.Message.Show("Erro rotina frmRptViewDesigner_Load " + ex.Message + " !!!", TipoMensagem.Erro);
            }
        }

        private void btnGerarNewRpt_Click(object sender, EventArgs e)
        {
            try
            {
                this.Cursor = Cursors.WaitCursor;
                this.Refresh();
                // Each new report starts from the TmpRpt resource XML, encoded as UTF-8 bytes so
                // LoadLayoutFromXml can read it from a stream.
                frmRptDesigner designer = new frmRptDesigner();
                XtraReport report = new XtraReport();
                MemoryStream stream = new MemoryStream(Encoding.UTF8.GetBytes(Properties.Resources.TmpRpt));
                report.LoadLayoutFromXml(stream);
                // The report is bound to whatever the last query produced, so field lists in the
                // designer come from gridResultadoConsulta's current columns.
                report.DataSource = gridResultadoConsulta.DataSource;
                designer.OpenReport(report);
                designer.ShowDialog();
                txtXmlReport.Text = string.Empty;
                // The editor is replaced, not appended to, with the layout XML the designer
                // returns after its modal session.
                txtXmlReport.Text = designer.XmlReport();
                this.Cursor = Cursors.Default;
                this.Refresh();
            }
            catch (Exception ex)
            {
                Geral.Message.Show("Erro rotina btnGerarNewRpt_Click " + ex.Message + " !!!", TipoMensagem.Erro);
            }
        }

        private void btnEditRpt_Click(object sender, EventArgs e)
        {
            try
            {
                // Only an exactly empty editor is rejected. Whitespace or malformed XML goes on to
                // LoadLayoutFromXml, and any exception it throws is caught below and shown as a
                // message.
                if (txtXmlReport.Text == string.Empty)
                {
                    Geral.Message.Show("Não há dados no Editor Script Xml do Relatório !!!", TipoMensagem.Erro);
                    txtXmlReport.Focus();
                }
                else
                {
                    MemoryStream stream = new MemoryStream(Encoding.UTF8.GetBytes(txtXmlReport.Text));
                    XtraReport report = new XtraReport();
                    report.LoadLayoutFromXml(stream);
                    report.DataSource = gridResultadoConsulta.DataSource;
                    frmRptDesigner designer = new frmRptDesigner();
                    designer.OpenReport(report);
                    designer.ShowDialog();
                    txtXmlReport.Text = designer.XmlReport();
                }
            }
            catch (Exception ex)
            {
                Geral.Message.Show("Erro rotina btnEditRpt_Click " + ex.Message + " !!!", TipoMensagem.Erro);
            }
        }

        private void btnGerarParametrosXml_Click(object sender, EventArgs e)
        {
            try
            {
                if (txtStringSql.Text == string.Empty)
                {
                    Geral.Message.Show("Não há dados no Editor Script Sql !!!", TipoMensagem.Erro);
                    txtStringSql.Focus();
                }
                else
                {
                    // Overwrites the whole parameter editor, discarding manual edits and any
                    // inserted sub-parameter blocks.
                    txtParametrosXml.Text = Parametros.GerarParametroXml(txtStringSql.Text);
                }
            }
            catch (Exception ex)
            {
                Geral.Message.Show("Erro rotina btnGerarParametrosXml_Click " + ex.Message + " !!!", TipoMensagem.Erro);
            }
        }

        private void btnGerarParametroGrid_Click(object sender, EventArgs e)
        {
            try
            {
                if (txtParametrosXml.Text == string.Empty)
                {
                    Geral.Message.Show("Não há dados no Editor Parâmetros Xml !!!", TipoMensagem.Erro);
                    txtParametrosXml.Focus();
                }
                else
                {
                    // The parameter XML drives the card-view grid. "Gerar Consulta" later reads
                    // that grid's DataSource as a DataTable, so the grid must be filled here
                    // first.
                    Parametros.GerarParametroGrid(txtParametrosXml.Text, gridParametrosView);
                }
            }
            catch (Exception ex)
            {
                Geral.Message.Show("Erro rotina btnGerarParametroGrid_Click " + ex.Message + " !!!", TipoMensagem.Erro);
            }
        }

        private void btnGerarConsulta_Click(object sender, EventArgs e)
        {
            try
            {
                if (txtStringSql.Text == string.Empty)
                {
                    Geral.Message.Show("Não há dados no Editor Script Sql !!!", TipoMensagem.Erro);
                    txtStringSql.Focus();
                }
                else
                {
                    // With parameter rows present, UpdateData commits any cell still being edited
                    // and Refetch reloads the rows, so the DataTable read next holds the typed
                    // values. The query runs only when ValidarParametroGrid returns false.
                    // Otherwise the result grid keeps its previous source but still has its
                    // structure rebuilt.
                    if (gridParametrosView.RecordCount > 0)
                    {
                        gridParametrosView.UpdateData();
                        gridParametrosView.Refetch();
                        DataTable parametros = (DataTable)gridParametrosView.DataSource;
                        if (!Parametros.ValidarParametroGrid(parametros))
                        {
                            gridResultadoConsulta.DataSource = ReportView.DataTableDinamico(txtStringSql.Text, parametros);
                        }
                    }
                    else
                    {
                        // Without parameter rows the SQL runs with a null parameter table.
                        gridResultadoConsulta.DataSource = ReportView.DataTableDinamico(txtStringSql.Text, null);
                    }
                    // RetrieveStructure rebuilds the columns from the new source; without it the
                    // grid keeps the previous query's column set.
                    gridResultadoConsulta.RetrieveStructure();
                    if (gridResultadoConsulta.RecordCount > 0)
                    {
                        // The first column gets a Count aggregate, which the bottom-fixed total
                        // row set in the designer file shows as the number of returned rows. This
                        // is skipped when no rows came back, so an empty result never touches
                        // Columns[0].
                        gridResultadoConsulta.RootTable.Columns[0].AggregateFunction = Janus.Windows.GridEX.AggregateFunction.Count;
                    }
                }
            }
            catch (Exception ex)
            {
                Geral.Message.Show("Erro rotina btnGerarConsulta_Click " + ex.Message + " !!!", TipoMensagem.Erro);
            }
        }

        private void btnLimparParametrosXml_Click(object sender, EventArgs e)
        {
            txtParametrosXml.Text = string.Empty;
        }

        private void btnLimparSqlEditor_Click(object sender, EventArgs e)
        {
            txtStringSql.Text = string.Empty;
        }

        private void btnNewRptView_Click(object sender, EventArgs e)
        {
            LimparCampos();
        }

        private void btnCollapseBlockXml_Click(object sender, EventArgs e)
        {
            try
            {
                // Folds the lines from the selection's start line to its end line; the selection
                // has to span a foldable block.
                txtParametrosXml.CollapseBlock(txtParametrosXml.Selection.Start.iLine, txtParametrosXml.Selection.End.iLine);
            }
            catch (Exception ex)
            {
                Geral.Message.Show("Erro rotina btnCollapseBlockXml_Click " + ex.Message + " !!!", TipoMensagem.Erro);
            }
        }

        private void btnSubParametrosXml_Click(object sender, EventArgs e)
        {
            try
            {
                // Rebuilds the editor text, dropping blank lines, and inserts a sub-parameter
                // block after the counted line that matches the caret's line index. The counter
                // counts only non-blank lines and starts at 1. With lines "<a>", "<b>", "<c>" and
                // the caret on line index 2, the block goes after "<b>". With the caret on index 0
                // it matches no line, so nothing is inserted.
                List<string> linhas = txtParametrosXml.Lines.ToList();
                StringBuilder texto = new StringBuilder();
                int linhaSelecionada = txtParametrosXml.Selection.Start.iLine;
                int contador = 0;
                foreach (string linha in linhas)
                {
                    if (linha.Trim() != string.Empty)
                    {
                        contador = contador + 1;
                        texto.Append(linha + Environment.NewLine);
                        if (contador == linhaSelecionada)
                        {
                            texto.Append(Parametros.GerarSubParametroXml());
                        }
                    }
                }
                // The editor is cleared before the new text is assigned, so the rebuilt text fully
                // replaces the old one.
                txtParametrosXml.Clear();
                txtParametrosXml.Text = texto.ToString();
            }
            catch (Exception ex)
            {
                Geral.Message.Show("Erro rotina btnSubParametrosXml_Click " + ex.Message + " !!!", TipoMensagem.Erro);
            }
        }

        private void btnGravarRptView_Click(object sender, EventArgs e)
        {
            try
            {
                if (txtNomeRelatorio.Text == string.Empty)
                {
                    Geral.Message.Show("Informe o Nome do Relatório !!!", TipoMensagem.Erro);
                    txtNomeRelatorio.Focus();
                }
                else if (txtStringSql.Text == string.Empty)
                {
                    Geral.Message.Show("Informe a String SQL !!!", TipoMensagem.Erro);
                    txtStringSql.Focus();
                }
                else
                {
                    // Saving proceeds only when the question dialog returns 2; any other return
                    // leaves the fields untouched.
                    if (Geral.Message.Show("Confirma gravar a Consulta/Relatório ???", TipoMensagem.Question, Mensagem.Question) == 2)
                    {
                        // The next number is the stored maximum plus one, with a null maximum (no
                        // records yet) treated as 0. A maximum of 14 gives 15, and an empty table
                        // gives 1.
                        int numRelatorio = Convert.ToInt32(Gerenciador.MaxValue<ReportView>(new ReportView(), "NumRelatorio") ?? 0) + 1;
                        ReportView reportView = new ReportView();
                        reportView.NumRelatorio = numRelatorio;
                        reportView.NomeRelatorio = txtNomeRelatorio.Text;
                        reportView.StringSql = txtStringSql.Text;
                        reportView.XmlParametros = txtParametrosXml.Text;
                        reportView.XmlReport = txtXmlReport.Text;
                        // The check box is stored as 1 or 0. Consultar later reads it back by
                        // comparing the field's text to "1".
                        reportView.EnviaLoja = Convert.ToInt32(chkEnvLoja.Checked);
                        // The global store number is set to 0 before either insert call runs.
                        Geral.Geral.NumeroLoja = 0;
                        // A checked "Env.Loja" uses Gerenciador.Insert; unchecked uses InsertSR.
                        // Alterar makes the same choice.
                        if (chkEnvLoja.Checked)
                        {
                            Gerenciador.Insert<ReportView>(reportView);
                        }
                        else
                        {
                            Gerenciador.InsertSR<ReportView>(reportView);
                        }
                        // After a successful save the form returns to new-record mode, so pressing
                        // Gravar again would need fresh input.
                        LimparCampos();
                        Geral.Message.Show("Relatório Gravado com Sucesso !!!", TipoMensagem.Information);
                    }
                }
            }
            catch (Exception ex)
            {
                Geral.Message.Show("Erro rotina btnGravarRptView_Click " + ex.Message + " !!!", TipoMensagem.Erro);
            }
        }

        private void LimparCampos()
        {
            try
            {
                // Resets the form to new-record mode. Clearing txtNumeroRelatorio.Tag drops any
                // SqlBase loaded by Consultar, so a later Alterar would send an empty SqlBase.
                txtNomeRelatorio.Text = string.Empty;
                txtNumeroRelatorio.Text = "0";
                txtNumeroRelatorio.Tag = null;
                txtStringSql.Text = string.Empty;
                txtParametrosXml.Text = string.Empty;
                gridParametrosView.DataSource = new DataTable();
                txtXmlReport.Text = string.Empty;
                // An empty table plus ClearStructure removes the previous query's columns, so a
                // new report is not bound to stale fields.
                gridResultadoConsulta.DataSource = new DataTable();
                gridResultadoConsulta.ClearStructure();
                // Gravar and the report generate/clear buttons are on and Alterar is off.
                // btnConsultarRptView_Click sets the reverse when a record is loaded.
                btnGravarRptView.Enabled = true;
                btnAlterarRptView.Enabled = false;
                btnGerarNewRpt.Enabled = true;
                btnLimparRptXml.Enabled = true;
                txtStringSql.Focus();
            }
            catch (Exception ex)
            {
                Geral.Message.Show("Erro rotina LimparCampos " + ex.Message + " !!!", TipoMensagem.Erro);
            }
        }

        private void btnConsultarRptView_Click(object sender, EventArgs e)
        {
            try
            {
                // Both filters are typed as strings, and their NomeParametro values match the
                // @NumRelatorio and @NomeRelatorio placeholders in the LIKE query below.
                List<Parametros> parametros = new List<Parametros>();
                Parametros parametro = new Parametros();
                parametro.NomeParametro = "NumRelatorio";
                parametro.LabelParametro = "Núm.Relatório";
                parametro.TipoDado = "System.String";
                parametros.Add(parametro);
                parametro = new Parametros();
                parametro.NomeParametro = "NomeRelatorio";
                parametro.LabelParametro = "Nome Relatório";
                parametro.TipoDado = "System.String";
                parametros.Add(parametro);
                StringBuilder sql = new StringBuilder();
                sql.Append("Select * From ReportView ");
                sql.Append("Where NumRelatorio like @NumRelatorio ");
                sql.Append("And NomeRelatorio Like @NomeRelatorio ");
                frmView view = new frmView();
                view.Text = "Consulta Relatórios";
                Parametros.GerarSubParametroGrid(view.gridParametrosView, parametros);
                view.gridParametrosView.UpdateData();
                view.gridParametrosView.MoveFirst();
                // The search dialog gets its SQL through the parameter grid's Tag, as the
                // StringBuilder object itself rather than a string.
                view.gridParametrosView.Tag = sql;
                view.ShowDialog();
                // After the dialog closes, the result grid's current row is the record that gets
                // loaded; an empty result only shows a message.
                if (view.gridResultadoConsulta.RecordCount > 0)
                {
                    DataRowView row = (DataRowView)view.gridResultadoConsulta.CurrentRow.DataRow;
                    txtNomeRelatorio.Text = row["NomeRelatorio"].ToString();
                    txtNumeroRelatorio.Text = row["NumRelatorio"].ToString();
                    txtStringSql.Text = row["StringSql"].ToString();
                    // SqlBase has no visible field, so it is kept in the number box's Tag until
                    // Alterar writes it back.
                    txtNumeroRelatorio.Tag = row["SqlBase"].ToString();
                    // Backticks in the stored SQL are turned back into single quotes before the
                    // script is shown for editing.
                    if (!string.IsNullOrEmpty(txtStringSql.Text)) txtStringSql.Text = txtStringSql.Text.Replace("`", "'");
                    txtParametrosXml.Text = row["XmlParametros"].ToString();
                    txtXmlReport.Text = row["XmlReport"].ToString();
                    // Switches to edit mode: saving as new and regenerating or clearing the report
                    // XML are disabled, and Alterar is enabled.
                    btnGravarRptView.Enabled = false;
                    btnAlterarRptView.Enabled = true;
                    btnGerarNewRpt.Enabled = false;
                    btnLimparRptXml.Enabled = false;
                    chkEnvLoja.Checked = row["EnviaLoja"].ToString() == "1";
                }
                else
                {
                    Geral.Message.Show("Consulta não retornou dados !!!", TipoMensagem.Erro);
                }
                // The search form is disposed only after the needed row values have been copied
                // out.
                view.Dispose();
            }
            catch (Exception ex)
            {
                Geral.Message.Show("Erro rotina btnConsultarRptView_Click " + ex.Message + " !!!", TipoMensagem.Erro);
            }
        }

        private void btnAlterarRptView_Click(object sender, EventArgs e)
        {
            try
            {
                // Stays empty unless a record was loaded through Consultar, which is the only
                // place that sets the Tag.
                string sqlBase = "";
                if (txtNumeroRelatorio.Tag != null)
                {
                    sqlBase = Convert.ToString(txtNumeroRelatorio.Tag);
                }
                if (txtNomeRelatorio.Text == string.Empty)
                {
                    Geral.Message.Show("Informe o Nome do Relatório !!!", TipoMensagem.Erro);
                    txtNomeRelatorio.Focus();
                }
                else if (txtStringSql.Text == string.Empty)
                {
                    Geral.Message.Show("Informe a String SQL !!!", TipoMensagem.Erro);
                    txtStringSql.Focus();
                }
                else
                {
                    if (Geral.Message.Show("Confirma Alterar a Consulta/Relatório ???", TipoMensagem.Question, Mensagem.Question) == 2)
                    {
                        ReportView reportView = new ReportView();
                        // The number comes from the read-only box, which only Consultar and
                        // LimparCampos set, so it identifies the loaded record ("0" when none was
                        // loaded).
                        reportView.NumRelatorio = Config.Extension.ToInt32(txtNumeroRelatorio.Text);
                        reportView.NomeRelatorio = txtNomeRelatorio.Text;
                        reportView.StringSql = txtStringSql.Text;
                        reportView.SqlBase = sqlBase;
                        reportView.XmlParametros = txtParametrosXml.Text;
                        reportView.XmlReport = txtXmlReport.Text;
                        reportView.EnviaLoja = Convert.ToInt32(chkEnvLoja.Checked);
                        Geral.Geral.NumeroLoja = 0;
                        // Both branches first delete the record and then insert the new values
                        // under the same NumRelatorio. The insert variant follows EnviaLoja, as in
                        // Gravar.
                        if (reportView.EnviaLoja == 1)
                        {
                            Gerenciador.Delete<ReportView>(reportView);
                            Gerenciador.Insert<ReportView>(reportView);
                        }
                        else
                        {
                            Gerenciador.Delete<ReportView>(reportView);
                            Gerenciador.InsertSR<ReportView>(reportView);
                        }
                        LimparCampos();
                        Geral.Message.Show("Relatório Alterado com Sucesso !!!", TipoMensagem.Information);
                    }
                }
            }
            catch (Exception ex)
            {
                Geral.Message.Show("Erro rotina btnAlterarRptView_Click " + ex.Message + " !!!", TipoMensagem.Erro);
            }
        }

        private void btnLimparRptXml_Click(object sender, EventArgs e)
        {
            // Clears only the report layout XML; the SQL, parameters and result grid are left as
            // they are.
            txtXmlReport.Text = string.Empty;
        }
    }
}
