' Compiles a C# or VB source file at run time into an in-memory object and passes each
' ILogParserInputContext call on to the method of the same name on that object, through
' reflection. ResetInstance replaces a Lazy that runs Compile on first use. Compile also fills the
' seven MethodInfo fields that the passing-on methods invoke. Changing SourceCodeFile resets the
' Lazy, and in debug mode so does each OpenInput, so every run recompiles and starts from the
' script's default property values. In simple mode the user's code is wrapped in a generated
' namespace and class, and reported error lines are shifted back by the length of that header.
Option Compare Text
Imports AlreLor.Services.RunningApplication

Public Class CustomDotNetPlugin
    Implements ILogParserInputContext
    ''' <summary>
    ''' An empty or whitespace path makes Compile return Nothing, so the Lazy holds Nothing instead
    ''' of a plugin object.
    ''' </summary>
    Private m_SourceCodeFile As String = ""
    <ComponentModel.Category("1. Plugin settings")>
    <ComponentModel.Description("Plugin source code file path.")>
    <ComponentModel.Editor("AlreLor.WinForms.PropertyGrid.PropertyHelper_SelectFile, AlreLor.WinForms", GetType(System.Drawing.Design.UITypeEditor))>
    Public Property SourceCodeFile As String
        Get
            Return m_SourceCodeFile
        End Get
        Set(value As String)
            ' Option Compare Text makes this <> case-insensitive, so "Parser.vb" to "PARSER.VB"
            ' keeps the compiled instance. The reset can come before the assignment because the
            ' Lazy factory reads m_SourceCodeFile only when Value is first read.
            If m_SourceCodeFile <> value Then ResetInstance()
            m_SourceCodeFile = value
        End Set
    End Property

    ''' <summary>
    ''' Set by the constructor through ResetInstance, so it is not Nothing once construction
    ''' finishes.
    ''' </summary>
    Private m_InstanceProperties As Lazy(Of Object) = Nothing
    Public Sub ResetInstance()
        ' With the default Lazy mode, an exception from the factory is cached: every later read of
        ' Value rethrows it until ResetInstance builds a new Lazy.
        m_InstanceProperties = New Lazy(Of Object)(
            Function()
                Try
                    Return Compile()
                Catch ex As Exception
                    ' The message box opens on whichever thread first reads Value, before the
                    ' exception reaches the caller.
                    MsgBox("ERROR COMPILING CUSTOM PLUGIN: " + vbCrLf + ex.Message)
                    Throw ex
                End Try
            End Function)
    End Sub

    <ComponentModel.Editor("AlreLor.WinForms.PropertyGrid.PropertyHelper_PropertiesDialogBox, AlreLor.WinForms", GetType(System.Drawing.Design.UITypeEditor))>
    <ComponentModel.Description("Plugin instance properties. IMPORTANT: When debug mode is TRUE, properties are reset to defaults on every run because the script is compiled each time. When debug mode is FALSE, the script is compiled once and properties are persisted and serialized. The assumption is that in debug mode the script is still under development, so properties are edited and tested from the script.")>
    <YAXLib.YAXSerializableField>
    Public ReadOnly Property InstanceProperties() As Object
        Get
            ' The first read compiles the script. It returns Nothing when no source file is set.
            Return m_InstanceProperties.Value
        End Get
    End Property

    <ComponentModel.Category("1. Plugin settings")>
    <ComponentModel.Description("Compile the source code on every run and show compile-time and runtime errors.")>
    Public Property DebugMode As Boolean = True
    <ComponentModel.Category("2. Advanced")>
    Public Property Assemblies As String() = {"system.dll", "System.Core.dll", "system.xml.dll", "system.data.dll", "System.ServiceModel.dll", "System.Xml.Linq.dll", "System.Data.Linq.dll"}
    <ComponentModel.Category("2. Advanced")>
    Public Property [Imports] As String() = {"System", "System.Xml", "System.Data", "System.Collections", "System.Collections.Generic", "System.Linq", "System.Data.Linq",
        "Microsoft.VisualBasic", "AlreLor", "AlreLor.LogParserLizard", "AlreLor.LogParser.InputFormats"}
    <ComponentModel.Description("If True, a wrapper class is auto-generated around the code (implement only ILogParserInputContext methods). If False, provide full code including namespace, class, and methods (useful for complex scripts with many functions).")>
    <ComponentModel.DefaultValue(True)>
    <ComponentModel.Category("2. Advanced")>
    Public Property SimpleMode As Boolean = True
    <ComponentModel.Category("2. Advanced")>
    <ComponentModel.DefaultValue("LplDotNetDataSource")>
    Public Property [Namespace] As String = "LplDotNetDataSource"
    <ComponentModel.Category("2. Advanced")>
    <ComponentModel.DefaultValue("CustomDotNetPluginClass")>
    Public Property ClassName As String = "CustomDotNetPluginClass"
    <ComponentModel.Category("2. Advanced")>
    <ComponentModel.DefaultValue(False)>
    Public Property TreatWarningsAsErrors As Boolean = False

    ''' <summary>
    ''' All seven are filled by a successful Compile and belong to the type of the object it
    ''' returned.
    ''' </summary>
    Private m_OpenInputMethodInfo As System.Reflection.MethodInfo = Nothing
    Private m_GetFieldCountMethodInfo As System.Reflection.MethodInfo = Nothing
    Private m_GetFieldNameMethodInfo As System.Reflection.MethodInfo = Nothing
    Private m_GetFieldTypeMethodInfo As System.Reflection.MethodInfo = Nothing
    Private m_ReadRecordMethodInfo As System.Reflection.MethodInfo = Nothing
    Private m_GetValueMethodInfo As System.Reflection.MethodInfo = Nothing
    Private m_CloseInputMethodInfo As System.Reflection.MethodInfo = Nothing

    Public Sub New()
        ResetInstance()
    End Sub

    Function Compile() As Object
        ' This returns before the MethodInfo fields are cleared.
        If String.IsNullOrWhiteSpace(m_SourceCodeFile) Then Return Nothing

        ' Cleared first so that if compiling fails partway, no method from an earlier script stays
        ' paired with a new instance.
        m_OpenInputMethodInfo = Nothing
        m_GetFieldCountMethodInfo = Nothing
        m_GetFieldNameMethodInfo = Nothing
        m_GetFieldTypeMethodInfo = Nothing
        m_ReadRecordMethodInfo = Nothing
        m_GetValueMethodInfo = Nothing
        m_CloseInputMethodInfo = Nothing

        Dim filePath = SourceCodeFile
        'if the file path isn't a rooted path, assume it's in the Plugins folder in UserDocs
        If Not System.IO.Path.IsPathRooted(filePath) AndAlso ServiceProviders.Instance.GetProviderOrNull(Of IAppContext)() IsNot Nothing Then
            filePath = System.IO.Path.Combine(CommonServiceProviders.AppContext.UserDocsFolder, "Plugins", filePath)
        End If
        ' A missing or unreadable file throws here, and the exception surfaces through the Lazy
        ' factory.
        Dim code = System.IO.File.ReadAllText(filePath)

        Dim provOptions As New Generic.Dictionary(Of String, String)
        ' Asks CodeDom for the .NET 4 compiler toolset.
        provOptions.Add("CompilerVersion", "v4.0")

        Dim prov As CodeDom.Compiler.CodeDomProvider = Nothing
        Dim VBScript = False

        ' Any other extension throws here. That exception surfaces through the Lazy factory as a
        ' compile error.
        If (SourceCodeFile.ToUpper.EndsWith(".CS")) Then
            ' The flag also picks the wrapper syntax and the comment marker passed to
            ' ProcessImportText. The extension test is done on SourceCodeFile, which has the same
            ' extension as filePath.
            VBScript = False
            prov = CodeDom.Compiler.CodeDomProvider.CreateProvider("CSharp", provOptions)
        ElseIf SourceCodeFile.ToUpper.EndsWith(".VB") Then
            VBScript = True
            prov = CodeDom.Compiler.CodeDomProvider.CreateProvider("VisualBasic", provOptions)
        Else
            Throw New Exception("Source file must have a .cs or .vb extension.")
        End If

        Dim cp = AlreLor.Utilities.VBEvalProvider.GetDefaultCompilerParameters()

        'add all assemblies in the Plugins folder
        Try
            ' Failures while scanning the Plugins folder are only logged as warnings. Compiling
            ' goes on with the explicit references alone.
            Dim appfolder = ServiceProviders.Instance.GetProviderOrNull(Of Services.RunningApplication.IAppContext)?.UserDocsFolder
            If Not String.IsNullOrWhiteSpace(appfolder) Then
                appfolder = System.IO.Path.Combine(appfolder, "Plugins")
                Utilities.VBEvalProvider.AddExternalAssembliesFromTheFolder(cp, appfolder)
            End If

        Catch ex As Exception
            CommonServiceProviders.Logger.Warning("Error adding reference assemblies to compiler.", ex)
        End Try

        For Each assemblyName In Assemblies
            Utilities.VBEvalProvider.AddRefferenceAssemly(cp, assemblyName)
        Next

        'add refference to current lplinputformats
        Utilities.VBEvalProvider.AddRefferenceAssemly(cp,
                                                      IO.Path.Combine(
                                                          IO.Path.GetDirectoryName(System.Windows.Forms.Application.ExecutablePath),
                                                          "LplInputFormats.dll"))

        'Generate wrapper code if in simple mode
        Dim scriptCode As New System.Text.StringBuilder("")
        Dim headerLineCount As Integer = 0 'if using simple mode, this is the number of lines at the beginning of the script that would push off the line numbers of the snippet defined by the user; this helps adjust error positions
        If Not SimpleMode Then
            ' In full mode headerLineCount stays 0, so reported error lines are not shifted.
            scriptCode.Append(code)
        Else
            If VBScript Then
                'VB
                For Each imp In [Imports]
                    scriptCode.Append("Imports ")
                    scriptCode.AppendLine(imp)
                Next
                scriptCode.Append("Namespace ")
                scriptCode.AppendLine([Namespace])
                scriptCode.Append("Class ")
                scriptCode.AppendLine(ClassName)
                headerLineCount = scriptCode.ToString.Split(vbCrLf).Length - 1
                scriptCode.AppendLine(code)
                ' The closing lines come after the user's code and do not change its line numbers.
                scriptCode.Append("End Class " & vbCrLf)
                scriptCode.Append("End Namespace" & vbCrLf)
            Else 'C#
                For Each imp In [Imports]
                    scriptCode.Append("using ")
                    scriptCode.AppendLine(imp + ";")
                Next
                scriptCode.Append("namespace ")
                scriptCode.Append([Namespace])
                scriptCode.AppendLine(" {")
                scriptCode.Append("public class ")
                scriptCode.Append(ClassName)
                scriptCode.AppendLine(" {")
                ' Same count as in the VB branch: 11 using lines plus the namespace and class
                ' lines with opening braces gives 13 by default.
                headerLineCount = scriptCode.ToString.Split(vbCrLf).Length - 1
                scriptCode.AppendLine(code)
                scriptCode.AppendLine("} // end class")
                scriptCode.Append("} // end namespace")
            End If
        End If

        'process imports from the script
        Dim scriptText As String = scriptCode.ToString
        ' The marker passed in follows the chosen language: ' for VB, // for C#.
        scriptText = AlreLor.TextUtils.TextHelpers.ProcessImportText(scriptText, If(VBScript, "'", "//"))

        ' Writes the whole generated source, wrapper included, to the debug log.
        CommonServiceProviders.Logger.Debug("Running the following .Net script:" + vbCrLf + scriptText, Nothing)

        Dim compileRes = prov.CompileAssemblyFromSource(
            cp,
            scriptText)

        ' A nonzero count is treated as True. Warnings alone do not stop compiling unless
        ' TreatWarningsAsErrors is set.
        If compileRes.Errors.Count Then
            Dim errors As New Text.StringBuilder("Compile Errors: " + vbCrLf)
            Dim showError = False
            For Each err As CodeDom.Compiler.CompilerError In compileRes.Errors
                If TreatWarningsAsErrors OrElse Not err.IsWarning Then
                    showError = True
                    err.Line -= headerLineCount 'adjust to subtract scaffolding added automatically by the simple mode
                    errors.AppendLine($"   {If(err.IsWarning, "Compile Warning", "COMPILE ERROR")}: Line {err.Line} Col {err.Column} {err.ErrorNumber}: {err.ErrorText}")
                End If
            Next
            If showError Then
                CommonServiceProviders.Logger.Error(errors.ToString(), Nothing)
                Throw New Exception(errors.ToString + vbCrLf + "Note: scripting engine targets older C# 4.0 and Visual Basic 9.0 versions.")
            End If
        End If

        ' Assembly.CreateInstance uses the public parameterless constructor and returns Nothing
        ' when no type has this name. The name match is case-sensitive.
        Dim res As Object = compileRes.CompiledAssembly.CreateInstance([Namespace] + "." + ClassName)

        If res Is Nothing Then Throw New NullReferenceException("Error executing DotNet script code - cannot create an instance of type: " + [Namespace] + "." + ClassName)

        Dim ti = DirectCast(res.GetType(), System.Reflection.TypeInfo)
        ' GetMethod(name) finds a public method by name only. Overloads with the same name raise
        ' AmbiguousMatchException, and a mismatched signature shows up only when Invoke is called.
        m_OpenInputMethodInfo = ti.GetMethod("OpenInput")
        If m_OpenInputMethodInfo Is Nothing Then Throw New Exception("Cannot find OpenInput method in type " + ti.FullName)

        m_GetFieldCountMethodInfo = ti.GetMethod("GetFieldCount")
        If m_GetFieldCountMethodInfo Is Nothing Then Throw New Exception("Cannot find GetFieldCount method in type " + ti.FullName)

        m_GetFieldNameMethodInfo = ti.GetMethod("GetFieldName")
        If m_GetFieldNameMethodInfo Is Nothing Then Throw New Exception("Cannot find GetFieldName method in type " + ti.FullName)

        m_GetFieldTypeMethodInfo = ti.GetMethod("GetFieldType")
        If m_GetFieldTypeMethodInfo Is Nothing Then Throw New Exception("Cannot find GetFieldType method in type " + ti.FullName)

        m_ReadRecordMethodInfo = ti.GetMethod("ReadRecord")
        If m_ReadRecordMethodInfo Is Nothing Then Throw New Exception("Cannot find ReadRecord method in type " + ti.FullName)

        m_GetValueMethodInfo = ti.GetMethod("GetValue")
        If m_GetValueMethodInfo Is Nothing Then Throw New Exception("Cannot find GetValue method in type " + ti.FullName)

        m_CloseInputMethodInfo = ti.GetMethod("CloseInput")
        If m_CloseInputMethodInfo Is Nothing Then Throw New Exception("Cannot find CloseInput method in type " + ti.FullName)

        ' This object becomes the Lazy's value, and the MethodInfo fields now belong to its type.
        Return res
    End Function

    Public Sub OpenInput(ByVal from As String) Implements ILogParserInputContext.OpenInput
        Try
            ' In debug mode OrElse skips reading Value, so the old instance is dropped and the
            ' script recompiles. Otherwise reading Value compiles at most once and keeps the
            ' edited properties. A Nothing value (no source file) also forces a reset.
            If DebugMode OrElse m_InstanceProperties.Value Is Nothing Then ResetInstance()
            Dim instanceOfPlugin = m_InstanceProperties.Value
            ' If there is no MethodInfo, ?. skips the call and OpenInput does nothing.
            m_OpenInputMethodInfo?.Invoke(instanceOfPlugin, {from})
        Catch exx As Exception
            Dim ex = exx
            ' Reflection wraps exceptions thrown inside the script in TargetInvocationException.
            ' Unwrapping one level reports the script's own message.
            If ex.InnerException IsNot Nothing Then ex = ex.InnerException
            If DebugMode Then CommonServiceProviders.MessageBox.ShowError("Runtime error in OpenInput method: " + ex.Message, "")
            CommonServiceProviders.Logger.Error("Runtime error in OpenInput method: " + ex.Message, Nothing)
            ' Rethrows as a plain Exception whose message is the full text of the unwrapped
            ' exception, so its original type is lost to callers.
            Throw New Exception(ex.ToString)
        End Try
    End Sub
    Public Function GetFieldCount() As Integer Implements ILogParserInputContext.GetFieldCount
        Try
            ' Invoke returns Object, which is converted to Integer implicitly. A missing
            ' MethodInfo yields Nothing, which becomes 0.
            Return m_GetFieldCountMethodInfo?.Invoke(m_InstanceProperties.Value, Nothing)
        Catch exx As Exception
            Dim ex = exx
            If ex.InnerException IsNot Nothing Then ex = ex.InnerException
            If DebugMode Then CommonServiceProviders.MessageBox.ShowError("Runtime error in GetFieldCount method: " + ex.Message, "")
            CommonServiceProviders.Logger.Error("Runtime error in GetFieldCount method: " + ex.ToString, Nothing)
            Throw New Exception(ex.ToString)
        End Try
    End Function
    Public Function GetFieldName(index As Integer) As String Implements ILogParserInputContext.GetFieldName
        Try
            ' A missing MethodInfo yields Nothing as the field name.
            Return m_GetFieldNameMethodInfo?.Invoke(m_InstanceProperties.Value, {index})
        Catch exx As Exception
            Dim ex = exx
            If ex.InnerException IsNot Nothing Then ex = ex.InnerException
            If DebugMode Then CommonServiceProviders.MessageBox.ShowError("Runtime error in GetFieldName method: " + ex.Message, "")
            CommonServiceProviders.Logger.Error("Runtime error in GetFieldName method: " + ex.ToString, Nothing)
            Throw New Exception(ex.ToString)
        End Try
    End Function
    Public Function GetFieldType(index As Integer) As Integer Implements ILogParserInputContext.GetFieldType
        Try
            ' The result is converted to Integer as in GetFieldCount. A missing MethodInfo gives
            ' 0.
            Return m_GetFieldTypeMethodInfo?.Invoke(m_InstanceProperties.Value, {index})
        Catch exx As Exception
            Dim ex = exx
            If ex.InnerException IsNot Nothing Then ex = ex.InnerException
            If DebugMode Then CommonServiceProviders.MessageBox.ShowError("Runtime error in GetFieldType method: " + ex.Message, "")
            CommonServiceProviders.Logger.Error("Runtime error in GetFieldType method: " + ex.ToString, Nothing)
            Throw New Exception(ex.ToString)
        End Try
    End Function
    Public Function ReadRecord() As Boolean Implements ILogParserInputContext.ReadRecord
        Try
            ' With no null-conditional here, a missing MethodInfo throws a NullReferenceException,
            ' which is handled by the Catch below. The result is converted to Boolean.
            Return m_ReadRecordMethodInfo.Invoke(m_InstanceProperties.Value, Nothing)
        Catch exx As Exception
            Dim ex = exx
            If ex.InnerException IsNot Nothing Then ex = ex.InnerException
            If DebugMode Then CommonServiceProviders.MessageBox.ShowError("Runtime error in ReadRecord method: " + ex.Message, "")
            CommonServiceProviders.Logger.Error("Runtime error in ReadRecord method: " + ex.ToString, Nothing)
            Throw New Exception(ex.ToString)
        End Try
    End Function
    Public Function GetValue(index As Integer) As Object Implements ILogParserInputContext.GetValue
        Try
            Return m_GetValueMethodInfo.Invoke(m_InstanceProperties.Value, {index})
        Catch exx As Exception
            Dim ex = exx
            If ex.InnerException IsNot Nothing Then ex = ex.InnerException
            If DebugMode Then CommonServiceProviders.MessageBox.ShowError("Runtime error in GetValue method: " + ex.Message, "")
            CommonServiceProviders.Logger.Error("Runtime error in GetValue method: " + ex.ToString, Nothing)
            Throw New Exception(ex.ToString)
        End Try
    End Function
    Public Sub CloseInput(abort As Boolean) Implements ILogParserInputContext.CloseInput
        Try
            ' Passes the abort flag straight to the script's CloseInput.
            m_CloseInputMethodInfo.Invoke(m_InstanceProperties.Value, {abort})
        Catch exx As Exception
            Dim ex = exx
            If ex.InnerException IsNot Nothing Then ex = ex.InnerException
            If DebugMode Then CommonServiceProviders.MessageBox.ShowError("Runtime error in CloseInput method: " + ex.Message, "")
            CommonServiceProviders.Logger.Error("Runtime error in CloseInput method: " + ex.ToString, Nothing)
            Throw New Exception(ex.ToString)
        End Try
    End Sub

    Public Function GetInputTypeCode() As String Implements ILogParserInputContext.GetInputTypeCode
        ' A fixed code that identifies this input type.
        Return "CustomPlugin"
    End Function

End Class
