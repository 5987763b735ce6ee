Imports System.ComponentModel
Imports System.Globalization

''' <summary>
''' Generates one row per date from StartDate to EndDate (inclusive) in steps of StepDays, in
''' either direction. It reads no input. OpenInput takes "start,end,step" or DEFAULT.
''' </summary>
Public Class UltimateDatesTable
    Inherits EnumerableInputContext

    <Category("1. Date range"), Description("First date of the generated rows.")>
    Public Property StartDate As Date = New Date(Date.Today.Year, 1, 1)

    <Category("1. Date range"), Description("Last date (inclusive) of the generated rows.")>
    Public Property EndDate As Date = New Date(Date.Today.Year, 12, 31)

    <Category("1. Date range"), Description("Number of days between rows. The absolute value is used. Default is 1."), DefaultValue(1)>
    Public Property StepDays As Integer = 1

    <Category("2. Localization"), Description("Culture used for month and day names (for example, en-US). Use ""current"" for the current culture."), DefaultValue("en-US")>
    Public Property Culture As String = "en-US"

    Public Overrides Function GetInputTypeCode() As String
        Return "Dates"
    End Function

    Protected Overrides Sub InitValueExtractor()
        ValueExtractor = New InputOutput.ValueExtractors.ObjectPropertiesValueExtractor(GetType(DateRecord))
    End Sub

    Protected Overrides Sub OpenInputImplementation(from As String)
        ' Empty input or DEFAULT keeps the current property values.
        If Not (String.IsNullOrWhiteSpace(from) OrElse from.Trim.Equals("DEFAULT", StringComparison.InvariantCultureIgnoreCase)) Then
            ' Parts are split on commas, trimmed of spaces and single quotes, and read by
            ' position. Missing parts leave their property unchanged, so two parts set StartDate
            ' and EndDate and keep StepDays. Dates parse with the invariant culture, not with
            ' Culture.
            Dim params = from.Split(","c).Select(Function(p) p.Trim(" "c, "'"c)).ToArray()
            If params.Length >= 1 Then StartDate = Date.Parse(params(0), CultureInfo.InvariantCulture)
            If params.Length >= 2 Then EndDate = Date.Parse(params(1), CultureInfo.InvariantCulture)
            If params.Length >= 3 Then StepDays = Integer.Parse(params(2))
        End If
        ' An unknown culture name makes the CultureInfo constructor throw.
        Dim ci = If(Culture.Trim.Equals("current", StringComparison.InvariantCultureIgnoreCase), CultureInfo.CurrentCulture, New CultureInfo(Culture.Trim))
        ' GetDates is an iterator, so StartDate, EndDate and StepDays are read only when the rows
        ' are first enumerated, not here.
        Items = GetDates(ci)
    End Sub

    Private Iterator Function GetDates(ci As CultureInfo) As IEnumerable(Of DateRecord)
        ' The sign comes from the range, not from StepDays, and StepDays = 0 still steps one day.
        ' For example, start on day 10 and end on day 1 of a month with StepDays = -3 gives -3 and
        ' rows on days 10, 7, 4 and 1.
        Dim stepSize = Math.Max(1, Math.Abs(StepDays)) * If(StartDate <= EndDate, 1, -1)
        ' Only the start loses its time of day. EndDate keeps its time, so an end with a time part
        ' still includes its own date going forward but excludes it going backward.
        Dim d = StartDate.Date
        While If(stepSize > 0, d <= EndDate, d >= EndDate)
            Yield New DateRecord(d, ci)
            d = d.AddDays(stepSize)
        End While
    End Function

    Public Class DateRecord
        Public Sub New(d As Date, ci As CultureInfo)
            [Date] = d
            Year = d.Year
            ' Months 1 to 3 give 1. For example, month 5 gives (5 + 2) \ 3 = 2, and month 12 gives
            ' 14 \ 3 = 4.
            Quarter = (d.Month + 2) \ 3
            Month = d.Month
            MonthName = ci.DateTimeFormat.GetMonthName(d.Month)
            Day = d.Day
            ' The enum's integer value, from Sunday = 0 to Saturday = 6.
            DayOfWeek = d.DayOfWeek
            DayName = ci.DateTimeFormat.GetDayName(d.DayOfWeek)
            DayOfYear = d.DayOfYear
            ' Week numbers follow the culture's week rule and first day of the week, so the same
            ' date can get a different number under another culture.
            WeekOfYear = ci.Calendar.GetWeekOfYear(d, ci.DateTimeFormat.CalendarWeekRule, ci.DateTimeFormat.FirstDayOfWeek)
            ' Saturday and Sunday count as the weekend whatever the culture.
            IsWeekend = If(d.DayOfWeek = System.DayOfWeek.Saturday OrElse d.DayOfWeek = System.DayOfWeek.Sunday, 1, 0)
        End Sub

        Public ReadOnly Property [Date] As Date
        Public ReadOnly Property Year As Integer
        Public ReadOnly Property Quarter As Integer
        Public ReadOnly Property Month As Integer
        Public ReadOnly Property MonthName As String
        Public ReadOnly Property Day As Integer
        Public ReadOnly Property DayOfWeek As Integer
        Public ReadOnly Property DayName As String
        Public ReadOnly Property DayOfYear As Integer
        Public ReadOnly Property WeekOfYear As Integer
        Public ReadOnly Property IsWeekend As Integer
    End Class
End Class
