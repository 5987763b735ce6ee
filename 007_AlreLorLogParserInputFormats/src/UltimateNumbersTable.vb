' Generates a table of numbers from From to To in steps of Step, with one row per number and each
' column giving another rendering of it, made through Humanizer or .NET formatting. OpenInput must
' run first: it may replace From, To and Step from its argument, makes the step positive, resolves
' the culture and sets the counter one step before From. Each ReadRecord call then moves the
' counter by one step toward To, and GetValue works out the requested column on demand from the
' current number and culture, so no row data is stored.
Option Compare Text

Imports System.ComponentModel
Imports Humanizer

Public Class UltimateNumbersTable
    Implements ILogParserInputContext

    ''' <summary>
    ''' Counts the rows read so far; after the first successful ReadRecord it is 1.
    ''' </summary>
    Dim m_currentRecord As Integer = 0
    Dim m_currentNumber As Long = 1
    Dim m_TheCulture As System.Globalization.CultureInfo
    Dim m_Step = 1

    Public Sub New()
        Me.From = 1
        Me.To = 10000
        Me.Step = 1
        Me.Culture = "en-US"
    End Sub

#Region "Properties"
    <Category("1. Number range")>
    <Description("Start number (inclusive) for generated rows. Default is 1.")>
    Public Property From() As Long

    <Category("1. Number range")>
    <Description("End number (inclusive) for generated rows. Default is 10000.")>
    Public Property [To]() As Long

    <Category("1. Number range")>
    <Description("Step used to increment or decrement the number. The absolute value is used. Default is 1.")>
    Public Property [Step]() As Long

    <Category("2. Localization")>
    <Description("Culture used for formatting and word/ordinal conversions (for example, en-US). Use ""current"" for the current UI culture. Default is ""en-US"".")>
    <DefaultValue("en-US")>
    Public Property Culture() As String
#End Region

    ''' <summary>
    ''' Member order sets the field indexes: Number is 0 and RecordNumber is 16. GetFieldCount
    ''' counts the members (17) and GetFieldName uses their names, so reordering or renaming changes
    ''' the output columns.
    ''' </summary>
    Private Enum UltimateNumbersTableFields
        Number
        Formatted
        Ordinal
        Words
        OrdinalWords
        IsEven
        IsOdd
        Hex
        Octal
        Binary
        Roman
        Metric
        ByteSize
        Currecny
        Percent
        Exponential
        RecordNumber
    End Enum


    Public Function GetInputTypeCode() As String Implements ILogParserInputContext.GetInputTypeCode
        Return "Numbers"
    End Function

    Public Sub CloseInput(abort As Boolean) Implements ILogParserInputContext.CloseInput
        'no implementation required
    End Sub

    Public Function GetFieldCount() As Integer Implements ILogParserInputContext.GetFieldCount
        Return [Enum].GetValues(GetType(UltimateNumbersTableFields)).Length
    End Function

    Public Function GetFieldName(index As Integer) As String Implements ILogParserInputContext.GetFieldName
        Return CType(index, UltimateNumbersTableFields).ToString("G")
    End Function

    Public Function GetFieldType(index As Integer) As Integer Implements ILogParserInputContext.GetFieldType
        ' Any index not listed, including one out of range, is reported as String.
        Dim theType As FieldType = FieldType.String
        Select Case (index)
            Case UltimateNumbersTableFields.RecordNumber
                theType = FieldType.Integer
            Case UltimateNumbersTableFields.Number
                theType = FieldType.Integer
            Case UltimateNumbersTableFields.Formatted
                theType = FieldType.String
            Case UltimateNumbersTableFields.Ordinal
                theType = FieldType.String
            Case UltimateNumbersTableFields.Words
                theType = FieldType.String
            Case UltimateNumbersTableFields.OrdinalWords
                theType = FieldType.String
            Case UltimateNumbersTableFields.IsEven
                theType = FieldType.Integer
            Case UltimateNumbersTableFields.IsOdd
                theType = FieldType.Integer
            Case UltimateNumbersTableFields.Hex
                theType = FieldType.String
            Case UltimateNumbersTableFields.Octal
                theType = FieldType.String
            Case UltimateNumbersTableFields.Binary
                theType = FieldType.String
            Case UltimateNumbersTableFields.Roman
                theType = FieldType.String
            Case UltimateNumbersTableFields.Metric
                theType = FieldType.String
            Case UltimateNumbersTableFields.ByteSize
                theType = FieldType.String
            Case UltimateNumbersTableFields.Currecny
                theType = FieldType.String
            Case UltimateNumbersTableFields.Percent
                theType = FieldType.String
            Case UltimateNumbersTableFields.Exponential
                theType = FieldType.String
        End Select

        Return theType
    End Function

    Public Function GetValue(index As Integer) As Object Implements ILogParserInputContext.GetValue
        Try
            Select Case (index)
                Case UltimateNumbersTableFields.RecordNumber
                    Return m_currentRecord
                Case UltimateNumbersTableFields.Number
                    Return m_currentNumber
                Case UltimateNumbersTableFields.Formatted
                    Return m_currentNumber.ToString("#,##0", m_TheCulture)
                Case UltimateNumbersTableFields.Ordinal
                    ' If Ordinalize throws, control leaves the Select and the function returns
                    ' Nothing.
                    Try
                        Return CInt(m_currentNumber).Ordinalize(m_TheCulture)
                    Catch ex As Exception
                    End Try
                Case UltimateNumbersTableFields.Words
                    Return m_currentNumber.ToWords(m_TheCulture)
                Case UltimateNumbersTableFields.OrdinalWords
                    ' CInt throws OverflowException for numbers outside the Int32 range; the outer
                    ' Catch turns that into Nothing. For example, 3000000000 gives Nothing for
                    ' Ordinal, OrdinalWords, Roman, Metric and ByteSize, while Number, Hex and
                    ' Currency still work.
                    Return CInt(m_currentNumber).ToOrdinalWords(m_TheCulture)
                Case UltimateNumbersTableFields.IsEven
                    If m_currentNumber Mod 2 = 0 Then
                        Return 1
                    Else
                        Return 0
                    End If
                Case UltimateNumbersTableFields.IsOdd
                    If m_currentNumber Mod 2 <> 0 Then
                        Return 1
                    Else
                        Return 0
                    End If
                Case UltimateNumbersTableFields.Hex
                    ' For a negative Long, "X" gives the 64-bit two's-complement digits, so -1
                    ' becomes FFFFFFFFFFFFFFFF; the octal and binary conversions below work the
                    ' same way.
                    Return m_currentNumber.ToString("X")
                Case UltimateNumbersTableFields.Octal
                    Return Convert.ToString(m_currentNumber, 8)
                Case UltimateNumbersTableFields.Binary
                    Return Convert.ToString(m_currentNumber, 2)
                Case UltimateNumbersTableFields.Roman
                    ' Zero and negative numbers take the branch with the minus prefix.
                    If m_currentNumber > 0 Then
                        Return CInt(System.Math.Abs(m_currentNumber)).ToRoman
                    Else
                        Return "-" + CInt(System.Math.Abs(m_currentNumber)).ToRoman
                    End If
                Case UltimateNumbersTableFields.Metric
                    Return CInt(m_currentNumber).ToMetric(True, False, 2).ApplyCase(Humanizer.LetterCasing.Title)
                Case UltimateNumbersTableFields.ByteSize
                    Return CInt(m_currentNumber).Bytes().Humanize("0.##", m_TheCulture)
                Case UltimateNumbersTableFields.Currecny
                    Return m_currentNumber.ToString("C", m_TheCulture)
                Case UltimateNumbersTableFields.Percent
                    ' The "P" format multiplies by 100, so dividing first makes 50 show as 50% and
                    ' not 5,000%.
                    Return (m_currentNumber / 100.0).ToString("P", m_TheCulture)
                Case UltimateNumbersTableFields.Exponential
                    Return m_currentNumber.ToString("E", m_TheCulture)
            End Select
        Catch ex As Exception
            ' Any failure while making a column value is swallowed, and that cell becomes Nothing.
            If System.Diagnostics.Debugger.IsAttached Then
            End If
        End Try

        ' Also reached for an index that matches no field.
        Return Nothing
    End Function

    Public Sub OpenInput(from As String) Implements ILogParserInputContext.OpenInput
        ' A blank argument or DEFAULT keeps the current property values. Otherwise the argument is
        ' "from,to,step", with each part trimmed of spaces and single quotes, so "'10', 1, 3" sets
        ' From=10, To=1, Step=3. Parts left out keep their current values, and a part that isn't a
        ' number makes Long.Parse throw out of this method.
        If Not (String.IsNullOrWhiteSpace(from) OrElse from.Equals("DEFAULT", StringComparison.InvariantCultureIgnoreCase)) Then
            Dim params As String() = from.Split(","c)
            If params.Count >= 1 Then Me.From = Long.Parse(params(0).Trim(" "c, "'"c))
            If params.Count >= 2 Then Me.[To] = Long.Parse(params(1).Trim(" "c, "'"c))
            If params.Count >= 3 Then Me.[Step] = Long.Parse(params(2).Trim(" "c, "'"c))
        End If

        ' Only the size of the step is kept; the direction comes from comparing From with To. A
        ' zero step would never move the counter, so it becomes 1.
        Me.[Step] = Math.Abs(Me.[Step])
        If Me.[Step] = 0 Then Me.[Step] = 1

        ' The comparison ignores case and surrounding spaces and uses CultureInfo.CurrentCulture;
        ' any other value must be a culture name that CultureInfo accepts.
        If Me.Culture.ToUpper.Trim = "CURRENT" Then
            m_TheCulture = System.Globalization.CultureInfo.CurrentCulture
        Else
            m_TheCulture = New System.Globalization.CultureInfo(Me.Culture.Trim)
        End If

        ' The counter starts one step outside the range so that the first ReadRecord lands exactly
        ' on From.
        If Me.From <= Me.To Then
            m_currentNumber = Me.From - Me.Step
        Else
            m_currentNumber = Me.From + Me.Step
        End If

        m_currentRecord = 0
    End Sub

    ''' <summary>
    ''' Returns False once the next step would pass To, and otherwise advances one step
    ''' and counts the row. For From=1, To=3: 0→1, 1→2, 2→3, then 3+1 is beyond 3, giving three
    ''' rows.
    ''' </summary>
    Public Function ReadRecord() As Boolean Implements ILogParserInputContext.ReadRecord
        If Me.From <= Me.To Then
            If m_currentNumber + Me.Step > Me.To Then Return False
            m_currentRecord += 1
            m_currentNumber += Me.Step
        Else
            ' Descending case: From=10, To=1, Step=3 starts at 13 and yields 10, 7, 4 and 1, then
            ' 1-3=-2 is below 1, so four rows are read.
            If m_currentNumber - Me.Step < Me.To Then Return False
            m_currentRecord += 1
            m_currentNumber -= Me.Step
        End If
        Return True
    End Function
End Class
