' Serves as a template base for Log Parser input contexts that read objects. Each public interface
' method calls a protected Implementation method and rethrows failures as
' LogparserCustomPluginException. OpenInput resets counters and calls InitValueExtractor before
' OpenInputImplementation, so the extractor is ready when the derived open runs. Field metadata
' and values come from ValueExtractor when one is set. GetValue turns .NET values into types Log
' Parser accepts and puts marker values in place of failed conversions, while ReadRecord skips up
' to a set number of read errors.
Option Compare Text

Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports AlreLor.LogParser.InputFormats.Helpers
Imports g = AlreLor.CommonServiceProviders

<ClassInterface(ClassInterfaceType.AutoDual)>
Public MustInherit Class ObjectInputContextBase
Implements ILogParserInputContext

	<Category("4. Error handling")>
	<Description("Maximum number of errors allowed. 0 does not ignore errors; -1 ignores all read errors.")>
	<DefaultValue(0)>
	Property ErrorsToIgonre As Integer = 0

	<Category("4. Error handling")>
	<Description("Ignore conversion exceptions and return null. Otherwise, string fields will contain the error message for troubleshooting.")>
	<DefaultValue(False)>
	Property IgnoreConvertExceptions As Boolean = False

	<Browsable(False)>
	Property RecordIndex As Long = 0


	Protected Property From As String = Nothing

	<ComVisible(False)>
	Protected Property ValueExtractor As AlreLor.InputOutput.ValueExtractors.IValuesExtractor

	Protected Property CurrentObject As Object = Nothing

	Public Function GetFieldCount() As Integer Implements ILogParserInputContext.GetFieldCount
		Try
			Return GetFieldCountImplementation()
		Catch ex As Exception
			Throw New LogparserCustomPluginException(ex)
		End Try
	End Function

	Public Function GetFieldName(index As Integer) As String Implements ILogParserInputContext.GetFieldName
		Try
			Return GetFieldNameImplementation(index)
		Catch ex As Exception
			Throw New LogparserCustomPluginException(ex)
		End Try
	End Function
	Public Function GetFieldType(index As Integer) As Integer Implements ILogParserInputContext.GetFieldType
		Try
			Return GetFieldTypeImplementation(index)
		Catch ex As Exception
			Throw New LogparserCustomPluginException(ex)
		End Try
	End Function

	''' <summary>
	''' Limits the debug log to five GetValue failures for each open, and OpenInput resets it.
	''' </summary>
	Private m_InternalGetValueErrorLogCount As Object = 5

	Public Function GetValue(index As Integer) As Object Implements ILogParserInputContext.GetValue
		Try
			Dim value = GetValueImplementation(index)

			If value Is Nothing Then Return Nothing
			If IsDBNull(value) Then Return Nothing

			Dim valueType As Type = value.GetType()
			Dim nonNullableType As Type = If(valueType.IsGenericType AndAlso valueType.GetGenericTypeDefinition() = GetType(Nullable(Of )),
				Nullable.GetUnderlyingType(valueType), valueType)

			' A TimeSpan is sent as a timestamp on 1900-01-01; for example, 02:30:00 becomes
			' 1900-01-01 02:30:00.
			If nonNullableType Is GetType(TimeSpan) Then
				Return New DateTime(1900, 1, 1) + CType(value, TimeSpan)
			End If

			Select Case Type.GetTypeCode(nonNullableType)
				Case TypeCode.DateTime,
					TypeCode.String,
					TypeCode.Int16, TypeCode.UInt16,
					TypeCode.Int32, TypeCode.UInt32,
					TypeCode.Single, TypeCode.Double, TypeCode.Decimal,
					TypeCode.SByte, TypeCode.Byte,
					TypeCode.Int64, TypeCode.UInt64
					Return value

				' Booleans go out as text, which matches the String type that
				' GetFieldTypeImplementation reports for them.
				Case TypeCode.Boolean
					Return value.ToString

				Case Else
					Return value.ToString
			End Select
		Catch ex As Exception

			' Without this option, a failed value is replaced by a marker that fits the field
			' type: the minimum date, NaN, Integer.MinValue, or for text fields the error message.
			If IgnoreConvertExceptions Then
				Return Nothing
			End If

			If m_InternalGetValueErrorLogCount > 0 Then
				m_InternalGetValueErrorLogCount -= 1

				Dim err = If(ex.InnerException IsNot Nothing, ex.InnerException, ex)
				g.Logger.Debug($"Error getting value for field index {index}: {err.Message}", Nothing)
			End If

			Select Case GetFieldType(index)
				Case FieldType.Timestamp
					Return Date.MinValue
				Case FieldType.Real
					Return Double.NaN
				Case FieldType.Integer
					Return Integer.MinValue
				Case Else
					Return $"ERROR: {ex.Message}"
			End Select


		End Try
	End Function

	Public Sub OpenInput(from As String) Implements ILogParserInputContext.OpenInput
		Try
			Me.From = from
			m_ErrosCount = 0
			RecordIndex = 0

			' Each open starts a new count of logged errors.
			m_InternalGetValueErrorLogCount = 5
			' Runs before OpenInputImplementation, because derived code and the field lookups
			' depend on ValueExtractor.
			InitValueExtractor()
			OpenInputImplementation(from)

		Catch ex As Exception
			Throw New LogparserCustomPluginException(ex)
		End Try

	End Sub

	Public Sub CloseInput(abort As Boolean) Implements ILogParserInputContext.CloseInput
		Try
			CloseInputImplementation(abort)
		Catch ex As Exception
			Throw New LogparserCustomPluginException(ex)
		End Try
	End Sub
	Private m_ErrosCount As Object = 0
	Public Function ReadRecord() As Boolean Implements ILogParserInputContext.ReadRecord
		Try

			Me.From = Me.From
			' The count goes up before the read, so a record that fails still uses up an index.
			RecordIndex += 1
			Return ReadRecordImplementation()


		Catch ex As Exception

			' -1 never rethrows. Otherwise the error is rethrown once that many have already been
			' skipped: with 2, the first two errors are skipped and the third is thrown. With 0,
			' the first error is thrown.
			If ErrorsToIgonre >= 0 AndAlso m_ErrosCount >= ErrorsToIgonre Then
				Throw New LogparserCustomPluginException(ex.Message & If(ErrorsToIgonre > 0, $". This is the last error after {ErrorsToIgonre} previously ignored.", ""), ex)
			End If
			m_ErrosCount += 1
			' Returning True after a skipped error tells the caller to keep reading.
			Return True
		End Try
	End Function
	Public MustOverride Function GetInputTypeCode() As String Implements ILogParserInputContext.GetInputTypeCode

	Protected Sub New()
	End Sub

	Protected MustOverride Sub InitValueExtractor()

	Protected Overridable Sub CloseInputImplementation(abort As Boolean)

	End Sub

	Protected Overridable Function GetFieldCountImplementation() As Integer
		If Me.ValueExtractor Is Nothing Then
			Return 0
		Else
			Return ValueExtractor.GetFieldCount()
		End If
	End Function

	Protected Overridable Function GetFieldNameImplementation(index As Integer) As String
		If Me.ValueExtractor Is Nothing Then
			' Without an extractor the field count is 0, so this name appears only when a derived
			' class reports fields on its own.
			Return $"Field{index}"
		Else
			Return ValueExtractor.GetFieldCaption(index)
		End If
	End Function
	Protected Overridable Function GetFieldTypeImplementation(index As Integer) As Integer

		If Me.ValueExtractor Is Nothing Then
			Return FieldType.String
		End If

		Dim ft = FieldType.String
		Dim valueType As Type = ValueExtractor.GetFieldType(index)
		Dim nonNullableType As Type = If(valueType.IsGenericType AndAlso valueType.GetGenericTypeDefinition() = GetType(Nullable(Of )),
				Nullable.GetUnderlyingType(valueType), valueType)


		' Types not listed here, such as Boolean and objects, are reported as String, and GetValue
		' sends those values as text.
		Select Case Type.GetTypeCode(nonNullableType)

			Case TypeCode.DateTime
				ft = FieldType.Timestamp
			Case TypeCode.Single, TypeCode.Double, TypeCode.Decimal
				ft = FieldType.Real
			Case TypeCode.SByte, TypeCode.Byte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32,
				 TypeCode.UInt32, TypeCode.Int64, TypeCode.UInt64
				ft = FieldType.Integer
			Case TypeCode.Boolean
				ft = FieldType.String
		End Select

		Return ft
	End Function

	Protected Overridable Function GetValueImplementation(index As Integer) As Object

		If Me.ValueExtractor Is Nothing Then
			' Without an extractor the current object's text is the value, or Nothing when there
			' is no current object.
			Return CurrentObject?.ToString
		Else
			Return ValueExtractor.GetValue(index)
		End If

	End Function

	Protected MustOverride Sub OpenInputImplementation(from As String)
	Protected MustOverride Function ReadRecordImplementation() As Boolean


End Class
