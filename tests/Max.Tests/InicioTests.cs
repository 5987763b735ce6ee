/*
 * Tests the first-run window that writes InitConfig.json to the working folder, and the check for
 * another running copy of the program. Abrir shows the window and pumps messages until its binding
 * source holds an InitConfig, so fields are set only once the window has bound them. Saving writes
 * the file encrypted and closes the window. A second Abrir then reads the file back into the
 * controls.
 */
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using Max.Desktop.Forms;
using Max.Desktop.Utils;
using Xunit;

namespace Max.Tests
{
    public class InicioTests
    {
        public InicioTests() => Ambiente.Iniciar();

        private static FrmInitConfig Abrir()
        {
            var frm = new FrmInitConfig();
            frm.Show();
            // Waits up to 2 s for Load to bind an InitConfig to the binding source.
            Ambiente.Esperar(2000, () => Ambiente.Campo<BindingSource>(frm, "bindingSource1").Current is InitConfig);
            return frm;
        }

        [Fact]
        public void PrimeiraPartida_GravaInitConfigCifradoEAProximaLe()
        {
            File.Delete("InitConfig.json");
            var frm = Abrir();
            Ambiente.Campo<NumericUpDown>(frm, "numeroLojaNumericUpDown").Value = 7;
            Ambiente.Campo<NumericUpDown>(frm, "numeroTerminalNumericUpDown").Value = 2;
            Ambiente.Campo<NumericUpDown>(frm, "qtdRequisicaonumericUpDown").Value = 10;
            Ambiente.Campo<NumericUpDown>(frm, "duranteMinutosNumericUpDown").Value = 30;
            Ambiente.Campo<TextBox>(frm, "stringConexaoTextBox").Text = Ambiente.Conexao;
            // Validation pushes the controls' values into the bound InitConfig before the save
            // button reads it.
            frm.ValidateChildren();
            Ambiente.Campo<Button>(frm, "btnSalvar").PerformClick();

            // A successful save closes the window and disposes it.
            Assert.True(frm.IsDisposed);
            // The server address is absent from the file's text, so the connection string is not
            // stored in plain form.
            Assert.DoesNotContain("127.0.0.1", File.ReadAllText("InitConfig.json"));
            var lido = InitConfig.DeserializeInitConfig();
            Assert.Equal(new[] { 7, 2, 10, 30 }, new[] { lido.NumeroLoja, lido.NumeroTerminal, lido.QtdRequisicao, lido.DuranteMinutos });
            Assert.Equal(Ambiente.Conexao, lido.StringConexao);

            var proximo = Abrir();
            Assert.Equal(7, Ambiente.Campo<NumericUpDown>(proximo, "numeroLojaNumericUpDown").Value);
            Assert.Equal(Ambiente.Conexao, Ambiente.Campo<TextBox>(proximo, "stringConexaoTextBox").Text);
            proximo.Close();
        }

        [Fact]
        public void SemStringConexao_AvisaENaoGrava()
        {
            File.Delete("InitConfig.json");
            var frm = Abrir();
            // With the connection string left empty, saving must show the warning and write no
            // file.
            var modais = Ambiente.ComModais(() => Ambiente.Campo<Button>(frm, "btnSalvar").PerformClick());
            Assert.Contains(modais, m => m.Contains("Obrigatório preencher a string conexão!"));
            Assert.False(File.Exists("InitConfig.json"));
            frm.Close();
        }

        [Fact]
        public void UmaInstancia_VeOutraCopiaDoProgramaNoMono()
        {
            // The private static check on Program is reached through reflection and takes a
            // process name.
            var outra = typeof(FrmInitConfig).Assembly.GetType("Max.Desktop.Program").GetMethod("OutraInstancia", BindingFlags.Static | BindingFlags.NonPublic);
            // Only the test host is running, so no other copy is seen yet.
            Assert.False((bool)outra.Invoke(null, new object[] { "Max.exe" }));
            var pasta = Directory.CreateDirectory(Path.Combine(Ambiente.Pasta, "copia")).FullName;
            // A second copy of the program is started under mono, in an empty folder of its own.
            using (var p = Process.Start(new ProcessStartInfo("mono", typeof(FrmInitConfig).Assembly.Location) { UseShellExecute = false, WorkingDirectory = pasta }))
            {
                try
                {
                    // Gives the new process up to 3 s to appear before the final check.
                    Ambiente.Esperar(3000, () => (bool)outra.Invoke(null, new object[] { "Max.exe" }));
                    Assert.True((bool)outra.Invoke(null, new object[] { "Max.exe" }));
                }
                finally { p.Kill(); }
            }
        }
    }
}
