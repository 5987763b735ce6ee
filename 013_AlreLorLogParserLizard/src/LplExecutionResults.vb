' Carries the outcome of one query run: its name and id, unit counts, output column count, log
' text and the result data. Disposing it empties and releases that data.
Imports System.ComponentModel

Public Class LplExecutionResults
    Implements IDisposable
    Public Property QueryName As String
    Public Property QueryId As Guid
    Public Property InputUnitsProcessed As Int32
    Public Property OutputUnitsProcessed As Int32
    Public Property OutputColumns As Int32
    Public Property OutputLog As String
    Public Property Data As Object

    Public Sub New()
        Me.QueryName = ""
        Me.QueryId = Guid.Empty
        Me.InputUnitsProcessed = 0
        Me.OutputUnitsProcessed = 0
        Me.OutputColumns = 0
        Me.OutputLog = ""
        Me.Data = Nothing
    End Sub
    ''' <summary>
    ''' True only for a DataTable or a DataSet; any other type, and Nothing, gives False.
    ''' </summary>
    Friend ReadOnly Property IsSupprtedType As Boolean
        Get
            If TypeOf Me.Data Is DataTable Then
                Return True
            ElseIf TypeOf Me.Data Is DataSet Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property
    Private disposedValue As Boolean ' To detect redundant calls

    ''' <summary>
    ''' Rows are cleared before Dispose, so any other holder of the same table or set also sees it
    ''' empty; a forced collection follows.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                If Me.Data IsNot Nothing Then
                    If TypeOf Me.Data Is DataSet Then
                        CType(Me.Data, DataSet).Clear()
                    ElseIf TypeOf Me.Data Is DataTable Then
                        CType(Me.Data, DataTable).Clear()
                    End If
                End If
                If TypeOf Me.Data Is IDisposable Then
                    CType(Me.Data, IDisposable).Dispose()
                End If
                GC.Collect()
            End If

            ' Runs on the first call whether or not disposing is True; later calls skip everything
            ' because disposedValue is already set.
            Me.Data = Nothing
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
