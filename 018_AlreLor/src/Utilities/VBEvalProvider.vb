' Compiles Visual Basic source at runtime with the CodeDom VB compiler and runs it in memory,
' returning whatever the compiled method returns. Each instance builds its compiler parameters
' once. These hold a fixed list of framework libraries, the non-dynamic assemblies loaded in the
' current domain, DLLs found beside the entry, calling and executing assemblies, and DLLs in an
' ExternalReferences folder. Eval either wraps a snippet in a generated class and function or
' compiles the given text unchanged. It then creates AlreLor.ScriptingServices.EvalRunTime and
' calls its EvaluateIt method by reflection. Compile errors are kept in CompilerErrors, with line
' numbers shifted back to the snippet.
Imports System.CodeDom.Compiler
Imports System.IO
Imports System.Reflection
Imports AlreLor.CommonServiceProviders
Imports AlreLor.TextUtils

Namespace Utilities
Public Class VBEvalProvider
    Public Property CompilerParameters As CompilerParameters = Nothing
    Public Shared Function GetDefaultCompilerParameters() As CompilerParameters
        Dim cp As New CompilerParameters()
        AddRefferenceAssemly(cp, "System.dll")
        AddRefferenceAssemly(cp, "System.Xml.dll")
        AddRefferenceAssemly(cp, "System.Data.dll")
        AddRefferenceAssemly(cp, "System.Core.dll")
        AddRefferenceAssemly(cp, "System.Windows.Forms.dll")
        AddRefferenceAssemly(cp, "Microsoft.VisualBasic.dll")
        AddRefferenceAssemly(cp, "System.ServiceModel.dll")
        AddRefferenceAssemly(cp, "System.Data.Linq.dll")


        'reference all the assemblies of the current domain
        Dim assemblies As Assembly()
        Try
            assemblies = AppDomain.CurrentDomain.GetAssemblies()
            For Each domainAssembly As Assembly In assemblies
                Try
                    If Not domainAssembly.IsDynamic Then
                        Dim location As String = ""
                        ' Assemblies from the global assembly cache are referenced by their simple
                        ' file name instead of their location.
                        If domainAssembly.GlobalAssemblyCache Then
                            location = domainAssembly.GetName().Name & ".dll"
                        Else
                            location = domainAssembly.Location
                        End If
                        AddRefferenceAssemly(cp, location)
                    End If
                Catch ex As Exception
                    Logger.Warning($"Error adding the assembly '{domainAssembly.FullName}' to compile references", ex)
                End Try
            Next
        Catch ex As Exception
            Logger.Warning("Error adding reference assemblies to compiler", ex)
        End Try

        ' GetEntryAssembly can return Nothing, for example under an unmanaged host, so null
        ' entries are skipped.
        For Each asm As Assembly In New Assembly() {Assembly.GetEntryAssembly(), Assembly.GetCallingAssembly(), Assembly.GetExecutingAssembly()}
            If asm Is Nothing Then Continue For
            ' This location is added directly without passing through the duplicate check in
            ' AddRefferenceAssemly. Every DLL in the same folder and its subfolders is then
            ' considered.
            cp.ReferencedAssemblies.Add(asm.Location)
            Try
                Dim asmPath As String = System.IO.Path.GetDirectoryName(asm.Location)
                AddExternalAssembliesFromTheFolder(cp, asmPath)
            Catch ex As Exception
                Logger.Warning("Error adding reference assemblies to compiler", ex)
            End Try
        Next

        Try
            ' The null-conditional keeps a missing entry assembly from throwing, and the
            ' blank-path check below then skips the ExternalReferences scan.
            Dim asmPath As String = System.IO.Path.GetDirectoryName(Assembly.GetEntryAssembly()?.Location)
            If Not String.IsNullOrWhiteSpace(asmPath) Then
                asmPath = Path.Combine(asmPath, "ExternalReferences")
                AddExternalAssembliesFromTheFolder(cp, asmPath)
            End If
        Catch ex As Exception
            Logger.Warning("Error adding reference assemblies to compiler", ex)
        End Try

        ' The output is a library kept in memory, so results.CompiledAssembly is loaded into the
        ' current domain and no output path is needed.
        cp.CompilerOptions = "/t:library"
        cp.GenerateInMemory = True
        Return cp
    End Function

    Public Shared Sub AddExternalAssembliesFromTheFolder(cParmas As CompilerParameters, folder As String)
        If String.IsNullOrWhiteSpace(folder) Then Return
        If Not Directory.Exists(folder) Then Return
        ' The search covers subfolders. A failing file is logged and skipped, but the exception is
        ' rethrown when a debugger is attached.
        For Each fileName As String In Directory.GetFiles(folder, "*.dll", SearchOption.AllDirectories)
            Try
                AddRefferenceAssemly(cParmas, fileName)
            Catch ex As Exception
                Logger.Warning($"Error adding the assembly '{fileName}' to compile references", ex)
                If Debugger.IsAttached Then Throw
            End Try
        Next
    End Sub

    ''' <summary>
    ''' References are deduplicated by file name without regard to case, so "C:\libs\System.dll" is
    ''' skipped when "System.dll" is already listed. Paths not ending in .dll are ignored.
    ''' </summary>
    Public Shared Sub AddRefferenceAssemly(cParmas As CompilerParameters, assemblyPath As String)
        If String.IsNullOrWhiteSpace(assemblyPath) Then Return
        Dim assemblyFileName = Path.GetFileName(assemblyPath).Trim().ToLower()
        If Not assemblyFileName.EndsWith(".dll") Then Return
        For i As Integer = 0 To cParmas.ReferencedAssemblies.Count - 1
            Dim asmStr = Path.GetFileName(cParmas.ReferencedAssemblies(i)).Trim().ToLower()
            If asmStr = assemblyFileName Then Return
        Next
        Try
            ' Rooted paths are test-loaded first. If loading throws, the reference is not added
            ' and the exception is swallowed. Relative names are added without loading.
            If System.IO.Path.IsPathRooted(assemblyPath) Then
                Dim t As Assembly = Assembly.LoadFile(assemblyPath)
            End If
            cParmas.ReferencedAssemblies.Add(assemblyPath)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' These namespaces are emitted only when a snippet is wrapped, not in full-code mode.
    ''' </summary>
    Public Property [Imports] As List(Of String) = New List(Of String)({"System", "System.Xml", "System.Data", "System.Linq", "System.Data.Linq", "Microsoft.VisualBasic", "Microsoft.VisualBasic.Interaction", "AlreLor"})

    Private m_oCompilerErrors As New CompilerErrorCollection()
    Private m_ProvideFullCode As Boolean = False
    ''' <summary>
    ''' Every instance rescans the domain and the folders, so construction cost grows with the
    ''' number of loaded assemblies and files.
    ''' </summary>
    Public Sub New()
        m_oCompilerErrors = New CompilerErrorCollection()
        CompilerParameters = VBEvalProvider.GetDefaultCompilerParameters()
    End Sub
    ''' <summary>
    ''' With ProvideFullCode set, the source must itself declare
    ''' AlreLor.ScriptingServices.EvalRunTime with a public EvaluateIt method.
    ''' </summary>
    Public Sub New(ProvideFullCode As Boolean)
        Me.New()
        m_ProvideFullCode = ProvideFullCode
    End Sub
    Public Property CompilerErrors() As CompilerErrorCollection
        Get
            Return Me.m_oCompilerErrors
        End Get
        Set(ByVal Value As CompilerErrorCollection)
            Me.m_oCompilerErrors = Value
        End Set
    End Property

    Public Function Eval(vbCode As String, ParamArray parameters As Object()) As Object
        vbCode = TextHelpers.ProcessImportText(vbCode, "'")
        Me.m_oCompilerErrors.Clear()
        Dim vbOptions As New Dictionary(Of String, String)
        vbOptions.Add("CompilerVersion", "v4.0")
        Dim provider As New VBCodeProvider(vbOptions)
        Dim results As CompilerResults

        Dim compiledAssembly As Assembly
        Dim evaluator As Object = Nothing
        Dim returnValue As Object = Nothing

        Dim scriptCode As New System.Text.StringBuilder("")

        Dim lineNumOffset As Integer = 0


        If Not m_ProvideFullCode Then
            For Each fName In [Imports]
                scriptCode.Append("Imports " & fName & vbCrLf)
            Next
            scriptCode.Append("Namespace AlreLor.ScriptingServices" & vbCrLf)
            scriptCode.Append("Class EvalRunTime " & vbCrLf)
            ' The generated function takes one String named parameters. The ParamArray passed to
            ' Invoke must therefore hold exactly one argument that fits String.
            scriptCode.Append("Public Function EvaluateIt(parameters as String) As Object " & vbCrLf)

            lineNumOffset = scriptCode.ToString.Split(Chr(13)).Length - 1
            scriptCode.Append(vbCode & vbCrLf)
            scriptCode.Append("End Function " & vbCrLf)
            scriptCode.Append("End Class " & vbCrLf)
            scriptCode.Append("End Namespace" & vbCrLf)
            Logger.Debug("Running the following .Net script:" & vbCrLf & scriptCode.ToString(), Nothing)
        Else
            scriptCode.Append(vbCode)
        End If

        results = provider.CompileAssemblyFromSource(CompilerParameters, scriptCode.ToString)

        If (results.Errors.HasErrors) Then
            ' The compiler's collection replaces the stored one, and the method then returns
            ' Nothing. In full-code mode the offset is 0, so the lines stay unchanged.
            Me.m_oCompilerErrors = results.Errors
            For Each ce As CompilerError In CompilerErrors
                ce.Line -= lineNumOffset
            Next

        Else

            compiledAssembly = results.CompiledAssembly
            ' CreateInstance returns Nothing when the type is absent, which happens only with full
            ' code that omits it. A synthetic error is recorded in that case.
            evaluator = compiledAssembly.CreateInstance("AlreLor.ScriptingServices.EvalRunTime")
            If evaluator Is Nothing Then
                Me.m_oCompilerErrors.Add(New CompilerError("", 0, 0, "", "Type 'AlreLor.ScriptingServices.EvalRunTime' was not found in the compiled code."))
                Return Nothing
            End If
            Dim evaluatorType As Type = evaluator.GetType()
            Dim mi As MethodInfo = evaluatorType.GetMethod("EvaluateIt")


            ' Exceptions raised inside the script surface wrapped in a TargetInvocationException.
            returnValue = mi.Invoke(evaluator, parameters)

            Return returnValue

        End If

        Return returnValue
    End Function

End Class
End Namespace
