' Writes log messages into an output-window control and picks the append method by message type.
' It overrides Write from LoggerBase and holds the target control, which can be swapped through
' OutputWindow.
Imports AlreLor.Services

Namespace Services
    Public Class DevexpressOutputWindowConrolLogger
        Inherits AlreLor.Services.Logging.LoggerBase

        Private m_OutputWindow As ucOutputWindow
        Public Property OutputWindow As ucOutputWindow
            Get
                Return m_OutputWindow
            End Get
            Set(value As ucOutputWindow)
                m_OutputWindow = value
            End Set
        End Property

        Public Sub New(OutputWindow As ucOutputWindow)
            m_OutputWindow = OutputWindow
        End Sub

#Region "ILogger interface"
        Public Overrides Sub Write(ByVal type As AlreLor.Services.ILogger.MessageType, ByVal Message As String, Optional ByVal Exception As System.Exception = Nothing)
            Try
                ' The line is the upper-cased type, a colon, the local time as yyyy-MM-dd
                ' HH:mm:ss, then PrepareMessage applied to the message plus ': ' and the exception
                ' message when an exception is given. For example, Warning with 'Disk low' and an
                ' exception 'Access denied' passes 'Disk low: Access denied' to PrepareMessage,
                ' after the 'WARNING: ' prefix and the time.
                Dim result As String = type.ToString.ToUpper & ": " & System.DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss ") & PrepareMessage(type, If(String.IsNullOrEmpty(Message), "", Message) & If(Exception Is Nothing, "", ": " + Exception.Message))
                If Not String.IsNullOrEmpty(result) Then
                    ' Write result to output window.
                    Select Case type
                        Case AlreLor.Services.ILogger.MessageType.Debug
                            m_OutputWindow.AppendDebugLine(result)
                        Case AlreLor.Services.ILogger.MessageType.Info
                            m_OutputWindow.AppendInformationLine(result)
                        Case AlreLor.Services.ILogger.MessageType.Warning
                            m_OutputWindow.AppendWarningLine(result)
                        Case AlreLor.Services.ILogger.MessageType.ReportProgress
                            ' ReportProgress lines use the named style 'RedBold'; error lines get
                            ' a '***** ' prefix.
                            m_OutputWindow.AppendLine(result, "RedBold")
                        Case AlreLor.Services.ILogger.MessageType.[Error]
                            m_OutputWindow.AppendErrorLine("***** " & result)
                        Case Else
                            m_OutputWindow.AppendLine(result)
                    End Select
                End If
            Catch ex As Exception
                ' Failures are swallowed unless a debugger is attached, including the case where
                ' OutputWindow is Nothing.
                If System.Diagnostics.Debugger.IsAttached Then Throw
            End Try
        End Sub
#End Region
    End Class
End Namespace
