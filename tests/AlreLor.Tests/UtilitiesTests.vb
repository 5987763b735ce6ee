Imports System.CodeDom.Compiler
Imports System.ComponentModel
Imports AlreLor.Serialization
Imports AlreLor.Utilities
Imports YAXLib

Public Class Sample
    Public Property Name As String
    Public Property Count As Integer
    Public Property Enabled As Boolean
    Public Property Tags As New List(Of String)
    <YAXCustomSerializer(GetType(YAXLibEncrypted))>
    Public Property Password As String
    <YAXDontSerialize>
    Public Property Scratch As String
End Class

Public Class Priced
    Public Property Price As Decimal
    Public Property Word As String
End Class

Public Class UtilitiesTests
    Public Sub New()
        EnsureServices()
    End Sub

    <Fact>
    Public Sub SerializationRoundTripsObject()
        Dim xml = SerializationHelpers.DumpObject(New Sample With {.Name = "a<b", .Count = 7, .Tags = New List(Of String) From {"x", "y"}, .Password = "pw1", .Scratch = "tmp"})
        Dim back = CType(SerializationHelpers.CreateObject(GetType(Sample), xml), Sample)
        Assert.Equal("a<b", back.Name)
        Assert.Equal(7, back.Count)
        Assert.Equal({"x", "y"}, back.Tags)
        Assert.Equal("pw1", back.Password)
        Assert.Null(back.Scratch)
        Assert.DoesNotContain("pw1", xml)
    End Sub

    <Fact>
    Public Sub ObjectIsSetFromCommandLineString()
        Dim obj As Object = New Sample()
        SerializationHelpers.SetObjectFromCmdLineString(obj, "-Name:""two words"" -Count:5 -Enabled:ON")
        Assert.Equal("two words", CType(obj, Sample).Name)
        Assert.Equal(5, CType(obj, Sample).Count)
        Assert.True(CType(obj, Sample).Enabled)
    End Sub

    <Fact>
    Public Sub CommandLineFromObjectIsReadBack()
        Dim cmd = SerializationHelpers.GetCommandLineParametersFromObject(New Priced With {.Price = 2.5D, .Word = "true"})
        Dim obj As Object = New Priced()
        SerializationHelpers.SetObjectFromCmdLineString(obj, cmd)
        Assert.Equal(2.5D, CType(obj, Priced).Price)
        Assert.Equal("true", CType(obj, Priced).Word)
    End Sub

    <Fact>
    Public Sub VBEvalProviderEvaluatesVbExpression()
        Dim eval As New VBEvalProvider()
        Dim result = eval.Eval("Return 6 * 7", New Object() {""})
        Assert.Empty(eval.CompilerErrors)
        Assert.Equal(42, result)
    End Sub

    <Fact>
    Public Sub VBEvalProviderReferencesLoadedGacAssemblies()
        ' System.Numerics comes from the GAC and is loaded once a type of it is used.
        Assert.NotNull(GetType(Numerics.BigInteger).Assembly)
        Dim eval As New VBEvalProvider()
        Dim result = eval.Eval("Return New System.Numerics.BigInteger(6 * 7).ToString()", New Object() {""})
        Assert.Empty(eval.CompilerErrors)
        Assert.Equal("42", result)
    End Sub

    <Fact>
    Public Sub VBEvalProviderReportsCompileErrors()
        Dim eval As New VBEvalProvider()
        Assert.Null(eval.Eval("Return NoSuchThing(", New Object() {""}))
        Assert.NotEmpty(eval.CompilerErrors)
    End Sub

    <Fact>
    Public Sub CSharpCompilesWithDefaultParameters()
        Dim results = New Microsoft.CSharp.CSharpCodeProvider().CompileAssemblyFromSource(VBEvalProvider.GetDefaultCompilerParameters(), "public class E { public object Run() { return new AlreLor.RunningApplication.CommandLineArguments(""-n:42"")[""n""]; } }")
        Assert.False(results.Errors.HasErrors)
        Dim e = results.CompiledAssembly.CreateInstance("E")
        Assert.Equal("42", e.GetType().GetMethod("Run").Invoke(e, Nothing))
    End Sub
End Class
