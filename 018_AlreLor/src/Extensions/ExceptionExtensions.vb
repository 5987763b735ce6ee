Namespace Extensions
    ''' <summary>
    ''' Provides extension methods for Exception
    ''' </summary>
    Public Module ExceptionExtensions

        ''' <summary>
        ''' Search and return the innermost exception of type T in the chain, the root exception included
        ''' </summary>
        ''' <typeparam name="T">Type of inner exception seached</typeparam>
        ''' <param name="exception">Root exception</param>
        ''' <returns>the innermost exception of type T or nothing.</returns>
        <System.Runtime.CompilerServices.Extension()>
        Public Function Unwrap(Of T As Class)(exception As Exception) As T
            ' The recursion reaches the deepest exception first, so the match nearest the
            ' innermost end wins. Example: in the chain IOException -> Exception -> IOException,
            ' the last one is returned. Only InnerException is followed.
            Dim result As T = If(exception.InnerException Is Nothing, CType(Nothing, T), exception.InnerException.Unwrap(Of T)())
            If result Is Nothing Then
                result = TryCast(exception, T)
            End If
            Return result
        End Function

        ''' <summary>
        ''' Search and return the innermost exception in the chain, or the exception itself if it
        ''' has no inner exception.
        ''' </summary>
        ''' <param name="exception">Root exception</param>
        ''' <returns>the innermost exception</returns>
        <System.Runtime.CompilerServices.Extension()>
        Public Function Unwrap(exception As Exception) As Exception
            ' Recursion depth equals the length of the chain. An exception without an inner
            ' exception returns itself.
            Dim result As Exception = If(exception.InnerException Is Nothing, Nothing, exception.InnerException.Unwrap())
            If result Is Nothing Then
                result = exception
            End If
            Return result
        End Function

    End Module
End Namespace
