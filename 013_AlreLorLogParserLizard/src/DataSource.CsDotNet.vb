''' <summary>
''' Compiles C# source at run time and returns whatever its entry method gives back. The compiler
''' gets default references, the assemblies in the user's Plugins folder and the names in
''' Assemblies. In simple mode the source is wrapped as a method body inside the configured
''' namespace and class with the configured usings; otherwise the source must declare that class
''' itself. Compile errors, and warnings when TreatWarningsAsErrors is set, are raised as one
''' exception; on success the class is created by name and its method named by CalledMethod is
''' invoked.
''' </summary>
Public Class CsDotNetDataSource
    Inherits VbDotNetDataSource
    Public Sub New()
        MyBase.New()
        ' Starts outside simple mode, so by default the source must be a complete compilation
        ' unit.
        SimpleMode = False
    End Sub

    Public Overrides Function GetData(srcCode As String) As Object

        Dim provider = New Microsoft.CSharp.CSharpCodeProvider

        Dim parameters = AlreLor.Utilities.VBEvalProvider.GetDefaultCompilerParameters

        Try

            Dim dir As String = CommonServiceProviders.AppContext.UserDocsFolder
            dir = IO.Path.Combine(dir, "Plugins")
            ' A failure here is only logged and compilation goes on without the plugin references;
            ' under a debugger it is rethrown.
            AlreLor.Utilities.VBEvalProvider.AddExternalAssembliesFromTheFolder(parameters, dir)

        Catch ex As Exception
            CommonServiceProviders.Logger.Warning("Error adding reference assemblies to compiler", ex)
            If Debugger.IsAttached Then Throw
        End Try

        For Each LibAssName As String In Assemblies
            AlreLor.Utilities.VBEvalProvider.AddRefferenceAssemly(parameters, LibAssName)
        Next

        Dim CodeToinsert = New System.Text.StringBuilder("")
        Dim HeaderSize As Integer = 0

        If SimpleMode = False Then
            CodeToinsert.Append(srcCode)
        Else
            For Each Imp In [Imports]
                CodeToinsert.Append("using ")
                CodeToinsert.Append(Imp)
                CodeToinsert.AppendLine(";")
            Next
            CodeToinsert.Append("namespace ")
            CodeToinsert.AppendLine([Namespace])
            CodeToinsert.Append(" { public class ")
            CodeToinsert.AppendLine(ClassName)
            CodeToinsert.Append("{ public Object ")
            CodeToinsert.Append(CalledMethod)
            CodeToinsert.AppendLine("(){")

            HeaderSize = CodeToinsert.ToString.Split(CChar(vbCr)).Length - 1
            CodeToinsert.AppendLine(srcCode)
            CodeToinsert.AppendLine("} ")
            CodeToinsert.AppendLine("} ")
            CodeToinsert.Append("}" + vbNewLine)
        End If
        Debug.WriteLine(CodeToinsert.ToString)
        If MyAppSettings.DebugMode Then GlobalAppProperties.AppForms?.AppMainForm?.Output.AppendDebugLine(CodeToinsert.ToString)

        Dim results As System.CodeDom.Compiler.CompilerResults = provider.CompileAssemblyFromSource(parameters, CodeToinsert.ToString)

        Dim Errors As CodeDom.Compiler.CompilerErrorCollection = results.Errors
        ' Warnings stop the run, and are listed, only when TreatWarningsAsErrors is set.
        If Errors.HasErrors OrElse (Me.TreatWarningsAsErrors AndAlso Errors.Count <> 0) Then
            Dim sberror As New Text.StringBuilder("Compile Errors: " & vbNewLine)
            For Each errRec As System.CodeDom.Compiler.CompilerError In Errors
                If Me.TreatWarningsAsErrors = True OrElse errRec.IsWarning = False Then
                    ' HeaderSize stays zero outside simple mode, leaving line numbers as the
                    ' compiler gave them.
                    errRec.Line = errRec.Line - HeaderSize
                    sberror.AppendLine(String.Format("{0}: Line {1} Col {2} {3}: {4}",
                       If(errRec.IsWarning, "Warning", "ERROR"),
                       errRec.Line, errRec.Column, errRec.ErrorNumber,
                       errRec.ErrorText))
                End If
            Next
            Throw New Exception(sberror.ToString & vbNewLine & "Note: scripting engine implements older versions of C# 4.0 and Visual Basic 9.0 ")
        End If

        Dim Asmbly As System.Reflection.Assembly = results.CompiledAssembly

        Dim o As Object = Nothing
        Dim Ret As Object = Nothing
        ' Namespace and ClassName must name a public type in the compiled source; in simple mode
        ' the wrapper declares it.
        o = Asmbly.CreateInstance(Me.Namespace + "." + Me.ClassName)
        If o Is Nothing Then
            Throw New NullReferenceException("Error executing DotNet script code - can't create instance of type: " + [Namespace] + "." + ClassName)
        End If
        Dim mi As System.Reflection.MethodInfo
        Dim t As Type = o.GetType()
        mi = t.GetMethod(Me.CalledMethod)
        ' Invoked with no arguments, so the method must take none; its return value is passed back
        ' unchanged.
        Ret = mi.Invoke(o, Nothing)
        Return Ret
    End Function

End Class
