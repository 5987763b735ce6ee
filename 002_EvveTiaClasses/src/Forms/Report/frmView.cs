/*
 * Runs a report query from criteria typed into the left card-view grid and shows the returned rows
 * in the right grid. The Consultar button commits grid edits, passes the parameter table and the
 * grid's Tag string to ReportView.DataTableDinamico, and binds the result. Double-clicking a
 * result row closes the form. Each handler shows errors as a message instead of letting them
 * propagate.
 */
using System;
using System.Windows.Forms;
using Janus.Windows.GridEX;
using EvveTia.Classes.Report;
using static EvveTia.Geral;
using System.Data;
using Message = EvveTia.Geral.Message;

namespace EvveTia.Classes.Forms.Report
{
    public partial class frmView : DevComponents.DotNetBar.OfficeForm
    {
        public frmView()
        {
            InitializeComponent();
        }

        private void btnConsultarRptView_Click(object sender, EventArgs e)
        {
            try
            {
                // Commits the cell being edited so its value reaches the DataTable before it is
                // read.
                gridParametrosView.UpdateData();
                gridParametrosView.Refetch();
                DataTable dtParametros =  (DataTable)gridParametrosView.DataSource;

                if (gridParametrosView.RecordCount > 0)
                {
                    // The query runs only when ValidarParametroGrid returns false; otherwise the
                    // result grid keeps its previous data.
                    if (!Parametros.ValidarParametroGrid(dtParametros))
                    {
                        gridResultadoConsulta.DataSource = ReportView.DataTableDinamico(gridParametrosView.Tag.ToString(), dtParametros);
                    }
                }
                else
                {
                    // With no parameter rows, null is passed instead of an empty table.
                    gridResultadoConsulta.DataSource = ReportView.DataTableDinamico(gridParametrosView.Tag.ToString(), null);
                }

                // Rebuilds the result grid's columns from the table now bound, so they follow its
                // schema.
                gridResultadoConsulta.RetrieveStructure();
            }
            catch (Exception Ex)
            {
                Message.Show("Erro rotina btnConsultarRptView_Click " + Ex.Message + " !!!",
                              TipoMensagem.Erro);
            }
            
        }

        private void gridResultadoConsulta_RowDoubleClick(object sender, RowActionEventArgs e)
        {
            try
            {
                this.Close();
            }
            catch (Exception Ex)
            {
                Message.Show("Erro rotina gridResultadoConsulta_RowDoubleClick " + Ex.Message + " !!!",
                              TipoMensagem.Erro);
            }
            
        }

        private void frmView_Load(object sender, EventArgs e)
        {
            try
            {
                this.ActiveControl = gridParametrosView;
                // Focus starts in the first criteria column.
                gridParametrosView.Col = 0;
            }
            catch (Exception Ex)
            {
                Message.Show("Erro rotina frmView_Load " + Ex.Message + " !!!",
                              TipoMensagem.Erro);
            }
            
        }
    }
}
