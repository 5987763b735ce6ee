''' <summary>A C# plug-in compiles with the default reference assemblies under Mono's compiler.</summary>
Public Class CustomPluginDefaultsTests

    <Fact>
    Public Sub CSharpPluginCompilesWithTheDefaultAssemblies()
        AlreLor.CommonServiceProviders.Logger = New AlreLor.Services.Logging.NullLogger()
        Dim file = Path.Combine(Path.GetTempPath(), "lplplugin_" & Guid.NewGuid().ToString("N") & ".cs")
        IO.File.WriteAllText(file, "string[] parts; int n;" & vbLf &
            "public void OpenInput(string from) { parts = from.Split(';'); n = 0; }" & vbLf &
            "public int GetFieldCount() { return 1; }" & vbLf &
            "public string GetFieldName(int i) { return ""Part""; }" & vbLf &
            "public int GetFieldType(int i) { return 3; }" & vbLf &
            "public bool ReadRecord() { return ++n <= parts.Length; }" & vbLf &
            "public object GetValue(int i) { return parts[n - 1]; }" & vbLf &
            "public void CloseInput(bool abort) { }")
        ' The default imports also name the program's own namespace, found only when the program is the entry assembly.
        Dim plugin As New CustomDotNetPlugin() With {.SourceCodeFile = file, .Imports = {"System", "System.Xml", "System.Data", "System.Linq", "System.Data.Linq"}}
        Try
            plugin.OpenInput("ab;cde")
            Assert.True(plugin.ReadRecord())
            Assert.True(plugin.ReadRecord())
            Assert.Equal("cde", plugin.GetValue(0))
            plugin.CloseInput(False)
        Finally
            IO.File.Delete(file)
        End Try
    End Sub
End Class
