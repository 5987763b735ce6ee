' Reports exceptions to the user at three levels: application error, warning and debug. Each
' report is logged, turned into a readable message, and then either shown in a message box or
' logged as well. Messages also carry any exceptions waiting on the global exception stack, which
' is emptied each time a message is built. All handlers share one lock, so reports from several
' threads come one at a time. A failure inside a handler is logged as fatal and rethrown only in
' debug mode.
Namespace Services.RunningApplication


Public Class ExceptionHandlersWithMsgBoxes
    Implements IExceptionHandlers
#Region "Error Reporting"
    ''' <summary>
    ''' Shared across instances, so even separate handler objects never show two dialogs at once.
    ''' </summary>
    Private Shared _syncObject As New Object
#Region "Private Properties"
    Private ReadOnly Property DebugMode As Boolean
        Get
            Return CommonServiceProviders.AppContext.DebugMode
        End Get

    End Property
#End Region
#Region "Public Properties"
    Public Shared Property DisableWaringDialogBox As Boolean = False
#End Region 'Public properties

    ''' <summary>
    ''' Exceptions of type HandledException, or whose message carries the application-handled
    ''' marker, are only logged, never shown.
    ''' </summary>
    Private Function ShouldShowMessageBox(ex As Exception) As Boolean
        'Where we need not show the user any message box with error data
        If TypeOf ex Is AlreLor.Utilities.HandledException Then
            Return False
        End If
        If ex.Message.IndexOf("[APPLICATION HANDLED EXCEPTION]: ") >= 0 Then
            Return False
        End If
        Return True
    End Function
    Private ReadOnly Property GlobalExceptionStackService As IGlobalExceptionStack
        Get
            Return GlobalExcStackReportingException.GlobalExceptionStackService
        End Get
    End Property
    ''' <summary>
    ''' Creates a string from the exception stack to be displayed to a user 
    ''' </summary>
    ''' <param name="err"></param>
    ''' <param name="exc"></param>
    ''' <returns></returns>
    Private Function BuildErrorMessage(err As String, exc As Exception) As String
        Dim errMessage As New System.Text.StringBuilder()
        ' With context text, the message reads as that text, a line break, then "Error: " and the
        ' exception text. For example, "Load failed" with message "Bad input" gives "Load failed",
        ' then "Error: Bad input".
        If Not String.IsNullOrEmpty(err) Then
            errMessage.AppendLine(err)
            errMessage.Append("Error: ")
        End If
        ' Debug mode shows type, message and stack trace; otherwise only the message is shown.
        If DebugMode Then
            errMessage.Append(exc.ToString())
        Else
            Dim typeName = exc.[GetType]().FullName
            Dim errText = exc.Message
            ' The type is matched by name, so no reference to the SQLite assembly is needed. Text
            ' from the first "--->" on is dropped and the plugin exception name is removed. E.g.
            ' "Bad input" + vbCrLf +
            ' "AlreLor.LogParser.InputFormats.LogparserCustomPluginException ---> ..." becomes
            ' "Bad input ".
            If typeName = "System.Data.SQLite.SQLiteException" Then
                If errText.IndexOf("--->") >= 0 Then
                    errText = errText.Substring(0, errText.IndexOf("--->")).Replace(vbCrLf & "AlreLor.LogParser.InputFormats.LogparserCustomPluginException", "")
                End If
            End If
            errMessage = errMessage.Append(errText)
        End If

        Dim i As Integer = 1

        If Me.GlobalExceptionStackService IsNot Nothing Then
            errMessage.AppendLine()

            If Me.GlobalExceptionStackService.Exceptions.Count() > 0 Then
                ' GetBaseException unwraps an AggregateException only while it holds exactly one
                ' inner exception. So one pending exception is shown by its own innermost message,
                ' while two or more show the aggregate's generic message.
                Dim exs As New AggregateException(Me.GlobalExceptionStackService.Exceptions)
                If DebugMode Then
                    errMessage.AppendLine(exs.GetBaseException().ToString())
                Else
                    errMessage.AppendLine(exs.GetBaseException().Message)
                End If
                GlobalExcStackReportingException.GlobalExceptionStackService?.Exceptions.Clear()
            End If

            ' Clearing after each build means a pending exception appears in at most one message.
            Me.GlobalExceptionStackService.Exceptions.Clear()
        End If

        Return errMessage.ToString()
    End Function

    Public Overridable Sub HandleAppException(err As String, exc As Exception) Implements IExceptionHandlers.HandleAppException
        Try
            SyncLock _syncObject
                ' Logged before the message is built, so the record exists even if building or
                ' showing fails.
                CommonServiceProviders.Logger.Error("Application Exception Handlers: " + err, exc)
                Dim errMessage As String = BuildErrorMessage(err, exc)
                If (Me.ShouldShowMessageBox(exc)) Then

                    If Debugger.IsAttached Then
                        errMessage = errMessage & vbCrLf & "IN DEV-DEBUG MODE ONLY: " & exc.ToString()
                    End If
                    ' Message box logging is switched off while the box is shown, since the
                    ' exception was already logged above, and is then restored to its earlier
                    ' setting.
                    Dim olog As Boolean = CommonServiceProviders.MessageBox.LogMessages
                    CommonServiceProviders.MessageBox.LogMessages = False

                    CommonServiceProviders.MessageBox.ShowError(errMessage, "")

                    CommonServiceProviders.MessageBox.LogMessages = olog
                Else
                    ' Exceptions that are not shown still have the built message, with any pending
                    ' stack entries, written to the error log.
                    CommonServiceProviders.Logger.Error(errMessage)
                End If
            End SyncLock
        Catch ex As Exception
            ' Handler failures are logged as fatal and kept from the caller unless DebugMode is
            ' on.
            CommonServiceProviders.Logger.Fatal("Unknown Error in Application Exception Handlers: " + err + vbCrLf + exc.ToString(), ex)
            If DebugMode Then
                CommonServiceProviders.Logger.Fatal("FOR DEBUG: ERROR IN APPLICATIOON EXCEPTION HANDLER: " + ex.ToString() + vbCrLf + err + vbCrLf + err.ToString())
                Throw
            End If
        End Try
    End Sub

    Public Overridable Sub HandleAppException(exc As Exception) Implements IExceptionHandlers.HandleAppException
        Try
            ' If the handler rethrows, which happens only in debug mode, the failure is shown in a
            ' plain MsgBox.
            Me.HandleAppException("", exc)
        Catch ex As Exception
            MsgBox("FATAL: " + ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same flow as HandleAppException at warning level, using a warning box and
    ''' without the debugger-only details.
    ''' </summary>
    Public Sub HandleWarningException(warn As String, exc As Exception) Implements IExceptionHandlers.HandleWarningException
        Try
            SyncLock _syncObject
                CommonServiceProviders.Logger.Warning("Application Exception Handlers: " + warn, exc)
                Dim errMessage As String = BuildErrorMessage(warn, exc)
                If (Me.ShouldShowMessageBox(exc)) Then
                    Dim olog As Boolean = CommonServiceProviders.MessageBox.LogMessages
                    CommonServiceProviders.MessageBox.LogMessages = False
                    CommonServiceProviders.MessageBox.ShowWarning(errMessage, "")
                    CommonServiceProviders.MessageBox.LogMessages = olog
                Else
                    CommonServiceProviders.Logger.Warning(errMessage)
                End If

            End SyncLock
        Catch ex As Exception
            CommonServiceProviders.Logger.Fatal("Unknown Error in Application Exception Handlers: " + warn + vbCrLf + exc.ToString(), ex)
            If DebugMode Then
                CommonServiceProviders.Logger.Fatal("FOR DEBUG: ERROR IN APPLICATIOON EXCEPTION HANDLER: " + ex.ToString() + vbCrLf + warn + vbCrLf + Err.ToString())
                Throw
            End If
        End Try
    End Sub

    Public Sub HandleWarningException(exc As Exception) Implements IExceptionHandlers.HandleWarningException
        Try
            Me.HandleWarningException("", exc)
        Catch ex As Exception
            MsgBox("FATAL: " + ex.ToString())
        End Try
    End Sub
    Public Overridable Sub HandleDebugException(msgDebug As String, exc As Exception) Implements IExceptionHandlers.HandleDebugException
        Try
            SyncLock _syncObject
                CommonServiceProviders.Logger.Debug("Application Exception Handlers: " + msgDebug, exc)
                Dim errMessage As String = BuildErrorMessage(msgDebug, exc)
                ' A debug report reaches the user only in DebugMode; in every other case the
                ' message goes to the debug log.
                If DebugMode AndAlso Me.ShouldShowMessageBox(exc) Then
                    Dim olog As Boolean = CommonServiceProviders.MessageBox.LogMessages
                    CommonServiceProviders.MessageBox.LogMessages = False
                    CommonServiceProviders.MessageBox.ShowError(errMessage, "")
                    CommonServiceProviders.MessageBox.LogMessages = olog
                Else
                    CommonServiceProviders.Logger.Debug(errMessage)
                End If

            End SyncLock
        Catch ex As Exception
            CommonServiceProviders.Logger.Fatal("Unknown Error in Application Exception Handlers: " + msgDebug + vbCrLf + exc.ToString(), ex)
            If DebugMode Then
                CommonServiceProviders.Logger.Fatal("FOR DEBUG: ERROR IN APPLICATIOON EXCEPTION HANDLER: " + ex.ToString() + vbCrLf + msgDebug + vbCrLf + Err.ToString())
                Throw
            End If
        End Try
    End Sub

    Public Overridable Sub HandleDebugException(exc As Exception) Implements IExceptionHandlers.HandleDebugException
        Try
            Me.HandleDebugException("", exc)
        Catch ex As Exception
            MsgBox("FATAL: " + ex.ToString())
        End Try
    End Sub
#End Region
End Class
End Namespace
