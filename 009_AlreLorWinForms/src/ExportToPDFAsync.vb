' Hooks PDF export onto a printable link. When the link raises CreatePageForEachLink, its document
' is exported asynchronously to a uniquely named file in the temp folder, using the given options
' or defaults.
Imports DevExpress.XtraPrinting
Public Class ExportToPDFAsync

    Public Shared Sub ExportToPDF(link As PrintableComponentLink, ByVal localOptions As PdfExportOptions)
        Dim op As PdfExportOptions

        ' Nothing is exported here. Export runs only when the link raises CreatePageForEachLink,
        ' and again on every later raise while the handler stays attached.
        AddHandler link.CreatePageForEachLink, Sub(sender, e)
                                                   Dim link1 As PrintableComponentLink = CType(sender, PrintableComponentLink)
                                                   op = If(localOptions, New PdfExportOptions)
                                                   ' Without caller options, only page 1 is exported.
                                                   If localOptions Is Nothing Then op.PageRange = "1"
                                                   ' Each export goes to a new file in the temp folder.
                                                   link1.PrintingSystemBase.Document.AsyncExportToPdf(System.IO.Path.Combine(System.IO.Path.GetTempPath(), "lpl" & Guid.NewGuid().ToString("N") & ".pdf"), op)
                                               End Sub


    End Sub

End Class
