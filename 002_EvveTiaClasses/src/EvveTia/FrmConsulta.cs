/*
 * Shows the object placed in DataSource in a read-only, filterable grid and hands back the rows
 * the user checked. Load builds text columns from a DataTable's column names, binds the source and
 * sizes the columns. Enter closes the form, and closing copies the checked rows into
 * RowsSelecionadas, so DataSource must be set before the form is shown and the result read after
 * it closes. F2 opens a form from an external assembly, prefilled with the current row's ChaveNfe.
 */
using EvveTia.Classes.Config;
using Janus.Windows.GridEX;
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

namespace EvveTia
{
    public partial class FrmCons : DevExpress.XtraEditors.XtraForm
    {
        public GridEXRow[] RowsSelecionadas;
        public object DataSource
        {
            get;
            set;
        }
        public GridEX Grid
        {
            get
            {
                return dgConsulta;
            }
        }

        /// <summary>
        /// Cria Consulta.
        /// </summary>
        public FrmCons()
        {
            InitializeComponent();
        }

        public List<string> RetornaColunasDataTable(DataTable Datr)
        {
            List<string> Colunas = new List<string>();

            for (int i = 0; i < Datr.Columns.Count; i++)
            {
                Colunas.Add(Datr.Columns[i].ColumnName);
            }
            return Colunas;
        }
        /// <summary>
        /// Evento Load do Formulario FrmConsulta.
        /// </summary>
        private void FrmCons_Load(object sender, EventArgs e)
        {

            // Lets the form see keys before the focused grid does, so the F2 handler in
            // FrmCons_KeyUp still fires while the grid has focus.
            KeyPreview = true;
            

            List<string> Colunas = new List<string>();
            // Any other kind of source leaves the list empty, so no columns are created here for
            // it.
            if(DataSource is DataTable)
            {
                Colunas = RetornaColunasDataTable((DataTable)DataSource);
            }
            CriarColunas(Colunas);
            // Binding comes after CriarColunas, and AutoSizeColumns runs last so the widths fit
            // the rows just loaded.
            dgConsulta.DataSource = DataSource;
            dgConsulta.AutoSizeColumns(dgConsulta.Tables[0]);
        }


        void CriarColunas(List<string> Colunas)
        {
            for (int i = 0; i < Colunas.Count; i++)
            {
                var NovaCol = new GridEXColumn(Colunas[i],ColumnType.Text);
                dgConsulta.Tables[0].Columns.Add(NovaCol);
            }
            
        }


        private void FrmCons_FormClosing(object sender, FormClosingEventArgs e)
        {

            RowsSelecionadas = dgConsulta.GetCheckedRows();
        }

        private void dgConsulta_KeyPress(object sender, KeyPressEventArgs e)
        {
            // Key code 13 is Enter.
            if (Convert.ToInt32(e.KeyChar) == (char)13)
                Close();
        }

        private void dgConsulta_FormattingRow(object sender, RowLoadEventArgs e)
        {

        }


        private void FrmCons_KeyUp(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.F2)
            {
                #region Chama NFe
                // The path is built from the current working directory, not necessarily the
                // executable's folder; if the file is missing, F2 does nothing.
                string strcaminho = Environment.CurrentDirectory + "\\Autorizador.exe";

                if (File.Exists(strcaminho))
                {
                    // The assembly is loaded into a separate AppDomain that is unloaded once the
                    // dialog closes; the form type is looked up by full name and built with the
                    // single constructor argument true.
                    var vParametro = new object[] { true };

                    // cria o apooldomain
                    
                    AppDomain objAppDomain = AppDomain.CreateDomain("Temp");

                    // move o assembly para dentro do apooldomain
                    Assembly objAssembly = objAppDomain.Load(AssemblyName.GetAssemblyName(strcaminho));
                    
                    //seleciona o form dentro do assembly
                    var type = objAssembly.GetType("Balcao.Notas.frmPedidoEntradaNF");

                    // instacia do form
                    var frm = (DevExpress.XtraEditors.XtraForm)Activator.CreateInstance(type, vParametro);
                    frm.MinimizeBox = false;
                    frm.MaximizeBox = false;
                    frm.StartPosition = FormStartPosition.CenterScreen;
                    EventInfo eventInfo = frm.GetType().GetEvent("Load");
                    // Builds a delegate to the form's frmEntradaPedido_Load method by name and
                    // detaches it from Load, so that method does not run when the dialog opens.
                    Delegate eventDelegate = Delegate.CreateDelegate(typeof(EventHandler), frm, "frmEntradaPedido_Load");
                    eventInfo.RemoveEventHandler(frm, eventDelegate);
                    var txtChave = (DevExpress.XtraEditors.TextEdit)frm.Controls.Find("txtChaveNFe", true).FirstOrDefault();
                    var leituraChaveNFe =  frm.GetType().GetMethod("LeituraChaveNFe", BindingFlags.Public | BindingFlags.Instance);
                  
                    frm.Load += (obj,eve) => {
                        // With no current row, or when the ChaveNfe cell holds something other
                        // than a string (for example a database null), the form opens with the key
                        // field left untouched.
                        if (dgConsulta.CurrentRow == null || !(dgConsulta.CurrentRow.Cells["ChaveNfe"].Value is string))
                            return;
                        txtChave.Text = (string)dgConsulta.CurrentRow.Cells["ChaveNfe"].Value;
                        leituraChaveNFe.Invoke(frm, null);
                    };
                    // chama o form
                    frm.ShowDialog();
                    //fecha o apoolDomain e limpa o assembly da memoria
                    AppDomain.Unload(objAppDomain);
                }
                #endregion
            }
        }
    }
}
