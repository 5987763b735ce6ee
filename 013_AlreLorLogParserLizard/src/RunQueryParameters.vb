''' <summary>
''' Holds the settings for a query run: a bitmask of output and behaviour options, plus the output
''' folder, file name, commands and auto-run timing. Callers set or clear bits with SetRunFlags and
''' test them with CheckRunFlags. Validate returns the first problem as a message, or an empty
''' string when all checks pass.
''' </summary>
Public Class RunQueryParameters

   Public Property Flags As Int64 = 0
   Public ReadOnly Property WillSaveFile() As Boolean
      Get
         ' True when any bit other than OpenSavedFiles is set, so SendEmail or
         ' SuppressMessageBoxes alone also counts as saving.
         Return (Flags And Not RunQueryParametersFlags.OpenSavedFiles) <> 0
      End Get
   End Property

   Public Property OutputFolder As String = ""
   Public Property OutputFileName As String = ""
   Public Property RunThisCommandAfterEachFileIsCreated As String = ""
   Public Property RunThisCommandAfterAllQueriesExec As String = ""
   Public Property Run As Boolean = False

   Public Property RunWebServer As Boolean = False

   Public Property AutoRun As Boolean = False
   Public Property AutoRunIntervalInSec As Integer = 600
   Public Property AutoRunStopAfter As Integer = -1
   Public Property AutoRunStopOnError As Boolean = True

   Public Property GridDoubleClickCommand As String = ""

   Public Function Validate() As String
      If OutputFolder = "" Then
         If WillSaveFile Then
            Return "Please set the output folder for the output files"
         End If
      End If
      ' The folder check runs first, so only one message is returned even when both checks fail.
      If AutoRun AndAlso AutoRunIntervalInSec <= 0 Then
         Return "Please set Auto Run interval > 0"
      End If
      Return ""
   End Function

   <Flags>
   Public Enum RunQueryParametersFlags As Long
      SaveGridToXlsx = 1 << 0
      SaveGridToXls = 1 << 1

      SaveToPDF = 1 << 2
      SaveToWordRTF = 1 << 3
      SaveToHTML = 1 << 4
      SaveToMHT = 1 << 5
      SaveToXlsx = 1 << 6
      SaveToXls = 1 << 7
      SaveToTSV = 1 << 8
      SaveToCSV = 1 << 9
      SaveToXML = 1 << 10
      SaveToTextFile = 1 << 11

      SaveChartImage = 1 << 12
      SaveDashboardImage = 1 << 13

      SaveDashboardPdf = 1 << 14
      SaveReportPdf = 1 << 15
      SaveReportRtf = 1 << 16

      OpenSavedFiles = 1 << 21
      SendEmail = 1 << 22
      DontSaveEmptyReports = 1 << 23

      AppendDateToFolderName = 1 << 24
      ''' <summary>
      ''' Composite members include their base bit, e.g. 2^25 + 2^24 = 50331648, so setting
      ''' date-time also sets date-only.
      ''' </summary>
      AppendDateTimeToFolderName = (1 << 25) + AppendDateToFolderName
      AppendDateToFileName = 1 << 26
      AppendDateTimeToFileName = (1 << 27) + AppendDateToFileName
      CloseWindowOnFinish = 1 << 29
      CloseApplicationOnFinish = (1 << 30) + CloseWindowOnFinish

      ''' <summary>
      ''' 1L keeps this a single positive bit; an Integer shift by 31 would be negative and
      ''' sign-extend into the Long.
      ''' </summary>
      SuppressMessageBoxes = 1L << 31
   End Enum

   Public Sub SetRunFlags(flag As RunQueryParametersFlags, val As Boolean)
      If val Then
         Me.Flags = Me.Flags Or flag
      Else
         Me.Flags = Me.Flags And Not flag
      End If
   End Sub
   Public Function CheckRunFlags(flag As RunQueryParametersFlags) As Boolean
      ' Every bit of flag must be set, so CloseApplicationOnFinish needs bits 29 and 30 both, and
      ' a flag of 0 returns True.
      If (Me.Flags And flag) = flag Then
         Return True
      Else
            Return False
      End If
   End Function
   Public Shared Function CheckRunFlags(RunParameters As RunQueryParameters, flag As RunQueryParametersFlags) As Boolean
      ' Returns False when RunParameters is Nothing.
      If (RunParameters IsNot Nothing) AndAlso (RunParameters.Flags And flag) = flag Then
         Return True
      End If
      Return False
   End Function
End Class
