Imports DevExpress.Utils.Design

Namespace Global.AlreLor.Images
    ''' <summary>
    ''' The application's own image library. No image files ship with this build, so every lookup
    ''' finds nothing and callers fall back to the suite's images.
    ''' </summary>
    Public Class ImageResourceCache
        Public Shared ReadOnly Property [Default] As New ImageResourceCache

        Public Function GetImageById(id As String, size As ImageSize, type As ImageType) As Image
            Return Nothing
        End Function

        Public Function GetSvgImageById(id As String, palette As ISvgPaletteProvider, width As Integer, height As Integer) As Image
            Return Nothing
        End Function
    End Class
End Namespace
