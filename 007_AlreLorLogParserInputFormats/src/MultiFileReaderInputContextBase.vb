' Adds settings for culture, full-record text, directory recursion and text record reading, and
' appends up to four extra fields after whatever fields the base context reports.
' OpenInputImplementation resets the per-stream state, works out from ExtendedFields and
' IncludeFullRecord how many extra fields apply, and then takes the record enumerator from the
' derived GetEnumerator. Name, type and value lookups send indexes below the base count to the
' base class and map the rest onto the extra fields. The protected stream fields are what
' GetValueImplementation returns for those extra fields, so any code that advances the enumeration
' must keep them current. With Option Compare Text, string comparisons with = and <> in this file
' ignore case.
Option Compare Text

Imports System.ComponentModel
Imports AlreLor.InputOutput
Imports AlreLor.LogParser.InputFormats.Helpers

Public MustInherit Class MultiFileReaderInputContextBase
	Inherits EnumerableInputContext

	''' <summary>
	''' Returned as the StreamLineNumber extra field when ExtendedFields is on.
	''' </summary>
	Protected StreamLineNumber As Long = 0
	Protected CurrentStreamName As String = Nothing
	Protected StreamRecordIndex As Long = 0
	''' <summary>
	''' Returned as the FullRecord extra field; reset to Nothing on each open.
	''' </summary>
	Protected FullRecord As String = Nothing

	''' <summary>
	''' Its result is stored in Items on every open, so each open needs a fresh enumerator.
	''' </summary>
	Public MustOverride Function GetEnumerator() As IEnumerator

	Public Sub New()
	End Sub

	<Category("2. Record fields")>
	<DefaultValue("")>
	<Description("Converts string representations of numbers, dates, and times using culture-specific format information (e.g., en-US). If empty, the current UI culture is used.")>
	Property Culture As String = ""

	<Category("2. Record fields")>
	<DefaultValue(False)>
	<Description("Adds a text field to the output that contains the full record text.")>
	Property IncludeFullRecord As Boolean = False


	' =================== FileSystemReaderInputFormat Properties ===================

	<DefaultValue(0)>
	<Category("3. Text reader and record configuration")>
	<Description("Maximum recursion depth for subdirectories when reading file streams. 0 disables recursion; -1 enables unlimited recursion.")>
	Property Recurse As Integer = 0

	<Category("3. Text reader and record configuration")>
	<Description("Advanced text reader configuration. In most cases you won't need this. Some settings can reduce performance when processing very large files.")>
	<DisplayName("Advanced Text Reader Configuration")>
	<DefaultValue("Advanced Text Reader Configuration")>
	<TypeConverter("AlreLor.WinForms.PropertyGrid.PropertyHelper_CommandLineParamsTypeExpander, AlreLor.WinForms")>
	Property TextReaderOptions As AdvancedTextReaderOptions = New AdvancedTextReaderOptions

	<DefaultValue(False)>
	<Category("3. Text reader and record configuration")>
	<Description("If disabled, advanced record configuration is ignored. Text files are read as multi-line records, where each record is separated by lines that match the field RegEx.")>
	<DisplayName("Enable Advanced Record Configuration")>
	Property EnableAdvancedRecordConfiguration As Boolean = False

	<TypeConverter("AlreLor.WinForms.PropertyGrid.PropertyHelper_CommandLineParamsTypeExpander, AlreLor.WinForms")>
	<Category("3. Text reader and record configuration")>
	<Description("Advanced record configuration to combine multiple lines into a single record and then parse it. In most cases you won't need this, but it can be useful for complex file formats.")>
	<DisplayName("Advanced Record Configuration")>
	<DefaultValue("Advanced Reader Configuration")>
	Property TextRecordConfiguration As RecordTextReaderOptions = New RecordTextReaderOptions


	<Category("3. Text reader and record configuration")>
	<Description("Starts a multi-line text record when a line begins with this string. Use this as a shortcut for Advanced Record Configuration, which provides additional options. If empty, each line is treated as a single record.")>
	<DisplayName("Text record begins with")>
	<YAXLib.YAXDontSerialize>
	Property RecordBeginsWith() As String
		Get
			' The header string is reported only while advanced configuration is on and the header
			' is a begins-with match; any other header setup reads as Nothing here.
			If EnableAdvancedRecordConfiguration Then
				If Me.TextRecordConfiguration.RecordHeader.MatchingType = StringMatchingConfiguration.MatchingCondition.MatchIfBeginsWith Then
					Return Me.TextRecordConfiguration.RecordHeader.MatchingString
				End If
			End If
			Return Nothing
		End Get
		Set(value As String)
			' A non-blank value turns on multi-line records that start at lines beginning with the
			' value, and it switches advanced configuration on.
			If Not String.IsNullOrWhiteSpace(value) Then
				Me.TextRecordConfiguration.RecordHeader.MatchingType = StringMatchingConfiguration.MatchingCondition.MatchIfBeginsWith
				Me.TextRecordConfiguration.RecordHeader.MatchingString = value
				Me.TextRecordConfiguration.RecordType = RecordTextReaderOptions.RecordTextReaderTypeEnum.MultiLineRecord
				Me.EnableAdvancedRecordConfiguration = True
			Else
				' A blank value undoes only a header that this shortcut could have set
				' (begins-with and non-empty). For example, after setting "ERROR" and then "", the
				' reader goes back to single-line records with advanced configuration off. Any
				' other advanced header setup is left untouched.
				If Me.EnableAdvancedRecordConfiguration Then
					If Me.TextRecordConfiguration.RecordHeader.MatchingType = StringMatchingConfiguration.MatchingCondition.MatchIfBeginsWith AndAlso
						Me.TextRecordConfiguration.RecordHeader.MatchingString <> "" Then

						Me.TextRecordConfiguration.RecordHeader.MatchingType = StringMatchingConfiguration.MatchingCondition.None
						Me.TextRecordConfiguration.RecordHeader.MatchingString = ""
						Me.TextRecordConfiguration.RecordType = RecordTextReaderOptions.RecordTextReaderTypeEnum.SingleLineRecord
						Me.EnableAdvancedRecordConfiguration = False
					End If
				End If
			End If
		End Set
	End Property

	<Category("3. Text reader and record configuration")>
	<Description("Ignores each line that starts with this string (e.g., REM in BASIC or # in W3C logs). More options are available in Advanced Text Reader Configuration.")>
	<DisplayName("Start of line comment")>
	<DefaultValue("")>
	<YAXLib.YAXDontSerialize>
	Property StartOfLineComment() As String
		Get
			If EnableAdvancedRecordConfiguration Then
				Return Me.TextReaderOptions.StartOfLineComment
			Else
				Return Nothing
			End If
		End Get
		Set(value As String)
			' Any assignment, including an empty string, turns advanced configuration on, which
			' the getter needs in order to report the value.
			Me.TextReaderOptions.StartOfLineComment = value
			Me.EnableAdvancedRecordConfiguration = True
		End Set
	End Property

	''' <summary>
	''' Number of extra fields: 0 with neither option, 1 with only IncludeFullRecord, 3 with only
	''' ExtendedFields, 4 with both.
	''' </summary>
	Private m_AdditionalFields As Integer = 0

	Protected Overrides Sub OpenInputImplementation(from As String)

		' State from an earlier open is cleared so that counters and the stream name restart for
		' the new input.
		StreamLineNumber = 0
		StreamRecordIndex = 0
		CurrentStreamName = Nothing
		FullRecord = Nothing
		m_AdditionalFields = 0

		If Me.ExtendedFields Then m_AdditionalFields += 3
		If Me.IncludeFullRecord Then m_AdditionalFields += 1

		' Items must be set last, once the extra-field count is known, because field metadata is
		' read from that count.
		Items = GetEnumerator()
	End Sub

	' FieldName and Type of internal fields.
	Protected Overrides Function GetFieldCountImplementation() As Integer
		Return m_AdditionalFields + MyBase.GetFieldCountImplementation
	End Function

	' FieldName and Type of internal fields.
	Protected Overrides Function GetFieldNameImplementation(index As Integer) As String
		' Indexes from 0 to baseCount-1 belong to the base class. The extra fields follow them:
		' with five base fields and both options on, index 7 gives offset 2, which is StreamName.
		Dim baseCount = MyBase.GetFieldCountImplementation()

		If index < baseCount Then Return MyBase.GetFieldNameImplementation(index)

		Dim overrideIndex = index - baseCount

		' When the only extra field is the full record, it sits at offset 0, so it is returned
		' before the offset mapping below.
		If m_AdditionalFields = 1 Then Return "FullRecord"

		Select Case index - baseCount
			Case 0 : Return "StreamRecordIndex"
			Case 1 : Return "StreamLineNumber"
			Case 2 : Return "StreamName"
			Case 3 : Return "FullRecord"
			Case Else
				Throw New System.IndexOutOfRangeException($"Index {index} is out of range for a collection with {baseCount} elements.")
		End Select
	End Function

	Protected Overrides Function GetFieldTypeImplementation(index As Integer) As Integer
		Dim baseCount = MyBase.GetFieldCountImplementation()

		If index < baseCount Then Return MyBase.GetFieldTypeImplementation(index)

		' The types follow the same offset layout as the names: the two counters are integers, and
		' the stream name and record text are strings.
		If m_AdditionalFields = 1 Then Return FieldType.String

		Select Case index - baseCount
			Case 0 : Return FieldType.Integer
			Case 1 : Return FieldType.Integer
			Case 2 : Return FieldType.String
			Case 3 : Return FieldType.String
			Case Else
				Throw New System.IndexOutOfRangeException($"Index {index} is out of range for a collection with {baseCount} elements.")
		End Select
	End Function

	Protected Overrides Function GetValueImplementation(index As Integer) As Object
		Try
			Dim baseCount = MyBase.GetFieldCountImplementation()
			If index < baseCount Then
				Return MyBase.GetValueImplementation(index)
			End If

			' The values follow the same offset layout as the names and types, so the three
			' methods must be changed together.
			If m_AdditionalFields = 1 Then Return FullRecord
			Select Case index - baseCount
				Case 0 : Return StreamRecordIndex
				Case 1 : Return StreamLineNumber
				Case 2 : Return CurrentStreamName
				Case 3 : Return FullRecord

				Case Else
					Throw New System.IndexOutOfRangeException($"GetValue index {index} is out of range.")
			End Select
		Catch ex As Exception
			' Every failure, including an index out of range, reaches the caller wrapped in the
			' plugin exception type.
			Throw New LogparserCustomPluginException(ex)
		End Try
	End Function



End Class
