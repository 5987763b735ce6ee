using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Windows.Forms;
using EvveTia;
using EvveTia.Classes.Forms.Report;
using EvveTia.Forms;
using EvveTia.Forms.CAIXA;
using EvveTia.Reports;
using Janus.Windows.GridEX;
using Xunit;

namespace EvveTia.Tests
{
    /// <summary>002's screens open under Xvfb with their grids bound; each is closed by the test.</summary>
    [Collection("Other")]
    public class OtherTelasTests
    {
        public class Tarefa
        {
            public bool Feito;
            public void Rodar() => Feito = true;
        }

        private static DataTable Tabela()
        {
            var t = new DataTable();
            t.Columns.Add("Codigo", typeof(int));
            t.Columns.Add("Nome", typeof(string));
            t.Rows.Add(1, "Ana");
            t.Rows.Add(2, "Rui");
            return t;
        }

        private static GridEX Grade(Form f) => Todos(f).OfType<GridEX>().First();

        private static IEnumerable<Control> Todos(Control c) =>
            c.Controls.Cast<Control>().SelectMany(x => new[] { x }.Concat(Todos(x)));

        /// <summary>
        /// Shows f and pumps messages (300 ms, or up to 10 s until pronto holds), answering every
        /// modal message with Cancel; returns the messages' texts and the names of the errors the
        /// screen's events raised.
        /// </summary>
        private static List<string> Abrir(Form f, Func<List<string>, bool> pronto = null)
        {
            var mensagens = new List<string>();
            var timer = new Timer { Interval = 50 };
            timer.Tick += (s, e) =>
            {
                foreach (var m in Application.OpenForms.Cast<Form>().Where(x => x.Modal).ToList())
                {
                    mensagens.Add(string.Join(" ", Todos(m).Select(c => c.Text)));
                    m.DialogResult = DialogResult.Cancel;
                }
            };
            System.Threading.ThreadExceptionEventHandler erro = (s, e) => mensagens.Add(e.Exception.GetType().Name);
            Application.ThreadException += erro;
            timer.Start();
            try
            {
                f.Show();
                var fim = DateTime.Now.AddMilliseconds(pronto == null ? 300 : 10000);
                do { Application.DoEvents(); System.Threading.Thread.Sleep(10); }
                while (DateTime.Now < fim && !(pronto?.Invoke(mensagens) ?? false));
            }
            finally { timer.Stop(); timer.Dispose(); Application.ThreadException -= erro; }
            return mensagens;
        }

        [Fact]
        public void As_telas_abrem_com_as_grades_ligadas_aos_dados()
        {
            Classes.AcessoDados.DAL.StringConnection = OtherDadosTests.SemServidor;

            var cons = new FrmCons { DataSource = Tabela() };
            Abrir(cons);
            Assert.Equal(2, cons.Grid.RecordCount);
            cons.Close();

            var fil = new FrmFilProd();
            Abrir(fil);
            Assert.Equal(12, Grade(fil).RecordCount);
            fil.Close();

            var origem = new GridEX { BindingContext = new BindingContext(), DataSource = Tabela() };
            origem.RetrieveStructure();
            var formula = new FrmFormulaGDX { Grid = origem };
            Abrir(formula);
            Assert.Equal(2, Todos(formula).OfType<ListBox>().First().Items.Count);
            formula.Close();

            var designer = new frmRptViewDesigner();
            Abrir(designer);
            Assert.IsType<DataTable>(Grade(designer).DataSource);
            designer.Close();

            var view = new frmView();
            view.gridParametrosView.DataSource = Tabela();
            Abrir(view);
            Assert.Equal(2, view.gridParametrosView.RecordCount);
            view.Close();

            var input = new FrmInput();
            input.SetarMensagem("Informe o código");
            Abrir(input);
            Assert.Contains("Informe o código", Todos(input).Select(c => c.Text));
            input.Close();

            // The progress box runs the method by name on its own thread and closes itself when done.
            var tarefa = new Tarefa();
            var prog = new FrmMensProg(tarefa, "Rodar");
            Abrir(prog, m => prog.IsDisposed || !prog.Visible);
            Assert.True(tarefa.Feito);
            Assert.False(prog.Visible);

            // Screens that read the database first end at the connection: the search box reports it.
            var pesq = new frmPesqProduto();
            var avisos = Abrir(pesq, m => m.Count > 0);
            Assert.Contains(avisos, a => a.Contains("frmPesqProduto_Load"));
            pesq.Close();

            var entregas = new FrmEntregas();
            // The delivery screen asks for its permission row on Load; Mono hands the error to ThreadException.
            Assert.Equal(new[] { "SqlException" }, Abrir(entregas, m => m.Count > 0));
            entregas.Close();

            Assert.Throws<SqlException>(() => new frmViewReport());
            Assert.Throws<SqlException>(() => new FrmRecargaCelular());

            var nfe = new rptNFe { DataSource = Tabela() };
            nfe.CreateDocument();
            Assert.NotEmpty(nfe.Bands);
        }
    }
}
