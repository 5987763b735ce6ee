/*
 * Lets the user pick a report definition, fill in its parameters, run its SQL and then print or
 * export the result. The constructors load the list of definitions and Load binds it to
 * gridRelatorio. Moving to another row there rebuilds gridParametrosView from that report's
 * parameter XML. Consultar reads those parameters, runs the report's SQL and fills
 * gridResultadoConsulta. Imprimir and the Excel export both read the current gridRelatorio row and
 * gridResultadoConsulta's data, so a report must be selected and queried first.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Windows.Forms;
using static EvveTia.Geral;
using System.Data;
using EvveTia.Classes.Report;
using System.IO;
using System.Diagnostics;
using Janus.Windows.GridEX;
using System.Security.Cryptography;
using EvveTia.Classes.Base;
using EvveTia.Classes.Gerenciadores;
using DevComponents.DotNetBar.Controls;
using Message = EvveTia.Geral.Message;

namespace EvveTia.Classes.Forms.Report
{
    public partial class frmViewReport : DevComponents.DotNetBar.OfficeForm
    {

        /// <summary>
        /// Report definitions shown in gridRelatorio; the constructor chosen decides which entries
        /// it holds.
        /// </summary>
        List<EvveTia.Classes.Report.ReportView> lstReport = new List<EvveTia.Classes.Report.ReportView>();

        public frmViewReport()
        {
            InitializeComponent();
            lstReport = EvveTia.Classes.Report.ReportView.ListaReportView();
        }

        /// <summary>
        /// The argument's value is never read; choosing this overload is enough to drop reports
        /// from the list.
        /// </summary>
        public frmViewReport(Boolean Loja)
        {
            InitializeComponent();
            lstReport = EvveTia.Classes.Report.ReportView.ListaReportView();
            // The match is on the upper-cased name, so "Comissao Vendas" becomes "COMISSAO VENDAS"
            // and is removed, while "Comissão" becomes "COMISSÃO" and stays.
            lstReport.RemoveAll(i => i.NomeRelatorio.ToUpper().Contains("COMISSAO"));
        }

        private void frmViewReport_Load(object sender, EventArgs e)
        {
            try
            {
                this.ActiveControl = gridRelatorio;

                // The list is bound only when no data source exists yet, so one assigned before
                // Load is kept.
                if (gridRelatorio.DataSource == null)
                    gridRelatorio.DataSource = lstReport;
            }
            catch (Exception ex)
            {
                Message.Show("Erro rotina frmViewReport_Load " + ex.Message + " !!!", TipoMensagem.Erro);
            }

        }

        private void btnConsultarRptView_Click(object sender, EventArgs e)
        {
            try
            {
                Consultar();              
            }
            catch (Exception ex)
            {
                Message.Show("Erro rotina btnConsultarRptView_Click " + ex.Message + " !!!", TipoMensagem.Erro);
            }

        }

        public void Consultar()
        {
            try
            {
                // If anything in this method throws, the catch only shows a message, and
                // gridResultadoConsulta keeps its previous data.
                ReportView rptView = gridRelatorio.CurrentRow.DataRow as ReportView;

                // UpdateData commits any cell still being edited, so the DataTable read below
                // holds what the user typed.
                this.gridParametrosView.UpdateData();
                this.gridParametrosView.Refetch();

                DataTable dtRptViewList = (DataTable)gridParametrosView.DataSource;

                // With parameters, the query runs only when ValidarParametroGrid returns false;
                // otherwise nothing is assigned, yet RetrieveStructure below still runs on the
                // previous data.
                if (gridParametrosView.RecordCount > 0)
                {

                    if (!Parametros.ValidarParametroGrid(dtRptViewList))
                    {
                        // Backticks in the stored SQL become single quotes before it runs, so
                        // `ABC` reaches the database as 'ABC'.
                        gridResultadoConsulta.DataSource = ReportView.DataTableDinamico(rptView.StringSql.Replace("`", "'"), dtRptViewList);
                    }
                }
                else
                {
                    gridResultadoConsulta.DataSource = ReportView.DataTableDinamico(rptView.StringSql.Replace("`", "'"), null);
                }

                // Rebuilds the result grid's columns from the new source, because each report can
                // return different columns.
                gridResultadoConsulta.RetrieveStructure();

            }
            catch (Exception ex)
            {
                Message.Show("Erro rotina Consultar " + ex.Message + " !!!", TipoMensagem.Erro);
            }
        }

        private void btnImprimir_Click(object sender, EventArgs e)
        {
            Imprimir();
        }

        public void Imprimir(bool Fechar = false)
        {
            try
            {

                // Requires rows from a previous Consultar; an empty result only shows a message.
                if (gridResultadoConsulta.RecordCount > 0)
                {
                    ReportView rptView = gridRelatorio.CurrentRow.DataRow as ReportView;

                    // The stored layout XML string is encoded as UTF-8 bytes because
                    // LoadLayoutFromXml reads from a stream.
                    MemoryStream stream = new MemoryStream(System.Text.Encoding.UTF8.GetBytes(rptView.XmlReport));

                    DevExpress.XtraReports.UI.XtraReport frReport = new DevExpress.XtraReports.UI.XtraReport();

                    frReport.LoadLayoutFromXml(stream);
                    frReport.DataSource = gridResultadoConsulta.DataSource;
                    // Builds the pages before the PrintingSystem is handed to the preview form.
                    frReport.CreateDocument();


                    frmRptPrint frmRptPrint = new frmRptPrint();
                    frmRptPrint.Text = rptView.NomeRelatorio;
                    frmRptPrint.printControlReport.PrintingSystem = frReport.PrintingSystem;
                    frmRptPrint.ShowDialog();

                    // The report is disposed only after the modal preview returns.
                    frReport.Dispose();

                    // Callers pass true to close this form once the preview is closed.
                    if (Fechar)
                        this.Close();

                }
                else
                {
                    Message.Show("Não há dados para Imprimir !!!", TipoMensagem.Erro);
                }

            }
            catch (Exception ex)
            {
                Message.Show("Erro rotina btnImprimir_Click " + ex.Message + " !!!", TipoMensagem.Erro);
            }
        }

        private void btnExportarExcel_Click(object sender, EventArgs e)
        {
            try
            {

                SaveFileDialog sfdFile = new SaveFileDialog();

                sfdFile.Filter = "Arquivo Excel 2007/2010 (*.xlsx)|*.xlsx|Arquivo Excel 97/2003 (*.xls*)|*.xls*";
                sfdFile.CheckPathExists = true;
                sfdFile.AddExtension = true;

                if (sfdFile.ShowDialog() == DialogResult.OK)
                {
                    if (sfdFile.FileName != String.Empty)
                    {
                        this.Cursor = Cursors.WaitCursor;
                        btnExportarExcel.Enabled = false;
                        String Arquivo = sfdFile.FileName;
                        // The first cell of the selected report row is passed first, followed by
                        // the file path, the result's column names and the result table.
                        _Excel.ExportarExcell(
                               Convert.ToString(gridRelatorio.CurrentRow.Cells[0].Value)
                             , Arquivo
                             , _Excel.RetornaColunasDataTable(((DataTable)gridResultadoConsulta.DataSource)).ToArray(),
                             ((DataTable)gridResultadoConsulta.DataSource)
                             , true);

                        Message.Show("Arquivo Exportado com Sucesso !!!", TipoMensagem.Information);

                        // A return value of 2 is taken as the user agreeing to open the file.
                        if (Message.Show("Confirma abrir o Arquivo ???", TipoMensagem.Question, Mensagem.Question) == 2)
                        {
                            System.Diagnostics.Process.Start(Arquivo);
                        }
                        // Cursor and button are restored here on success and in the catch on
                        // failure; a cancelled dialog never changes them.
                        this.Cursor = Cursors.Default;
                        btnExportarExcel.Enabled = true;
                    }
                }
            }
            catch (Exception ex)
            {
                this.Cursor = Cursors.Default;
                btnExportarExcel.Enabled = true;
                Message.Show("Erro rotina btnExportarExcel_Click " + ex.Message + " !!!", TipoMensagem.Erro);
            }
        }

        public void gridRelatorio_CurrentCellChanged(object sender, EventArgs e)
        {
            try
            {
                // Skips the rebuild when the list is empty or the current row is not bound to a
                // data item.
                if (gridRelatorio.RecordCount > 0 && gridRelatorio.CurrentRow.DataRow != null)
                {
                    EvveTia.Classes.Report.ReportView rptView = gridRelatorio.CurrentRow.DataRow as EvveTia.Classes.Report.ReportView;

                    Parametros.GerarParametroGrid(rptView.XmlParametros, gridParametrosView);

                    // The filter button shows only for reports that have a non-empty SqlBase.
                    BtnAltFiltro.Visible = !String.IsNullOrEmpty(rptView.SqlBase);
                    
                    this.Refresh();
                }
            }
            catch (Exception ex)
            {
                Message.Show("Erro rotina cmbRptView_EditValueChanged " + ex.Message + " !!!", TipoMensagem.Erro);
            }
        }

        /// <summary>
        /// Same parameter rebuild as the row-change handler, but without the filter button update
        /// or the try/catch, so exceptions reach the caller.
        /// </summary>
        public void GerarParametros()
        {
            if (gridRelatorio.RecordCount > 0 && gridRelatorio.CurrentRow.DataRow != null)
            {
                EvveTia.Classes.Report.ReportView rptView = gridRelatorio.CurrentRow.DataRow as EvveTia.Classes.Report.ReportView;

                Parametros.GerarParametroGrid(rptView.XmlParametros, gridParametrosView);

            }

        }

        private void BtnAltFiltro_Click(object sender, EventArgs e)
        {
            if (gridRelatorio.RecordCount > 0 && gridRelatorio.CurrentRow.DataRow != null)
            {
                EvveTia.Classes.Report.ReportView rptView = gridRelatorio.CurrentRow.DataRow as EvveTia.Classes.Report.ReportView;
                // Opens FrmReportFacil for the selected definition without blocking, under this
                // form's MDI parent.
                EvveTia.Forms.Report.FrmReportFacil frm = new EvveTia.Forms.Report.FrmReportFacil(rptView);
                frm.MdiParent = this.MdiParent;
                frm.Show();
            }
        }

    }
}
