' Runs a PowerShell script in a new local runspace and turns its output into a DataTable. By
' default the pipeline ends with Out-String, and the resulting console text is split into one row
' per line in a single "Console Out" column. With ObjectsToDataTable set, the raw result objects
' are converted instead. Any pipeline error goes to the main form's output pane, and an empty
' table is returned.
#Region " Imports "

Imports System.Management.Automation
Imports System.Management.Automation.Runspaces
Imports System.Text

Imports AlreLor.Extensions


#End Region


Public Class PowerShellDataSource

    Inherits OtherDataSourceBase

#Region " Properties "

    ''' <summary>
    ''' Whether to ignore empty lines in output
    ''' </summary>
    Public Property IgnoreEmptyLines As Boolean = True

    ''' <summary>
    ''' Whether to convert all output objects to DataTable.
    ''' </summary>
    Public Property ObjectsToDataTable As Boolean = False

    ''' <summary>
    ''' Either to print raw console output to Debug Window
    ''' </summary>
    Public Property WriteOutputToDebugWindow As Boolean = False

#End Region

#Region " Methods "

    Public Overrides Function GetData(ByVal Command As String) As Object

        Using PsRunspace As Runspace = RunspaceFactory.CreateRunspace()

            PsRunspace.Open()

            Dim PsPipeline As Pipeline = PsRunspace.CreatePipeline()
            PsPipeline.Commands.AddScript(Command)

            ' Out-String renders the objects as the console would, so the results become formatted
            ' text rather than objects.
            If Not Me.ObjectsToDataTable Then PsPipeline.Commands.Add("Out-String")

            Dim PsResults As ICollection(Of PSObject) = PsPipeline.Invoke()
            PsRunspace.Close()

            If PsPipeline.Error.Count > 0 Then
                GlobalAppProperties.AppForms?.AppMainForm?.Output.AppendErrorLine(
                    String.Join(Environment.NewLine, PsPipeline.Error.ReadToEnd())
                )
            Else
                Dim PsResultText As New StringBuilder()

                For Each ResultObject As PSObject In PsResults
                    PsResultText.AppendLine(ResultObject.ToString)
                Next

                If WriteOutputToDebugWindow Then
                    GlobalAppProperties.AppForms?.AppMainForm?.Output.AppendLine(
                              PsResultText.ToString(), Nothing
                        )
                End If

                If Me.ObjectsToDataTable Then Return PsResults.ToDataTable("Powershell Output")

                ' Splitting on carriage return leaves each line feed on the next piece, and Trim
                ' removes it. Example: "a\r\n\r\nb\r\n" splits to "a", "\n", "\nb" and "\n", which
                ' trim to "a", "", "b" and "". While IgnoreEmptyLines is True, only "a" and "b"
                ' become rows.
                Dim lines As String() = PsResultText.ToString().Split(ControlChars.Cr)

                Dim DtResultData As New Data.DataTable("Powershell Output")

                DtResultData.Columns.Add("Console Out")

                For Each line As String In lines
                    If line.Trim() <> "" OrElse Me.IgnoreEmptyLines = False Then DtResultData.Rows.Add(line.Trim())
                Next

                Return DtResultData

            End If

        End Using

        ' Reached only when the pipeline reported errors.
        Return New Data.DataTable

    End Function

#End Region

End Class
