/*
 * Drives MeldeVo's entry point and Report.GenerateReport. The Program type is reached by name,
 * along with its non-public static Main and its static fields parametro1 to parametro30. Layout
 * writes a minimal .repx file to the temp folder, naming the report parameters in order. RunMain
 * runs Main on its own STA thread with a timer that captures the first open form and closes it, so
 * the thread can finish. The parametro fields are static and outlive each test, so ClearParametros
 * resets them where a test reads them back.
 */
using System;
using System.IO;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using MeldeVo;
using Xunit;

public class MeldeVoTests
{
    static readonly Type Program = typeof(Report).Assembly.GetType("MeldeVo.Program");

    static string Parametro(int n) => (string)Program.GetField("parametro" + n).GetValue(null);

    static void ClearParametros()
    {
        // Resets all thirty fields to "", so values left by earlier Main calls do not leak into
        // the assertions.
        for (int n = 1; n <= 30; n++) Program.GetField("parametro" + n).SetValue(null, "");
    }

    // A layout with the given parameter names, in the .repx XML form.
    static string Layout(params string[] names)
    {
        string path = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".repx");
        string items = "";
        // Items are numbered from 1; for example, Layout("a","b") writes <Item1 Name="a" /><Item2
        // Name="b" />.
        for (int i = 0; i < names.Length; i++) items += "<Item" + (i + 1) + " Name=\"" + names[i] + "\" />";
        File.WriteAllText(path, "<XtraReportsLayoutSerializer><Parameters>" + items + "</Parameters></XtraReportsLayoutSerializer>");
        return path;
    }

    // Runs Main on an STA thread and closes the first window it opens.
    static Form RunMain(params string[] args)
    {
        Form shown = null;
        var thread = new Thread(() =>
        {
            // A WinForms timer fires only while this thread pumps messages. When Main opens no
            // window, the tick never runs and shown stays null. The tick stops the timer first, so
            // only one form is closed.
            var timer = new System.Windows.Forms.Timer { Interval = 300 };
            timer.Tick += (s, e) => { timer.Stop(); shown = Application.OpenForms[0]; shown.Close(); };
            timer.Start();
            Program.GetMethod("Main", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, new object[] { args });
        });
        thread.SetApartmentState(ApartmentState.STA);
        thread.Start();
        // A Main that never returns fails the test after 30 seconds instead of hanging it.
        Assert.True(thread.Join(30000));
        return shown;
    }

    [Theory]
    [InlineData("1", typeof(Form1))]
    [InlineData("2", typeof(Form2))]
    [InlineData("3", typeof(Form3))]
    public void Main_OpensFormOfCodeWithItsArgument(string code, Type form)
    {
        string layout = Layout("cliente", "data");
        // The cast to Form1 succeeds for every row only if Form2 and Form3 derive from Form1. The
        // values after the layout path fill the report parameters by position.
        var shown = (Form1)RunMain(code, layout, "42", "2024-01-01");
        Assert.IsType(form, shown);
        Assert.Equal(layout, shown.caminho);
        Assert.Equal("42", shown.report.Parameters[0].Value);
        Assert.Equal("2024-01-01", shown.report.Parameters[1].Value);
    }

    [Fact]
    public void Main_FewArgumentsKeepEarlierValues_UnknownCodeOpensNothing()
    {
        ClearParametros();
        // Code 9 opens no form, yet "a" and "b" still land in parametro1 and parametro2.
        // parametro3 keeps its cleared "".
        Assert.Null(RunMain("9", "x", "a", "b"));
        Assert.Equal("a", Parametro(1));
        Assert.Equal("b", Parametro(2));
        Assert.Equal("", Parametro(3));
    }

    [Fact]
    public void GenerateReport_FillsParametersByPositionAndExports()
    {
        string output = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".PDF");
        string codigoErro = null;
        // Three parameters receive only two values, so c is left empty. The output starts with the
        // extension in lower case, then name=value lines. Success returns " " as both message and
        // code.
        string message = new Report().GenerateReport(new[] { Layout("a", "b", "c"), output, "1", "2" }, ref codigoErro);
        Assert.Equal(" ", message);
        Assert.Equal(" ", codigoErro);
        Assert.Equal(new[] { "pdf", "a=1", "b=2", "c=" }, File.ReadAllLines(output));
    }

    [Fact]
    public void GenerateReport_UnknownExtensionWritesNothingAndIsError()
    {
        string output = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".jpg");
        string codigoErro = null;
        // The .jpg extension is not handled, so no file is written and both the message and the
        // code report an error.
        Assert.StartsWith("Erro: ", new Report().GenerateReport(new[] { Layout("a"), output }, ref codigoErro));
        Assert.StartsWith("ERRO_", codigoErro);
        Assert.False(File.Exists(output));
    }

    [Fact]
    public void GenerateReport_OneArgumentIsParameterError()
    {
        string codigoErro = null;
        // With only one argument, the code is PARAMETROS_ followed by a number.
        Assert.Equal("Erro ao ler os parâmetros enviados.", new Report().GenerateReport(new[] { "x.repx" }, ref codigoErro));
        Assert.Equal("PARAMETROS_-2146233080", codigoErro);
    }

    [Fact]
    public void GenerateReport_MissingLayoutIsError()
    {
        string codigoErro = null;
        // The layout path does not exist; the error still comes back as text rather than as an
        // exception.
        string message = new Report().GenerateReport(new[] { "/nonexistent/x.repx", "out.pdf" }, ref codigoErro);
        Assert.StartsWith("Erro: ", message);
        Assert.StartsWith("ERRO_", codigoErro);
    }
}
