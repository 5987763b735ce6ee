Imports System.Data.SqlClient

Namespace Services
''' <summary>
''' Reads the time from the database server rather than the local clock.
''' </summary>
Public Class SqlDateTimeService
    Implements IDateTimeService
    Public Property ConnectionString As String = ""
    Private m_cmd As SqlCommand

    Public Function GetDate() As Date Implements IDateTimeService.GetDate
        Return GetTime.Date
    End Function

    Public Function GetTime() As Date Implements IDateTimeService.GetTime
        ' The first call opens a connection with the current ConnectionString and caches the
        ' command, so later calls reuse that connection and ignore later ConnectionString changes.
        If (m_cmd Is Nothing) Then
            Dim conn As New SqlConnection(ConnectionString)
            conn.Open()
            m_cmd = conn.CreateCommand()
            m_cmd.CommandText = "select getdate()"
        End If
        Return m_cmd.ExecuteScalar()
    End Function
End Class
End Namespace
