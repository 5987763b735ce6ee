Imports System.Collections.Concurrent

Namespace Services
Public Class GlobalExceptionStack
    Implements IGlobalExceptionStack

    ''' <summary>
    ''' Built on first access to Exceptions; the True argument makes that creation thread-safe, so
    ''' concurrent first readers share one stack.
    ''' </summary>
    Private m_LazyStack As New Lazy(Of Stack(Of Exception))(True)

    ''' <summary>
    ''' Stack(Of T) is not synchronized, so writers lock the stack object itself, as the
    ''' constructors below do.
    ''' </summary>
    Public ReadOnly Property Exceptions As Stack(Of Exception) Implements IGlobalExceptionStack.Exceptions
        Get
            Return m_LazyStack.Value
        End Get
    End Property

    ''' <summary>
    ''' Installs a new instance as the IGlobalExceptionStack provider that
    ''' GlobalExcStackReportingException looks up on each construction.
    ''' </summary>
    Public Shared Sub Register()
        ServiceProviders.Instance.SetProvider(Of IGlobalExceptionStack)(New GlobalExceptionStack())
    End Sub
End Class

''' <summary>
''' Records onto the global stack when constructed, not when thrown; with no provider set it behaves
''' as a plain Exception.
''' </summary>
Public Class GlobalExcStackReportingException
    Inherits Exception
    Public Shared ReadOnly Property GlobalExceptionStackService As IGlobalExceptionStack
        Get
            Return ServiceProviders.Instance.GetProviderOrNull(Of IGlobalExceptionStack)()
        End Get
    End Property

    Public Sub New()
        If (GlobalExceptionStackService IsNot Nothing) Then
            SyncLock GlobalExceptionStackService.Exceptions
                GlobalExceptionStackService.Exceptions.Push(Me)
            End SyncLock
        End If
    End Sub

    Public Sub New(message As String)
        MyBase.New(message)
        If (GlobalExceptionStackService IsNot Nothing) Then
            SyncLock GlobalExceptionStackService.Exceptions
                GlobalExceptionStackService.Exceptions.Push(Me)
            End SyncLock
        End If
    End Sub

    ''' <summary>
    ''' Takes the inner exception's message and pushes the inner exception rather than this wrapper;
    ''' a Nothing argument fails on innerException.Message before anything is pushed.
    ''' </summary>
    Public Sub New(innerException As Exception)
        MyBase.New(innerException.Message, innerException)
        If (GlobalExceptionStackService IsNot Nothing) Then
            SyncLock GlobalExceptionStackService.Exceptions
                GlobalExceptionStackService.Exceptions.Push(innerException)
            End SyncLock
        End If
    End Sub

    Public Sub New(message As String, innerException As Exception)
        MyBase.New(message, innerException)
        If (GlobalExceptionStackService IsNot Nothing) Then
            SyncLock GlobalExceptionStackService.Exceptions
                GlobalExceptionStackService.Exceptions.Push(innerException)
            End SyncLock
        End If
    End Sub
End Class
End Namespace
