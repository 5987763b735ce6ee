Namespace Utilities
    ''' <summary>Maps MIME types to file extensions.</summary>
    Public NotInheritable Class MimeTypes
        Private Shared ReadOnly Extensions As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
            {"text/plain", "txt"}, {"text/html", "html"}, {"text/xml", "xml"}, {"application/xml", "xml"},
            {"application/json", "json"}, {"text/csv", "csv"}, {"application/pdf", "pdf"}, {"application/zip", "zip"},
            {"image/png", "png"}, {"image/jpeg", "jpg"}, {"image/gif", "gif"}, {"image/bmp", "bmp"}, {"image/svg+xml", "svg"},
            {"application/octet-stream", "dat"}}

        ''' <summary>The extension (without a dot) for a MIME type, or "" when unknown.</summary>
        Public Shared Function GetExtension(mimeType As String) As String
            Dim ext As String = Nothing
            Return If(Extensions.TryGetValue(If(mimeType, "").Split(";"c)(0).Trim(), ext), ext, "")
        End Function
    End Class
End Namespace
