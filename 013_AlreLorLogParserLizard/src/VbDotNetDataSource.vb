' Compiles user-supplied VB.NET script text in memory and runs it to produce a data source result.
' In simple mode the script is placed inside a generated function, wrapped in the configured
' imports, namespace and class, and a helper module with ToDataTable extensions is added. In full
' mode the text is compiled unchanged and must declare the namespace, class and method itself.
' References come from the plugins folder and the Assemblies list. After compiling, the code
' creates the named class, calls the parameterless method and returns whatever it returned.
Imports System.CodeDom.Compiler
Imports System.Reflection
Imports Microsoft.VisualBasic
Imports System.Text
Imports System.ComponentModel

Public Class VbDotNetDataSource : Inherits OtherDataSourceBase
	''' <summary>
	''' Assembly file names added as compiler references on every GetData call, in both simple and
	''' full mode.
	''' </summary>
	Public Property Assemblies() As String()
	''' <summary>
	''' Namespaces written as Imports lines only in simple mode; full-mode scripts must write their
	''' own Imports.
	''' </summary>
	Public Property [Imports]() As String()
	<DescriptionAttribute("If True the class is auto-generated around the code and called as a single function. If False, full code with namespace, class and called method should be build (useful for complex code with a lot of functions).")>
	<DefaultValueAttribute(True)>
	Public Property SimpleMode() As Boolean
	''' <summary>
	''' Namespace, ClassName and CalledMethod are used twice: to generate the wrapper in simple
	''' mode, and in both modes to find the type and method to run after compiling.
	''' </summary>
	<DefaultValueAttribute("LplDotNetDataSource")>
	Public Property [Namespace]() As String
	<DefaultValueAttribute("EvalRuntimeClass")>
	Public Property ClassName() As String
	<DefaultValueAttribute("EvaluateIt")>
	Public Property CalledMethod() As String
	<DefaultValueAttribute(False)>
	Public Property TreatWarningsAsErrors() As Boolean

	''' <summary>
	''' Sets the same values that the DefaultValue attributes declare, so a new instance matches
	''' what a property grid treats as the default.
	''' </summary>
	Public Sub New()
		Assemblies = New String() {"system.dll", "System.Core.dll", "system.xml.dll", "system.data.dll", "System.ServiceModel.dll", "System.Xml.Linq.dll", "System.Data.Linq.dll"}
		[Imports] = New String() {"System", "System.Xml", "System.Data", "System.Collections", "System.Collections.Generic", "System.Linq", "System.Data.Linq", "AlreLor", "AlreLor.LogParserLizard", "AlreLor.LogParser.InputFormats"}
		SimpleMode = True
		[Namespace] = "LplDotNetDataSource"
		ClassName = "EvalRuntimeClass"
		CalledMethod = "EvaluateIt"
		TreatWarningsAsErrors = False
	End Sub


	Public Overrides Function GetData(ByVal srcCode As String) As Object
		Dim objCodeCompiler As Microsoft.VisualBasic.VBCodeProvider = New Microsoft.VisualBasic.VBCodeProvider()
		Dim objCompilerParameters As CompilerParameters
		objCompilerParameters = AlreLor.Utilities.VBEvalProvider.GetDefaultCompilerParameters()
		Dim objReturnedType As Object = Nothing
		Dim objMethod As MethodInfo

		' A failure while adding plugin assemblies is only logged, and compiling continues without
		' them; with a debugger attached the exception is rethrown instead.
		Try
			Dim pluginsFolder As String
			pluginsFolder = CommonServiceProviders.AppContext.UserDocsFolder
			pluginsFolder = IO.Path.Combine(pluginsFolder, "Plugins")
			AlreLor.Utilities.VBEvalProvider.AddExternalAssembliesFromTheFolder(objCompilerParameters, pluginsFolder)
		Catch ex As Exception
			CommonServiceProviders.Logger.Warning("Error adding reference assemblies to compiler", ex)
			If Debugger.IsAttached Then
				Throw
			End If
		End Try

		For Each s In Assemblies
			AlreLor.Utilities.VBEvalProvider.AddRefferenceAssemly(objCompilerParameters, s)
		Next

		Dim fullScriptCode = New StringBuilder("")
		Dim MyLinesCount As Integer = 0
		' Full mode compiles the text as written, so MyLinesCount stays 0 and reported error lines
		' are left as the compiler gives them.
		If Not SimpleMode Then
			fullScriptCode.Append(srcCode)
		Else
			' full class
			For Each Iimport In [Imports]
				fullScriptCode.Append("Imports ")
				fullScriptCode.AppendLine(Iimport)
			Next
			fullScriptCode.Append("Namespace ")
			fullScriptCode.AppendLine([Namespace])

			fullScriptCode.Append("Class ")
			fullScriptCode.AppendLine(ClassName)

			fullScriptCode.Append("Public Function ")
			fullScriptCode.Append(CalledMethod)
			fullScriptCode.AppendLine("() As Object ")

			' Counts the generated lines that come before the user code so error lines can be
			' mapped back to the script. With the 10 default imports plus the Namespace, Class and
			' Function lines, each ending in CrLf, the split yields 14 parts, giving 13.
			MyLinesCount = fullScriptCode.ToString().Split(New Char() {vbCr}).Length - 1
			fullScriptCode.Append(srcCode & vbCrLf)
			fullScriptCode.Append("End Function " & vbCrLf)
			fullScriptCode.Append("End Class " & vbCrLf)

			' Generated helpers let a script call collection.ToDataTable() or
			' collection.ToDataTable("name"). Columns are built from T's public properties.
			fullScriptCode.AppendLine("Public Module Extensions")
			fullScriptCode.AppendLine("<System.Runtime.CompilerServices.Extension> _")
			fullScriptCode.AppendLine("Public Function ToDataTable(Of T)(collection As IEnumerable(Of T), tableName As String) As DataTable")
			fullScriptCode.AppendLine(vbTab & "Dim tbl As DataTable = ToDataTable(collection)")
			fullScriptCode.AppendLine(vbTab & "tbl.TableName = tableName")
			fullScriptCode.AppendLine(vbTab & "Return tbl")
			fullScriptCode.AppendLine("End Function")

			fullScriptCode.AppendLine("<System.Runtime.CompilerServices.Extension> _")
			fullScriptCode.AppendLine("Public Function ToDataTable(Of T)(collection As IEnumerable(Of T)) As DataTable")
			fullScriptCode.AppendLine(vbTab & "Dim dt As New DataTable()")
			fullScriptCode.AppendLine(vbTab & "Dim t1 As Type = GetType(T)")
			fullScriptCode.AppendLine(vbTab & "Dim pia As System.Reflection.PropertyInfo() = t1.GetProperties()")
			fullScriptCode.AppendLine(vbTab & "'Create the columns in the DataTable")
			fullScriptCode.AppendLine(vbTab & "For Each pi As System.Reflection.PropertyInfo In pia")
			fullScriptCode.AppendLine(vbTab & vbTab & "dt.Columns.Add(pi.Name, pi.PropertyType)")
			fullScriptCode.AppendLine(vbTab & "Next")
			fullScriptCode.AppendLine(vbTab & "'Populate the table")
			fullScriptCode.AppendLine(vbTab & "For Each item As T In collection")
			fullScriptCode.AppendLine(vbTab & vbTab & "Dim dr As DataRow = dt.NewRow()")
			fullScriptCode.AppendLine(vbTab & vbTab & "dr.BeginEdit()")
			fullScriptCode.AppendLine(vbTab & vbTab & "For Each pi As System.Reflection.PropertyInfo In pia")
			' A property whose value cannot be stored is skipped, and that cell keeps its default
			' value instead of failing the whole table.
			fullScriptCode.AppendLine(vbTab & vbTab & "Try")
			fullScriptCode.AppendLine(vbTab & vbTab & vbTab & "dr(pi.Name) = pi.GetValue(item, Nothing)")
			fullScriptCode.AppendLine(vbTab & vbTab & "Catch exc as Exception")
			fullScriptCode.AppendLine(vbTab & vbTab & "End Try")
			fullScriptCode.AppendLine(vbTab & vbTab & "Next")
			fullScriptCode.AppendLine(vbTab & vbTab & "dr.EndEdit()")
			fullScriptCode.AppendLine(vbTab & vbTab & "dt.Rows.Add(dr)")
			fullScriptCode.AppendLine(vbTab & "Next")
			fullScriptCode.AppendLine(vbTab & "Return dt")
			fullScriptCode.AppendLine("End Function")

			fullScriptCode.Append("End Module " & vbCrLf)
			fullScriptCode.Append("End Namespace" & vbCrLf)
		End If

		Debug.WriteLine(fullScriptCode.ToString())
		' The generated source is always written to debug output, and it is also shown in the main
		' window output only in debug mode; the null-conditional calls skip this when there is no
		' main form.
		If MyAppSettings.DebugMode Then
			GlobalAppProperties.AppForms?.AppMainForm?.Output.AppendDebugLine(fullScriptCode.ToString())
		End If

		Dim objCompilerResults As CompilerResults
		objCompilerResults = objCodeCompiler.CompileAssemblyFromSource(objCompilerParameters, fullScriptCode.ToString())

		' Warnings stop execution only when TreatWarningsAsErrors is set; otherwise they are
		' dropped from the message, and a compile with only warnings runs normally.
		If objCompilerResults.Errors.HasErrors OrElse (TreatWarningsAsErrors AndAlso objCompilerResults.Errors.HasWarnings) Then
			Dim strErrorMsg As New StringBuilder("Compile Errors: " & vbCrLf)
			For Each err As CompilerError In objCompilerResults.Errors
				If TreatWarningsAsErrors OrElse Not err.IsWarning Then
					err.Line = err.Line - MyLinesCount
					strErrorMsg.AppendLine(
						String.Format("{0}: Line {1} Col {2} {3}: {4}", If(err.IsWarning, "Warning", "ERROR"), err.Line, err.Column, err.ErrorNumber, err.ErrorText)
					)
				End If
			Next
			Throw New Exception(strErrorMsg.ToString() & vbCrLf & "Note: scripting engine implements older versions of C# 4.0 and Visual Basic 9.0 ")
		Else
			'Get compiled assembly
			Dim objAssembly As [Assembly]
			objAssembly = objCompilerResults.CompiledAssembly

			'Get an instance of the class from our Assembly
			objReturnedType = objAssembly.CreateInstance([Namespace] & "." & ClassName)

			' CreateInstance returns Nothing when no type has this full name, for example when a
			' full-mode script uses another namespace or class name.
			If objReturnedType Is Nothing Then Throw New NullReferenceException("Error executing DotNet script code - can't create instance of type: " & [Namespace] & "." & ClassName)

			'Get the type to use
			Dim objType As Type
			' The method is invoked with no arguments, so it must be a public parameterless
			' method; its return value becomes the result of GetData.
			objType = objReturnedType.GetType()

			'Get the method to run
			objMethod = objType.GetMethod(CalledMethod)

			' Call the method with no parameters
			objReturnedType = objMethod.Invoke(objReturnedType, Nothing)
		End If

		Return objReturnedType
	End Function
End Class
