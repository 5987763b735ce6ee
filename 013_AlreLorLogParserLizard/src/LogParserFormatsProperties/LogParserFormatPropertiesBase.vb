Option Explicit On 
Imports System.ComponentModel
Imports AlreLor.WinForms.PropertyGrid

Namespace LogParserFormatsProperties
    ''' <summary>
    ''' Dispose releases nothing, and no subclass adds to it. It only marks the instance, so
    ''' repeated calls are harmless and the wrapped format object is left alone.
    ''' </summary>
    Public MustInherit Class LogParserFormatPropertiesBase : Implements IDisposable
        ''' <summary>
        ''' Members start at 1, so an unset variable of this type holds 0, which matches neither.
        ''' </summary>
        Enum LogParserFormatDirection
            InputFormat = 1
            OutputFormat = 2
        End Enum
        Public MustOverride ReadOnly Property LogParserObject As Object
        <Browsable(False)>
        <Category("General Properties")>
        Public MustOverride ReadOnly Property FormatType As Integer
        <Browsable(False)>
        <Category("General Properties")>
        Public MustOverride ReadOnly Property LpDirection As LogParserFormatDirection
#Region "IDisposable Support"
        Private disposedValue As Boolean ' To detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not disposedValue Then
                If disposing Then
                End If
            End If
            disposedValue = True
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region
    End Class

End Namespace
