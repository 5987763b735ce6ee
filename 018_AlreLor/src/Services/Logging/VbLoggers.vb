Imports AlreLor.TextUtils
Imports log4net
Imports System.Diagnostics
Imports System.Windows.Forms
Imports System.Collections.Concurrent

Namespace Services.Logging
''' <summary>
''' Funnels every convenience method into the single abstract Write(type, ...) overload, so a
''' subclass only needs to implement that one method to receive all levels.
''' </summary>
Public MustInherit Class LoggerBase : Implements ILogger
    Public MustOverride Sub Write(type As ILogger.MessageType, Message As String, Optional Exception As Exception = Nothing) Implements ILogger.Write
    ''' <summary>
    ''' The untyped overload picks the level from the exception: Info when none is given, Error
    ''' otherwise. MultiLogger and NullLogger override it.
    ''' </summary>
    Public Overridable Sub Write(Message As String, Optional Exception As Exception = Nothing) Implements ILogger.Write
        If (Exception Is Nothing) Then
            Write(ILogger.MessageType.Info, Message, Exception)
        Else
            Write(ILogger.MessageType.Error, Message, Exception)
        End If
    End Sub

    ''' <summary>
    ''' Appends the exception's full ToString (type, message and stack trace) on a new line, then
    ''' passes the whole text to MaskSensitiveInformation along with the replacement line to
    ''' substitute; ConsoleLogger and TraceLogger use this, Log4NetLogger does not.
    ''' </summary>
    Protected Overridable Function PrepareMessage(type As ILogger.MessageType, Message As String, Optional Exception As Exception = Nothing) As String
        Dim msg = Message & If(Exception Is Nothing, "", vbCrLf & Exception.ToString)
        msg = TextHelpers.MaskSensitiveInformation(msg, "**** THE LINE IS REMOVED. MAY CONTAIN SENSITIVE INFORMATION ****")
        Return msg
    End Function

    Public Sub Info(Message As String, Optional Exception As Exception = Nothing) Implements ILogger.Info
        Write(ILogger.MessageType.Info, Message, Exception)
    End Sub

    ''' <summary>
    ''' Exception overloads use the exception's Message as the text and also pass the exception
    ''' itself; a Nothing argument throws before Write is reached.
    ''' </summary>
    Public Sub Info(Exception As Exception) Implements ILogger.Info
        Write(ILogger.MessageType.Info, Exception.Message, Exception)
    End Sub

    Public Sub Debug(Exception As Exception) Implements ILogger.Debug
        Write(ILogger.MessageType.Debug, Exception.Message, Exception)
    End Sub

    Public Sub Debug(Message As String, Optional Exception As Exception = Nothing) Implements ILogger.Debug
        Write(ILogger.MessageType.Debug, Message, Exception)
    End Sub

    Public Sub [Error](Exception As Exception) Implements ILogger.Error
        Write(ILogger.MessageType.Error, Exception.Message, Exception)
    End Sub

    Public Sub [Error](Message As String, Optional Exception As Exception = Nothing) Implements ILogger.Error
        Write(ILogger.MessageType.Error, Message, Exception)
    End Sub

    Public Sub Fatal(Exception As Exception) Implements ILogger.Fatal
        Write(ILogger.MessageType.Fatal, Exception.Message, Exception)
    End Sub

    Public Sub Fatal(Message As String, Optional Exception As Exception = Nothing) Implements ILogger.Fatal
        Write(ILogger.MessageType.Fatal, Message, Exception)
    End Sub

    Public Sub ReportProgress(Exception As Exception) Implements ILogger.ReportProgress
        Write(ILogger.MessageType.ReportProgress, Exception.Message, Exception)
    End Sub

    Public Sub ReportProgress(Message As String, Optional Exception As Exception = Nothing) Implements ILogger.ReportProgress
        Write(ILogger.MessageType.ReportProgress, Message, Exception)
    End Sub

    Public Sub Warning(Exception As Exception) Implements ILogger.Warning
        Write(ILogger.MessageType.Warning, Exception.Message, Exception)
    End Sub

    Public Sub Warning(Message As String, Optional Exception As Exception = Nothing) Implements ILogger.Warning
        Write(ILogger.MessageType.Warning, Message, Exception)
    End Sub
End Class

''' <summary>
''' Decouples callers from the wrapped logger: Write only enqueues, and one background task drains
''' the queue into Logger, so the wrapped logger is called from one thread at a time.
''' </summary>
Public Class ThreadSafeLogger : Inherits LoggerBase : Implements IDisposable
    ''' <summary>
    ''' One queued call, captured with its level, text and exception.
    ''' </summary>
    Private Class LogMessage
        Public Type As ILogger.MessageType = ILogger.MessageType.Info
        Public Message As String = ""
        Public Exception As Exception = Nothing
    End Class
    ''' <summary>
    ''' Created in RunWorker before the task starts, so Write can enqueue from any thread right
    ''' after construction.
    ''' </summary>
    Private m_Messages As ConcurrentQueue(Of LogMessage) = Nothing

    ''' <summary>
    ''' Can be replaced at any time; the worker reads it per message, and while it is Nothing,
    ''' dequeued messages are dropped.
    ''' </summary>
    Public Property Logger As ILogger = Nothing
    Private m_Cancel As Boolean = False
    ''' <summary>
    ''' Set while a batch is being drained and cleared when the queue runs empty.
    ''' </summary>
    Private m_Writting As Boolean = False
    Private m_Worker As Task = Nothing
    Public Sub New(logger As ILogger)
        Me.Logger = logger
        RunWorker()
    End Sub

    ''' <summary>
    ''' Polls the queue: drains everything present, then sleeps 10 ms before checking again, until
    ''' m_Cancel is set. A message therefore waits about one sleep interval plus the time of the
    ''' messages ahead of it.
    ''' </summary>
    Private Sub RunWorker()
        m_Messages = New ConcurrentQueue(Of LogMessage)
        m_Worker = Task.Run(Sub()
                     Do Until m_Cancel = True
                         Dim msg As LogMessage
                         While m_Messages.TryDequeue(msg)
                             Try
                                 If (m_Writting = False) Then
                                     m_Writting = True
                                 End If
                                 If (Logger IsNot Nothing) Then
                                     Logger.Write(msg.Type, msg.Message, msg.Exception)
                                 End If
                             Catch ex As Exception
                                 If (Debugger.IsAttached) Then
                                     Throw
                                 End If
                             End Try
                         End While
                         If (m_Writting = True) Then
                             m_Writting = False
                         End If
                         System.Threading.Thread.Sleep(10)
                     Loop

                 End Sub)
    End Sub

    ''' <summary>
    ''' Only enqueues, so the caller never blocks on the underlying logger; messages are written
    ''' later, in enqueue order, by the worker.
    ''' </summary>
    Public Overrides Sub Write(type As ILogger.MessageType, Message As String, Optional Exception As Exception = Nothing)
        Try
            Dim msg = New LogMessage()
            msg.Type = type
            msg.Message = Message
            msg.Exception = Exception
            m_Messages.Enqueue(msg)

        Catch ex As Exception
            If (Debugger.IsAttached) Then
                Throw
            End If
        End Try
    End Sub

    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Order matters: stop the worker and wait for it first, then flush whatever it left in the
        ' queue on this thread, so queued messages still get written and the two never write at
        ' the same time.
        If Not Me.disposedValue Then
            If disposing Then
            End If

            m_Cancel = True
            If (m_Worker IsNot Nothing) Then
                m_Worker.Wait()
            End If

            Dim msg As LogMessage
            While m_Messages.TryDequeue(msg)
                Try
                    If (Logger IsNot Nothing) Then
                        Logger.Write(msg.Type, msg.Message, msg.Exception)
                    End If
                Catch ex As Exception
                    If (Debugger.IsAttached) Then
                        Throw
                    End If
                End Try
            End While
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

End Class

''' <summary>
''' Fans each call out to every logger in Loggers, in list order; one failing logger does not keep
''' the rest from receiving the message unless a debugger is attached.
''' </summary>
Public Class MultiLogger : Inherits LoggerBase
    Public Property Loggers As List(Of ILogger) = New List(Of ILogger)
    Public Sub AddLogger(logger As ILogger)
        Loggers.Add(logger)
    End Sub

    ''' <summary>
    ''' Overridden so the untyped call reaches each child's own untyped Write, letting each logger
    ''' pick its level instead of this class choosing Info or Error once.
    ''' </summary>
    Public Overrides Sub Write(Message As String, Optional Exception As Exception = Nothing)
        For Each logger In Loggers
            Try
                logger.Write(Message, Exception)
            Catch ex As Exception
                If (Debugger.IsAttached) Then
                    Throw
                End If
            End Try
        Next
    End Sub

    Public Overrides Sub Write(type As ILogger.MessageType, Message As String, Optional Exception As Exception = Nothing)
        For Each logger In Loggers
            Try
                logger.Write(type, Message, Exception)
            Catch ex As Exception
                If (Debugger.IsAttached) Then
                    Throw
                End If
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Finds the MultiLogger behind CommonServiceProviders.Logger, looking either at the logger
    ''' itself or one ThreadSafeLogger wrapper deep; any other arrangement returns Nothing.
    ''' </summary>
    Public Shared Function GetCurrentMultiLogger() As MultiLogger
        If (TypeOf CommonServiceProviders.Logger Is MultiLogger) Then
            Return CType(CommonServiceProviders.Logger, MultiLogger)
        ElseIf TypeOf CommonServiceProviders.Logger Is ThreadSafeLogger AndAlso TypeOf CType(CommonServiceProviders.Logger, ThreadSafeLogger).Logger Is MultiLogger Then
            Return CType(CType(CommonServiceProviders.Logger, ThreadSafeLogger).Logger, MultiLogger)
        End If
        Return Nothing
    End Function
End Class

''' <summary>
''' Discards everything; it overrides both Write overloads, so every convenience method becomes a
''' no-op.
''' </summary>
Public Class NullLogger : Inherits LoggerBase
    Public Overrides Sub Write(Message As String, Optional Exception As Exception = Nothing)
    End Sub

    Public Overrides Sub Write(type As ILogger.MessageType, Message As String, Optional Exception As Exception = Nothing)
    End Sub
End Class

Public Class ConsoleLogger : Inherits LoggerBase
    ''' <summary>
    ''' Saves and restores the console foreground color around a single line, so later console
    ''' output keeps its color.
    ''' </summary>
    Private Sub WriteLineInCollor(s As String, Optional c As ConsoleColor = ConsoleColor.Gray)
        Dim oldColor As ConsoleColor = Console.ForegroundColor
        Console.ForegroundColor = c
        Console.WriteLine(s)
        Console.ForegroundColor = oldColor
    End Sub

    ''' <summary>
    ''' Picks a color per level, from dark gray for ReportProgress to magenta for Fatal; every level
    ''' except ReportProgress is prefixed with a yyMMddHHmmss stamp, twelve digits giving two each
    ''' for year, month, day, hour, minute and second, then a space.
    ''' </summary>
    Public Overrides Sub Write(type As ILogger.MessageType, Message As String, Optional Exception As Exception = Nothing)
        Try
            Select Case type
                Case ILogger.MessageType.ReportProgress
                    WriteLineInCollor(PrepareMessage(type, Message, Exception), ConsoleColor.DarkGray)
                Case ILogger.MessageType.Debug
                    WriteLineInCollor(DateTime.Now.ToString("yyMMddHHmmss ") & PrepareMessage(type, Message, Exception), ConsoleColor.Gray)
                Case ILogger.MessageType.Info
                    WriteLineInCollor(DateTime.Now.ToString("yyMMddHHmmss ") & PrepareMessage(type, Message, Exception), ConsoleColor.White)
                Case ILogger.MessageType.Warning
                    WriteLineInCollor(DateTime.Now.ToString("yyMMddHHmmss ") & PrepareMessage(type, Message, Exception), ConsoleColor.Yellow)
                Case ILogger.MessageType.Error
                    WriteLineInCollor(DateTime.Now.ToString("yyMMddHHmmss ") & PrepareMessage(type, Message, Exception), ConsoleColor.Red)
                Case ILogger.MessageType.Fatal
                    WriteLineInCollor(DateTime.Now.ToString("yyMMddHHmmss ") & PrepareMessage(type, Message, Exception), ConsoleColor.Magenta)
                Case Else
                    WriteLineInCollor(DateTime.Now.ToString("yyMMddHHmmss ") & PrepareMessage(type, Message, Exception), ConsoleColor.White)
            End Select
            ' A blank line after each entry separates multi-line messages such as stack traces.
            Console.WriteLine()
        Catch ex As Exception
            If (Debugger.IsAttached) Then
                Throw
            End If
        End Try
    End Sub
End Class

''' <summary>
''' Forwards to a log4net ILog with levels mapped one to one; the message and exception are passed
''' as they are, without PrepareMessage, leaving formatting to the log4net configuration.
''' </summary>
Public Class Log4NetLogger : Inherits LoggerBase
    Private ReadOnly m_log As ILog = Nothing

    Public Sub New()
        ' The logger name selects which log4net configuration applies.
        m_log = LogManager.GetLogger("MYLOGGER")
    End Sub

    Public Sub New(logger As String)
        m_log = LogManager.GetLogger(logger)
    End Sub

    Public Overrides Sub Write(type As ILogger.MessageType, Message As String, Optional Exception As Exception = Nothing)
        Try
            Select Case type
                ' ReportProgress has an empty Case, so progress messages are dropped rather than
                ' reaching Case Else.
                Case ILogger.MessageType.ReportProgress
                Case ILogger.MessageType.Debug
                    m_log.Debug(Message, Exception)
                Case ILogger.MessageType.Info
                    m_log.Info(Message, Exception)
                Case ILogger.MessageType.Warning
                    m_log.Warn(Message, Exception)
                Case ILogger.MessageType.Error
                    m_log.Error(Message, Exception)
                Case ILogger.MessageType.Fatal
                    m_log.Fatal(Message, Exception)
                ' Any level not listed above is logged as Info.
                Case Else
                    m_log.Info(Message, Exception)
            End Select
        Catch ex As Exception
            If (Debugger.IsAttached) Then
                Throw
            End If
        End Try
    End Sub
End Class

''' <summary>
''' Routes through System.Diagnostics.Trace, so output goes to whatever trace listeners are
''' configured.
''' </summary>
Public Class TraceLogger : Inherits LoggerBase
    Public Overrides Sub Write(type As ILogger.MessageType, Message As String, Optional Exception As Exception = Nothing)
        Try
            Select Case type
                ' Progress is dropped here, as in Log4NetLogger.
                Case ILogger.MessageType.ReportProgress
                Case ILogger.MessageType.Debug
                    ' Trace.Write's second argument is a category, so debug text appears prefixed
                    ' with DEBUG.
                    Trace.Write(PrepareMessage(type, Message, Exception), "DEBUG")
                Case ILogger.MessageType.Info
                    Trace.TraceInformation(PrepareMessage(type, Message, Exception))
                Case ILogger.MessageType.Warning
                    Trace.TraceWarning(PrepareMessage(type, Message, Exception))
                Case ILogger.MessageType.Error
                    Trace.TraceError(PrepareMessage(type, Message, Exception))
                Case ILogger.MessageType.Fatal
                    ' Trace has no fatal level, so Fatal goes out as an error with a FATAL:
                    ' prefix.
                    Trace.TraceError("FATAL: " & PrepareMessage(type, Message, Exception))
                Case Else
                    Trace.Write(PrepareMessage(type, Message, Exception))
            End Select
        Catch ex As Exception
            If (Debugger.IsAttached) Then
                Throw
            End If
        End Try
    End Sub
End Class
End Namespace
