Imports AlreLor.WinForms

Public Class OutputWindowTests
    Public Sub New()
        EnsureServices()
    End Sub

    <Fact>
    Public Sub OutputWindowTakesLogLinesAndSavesThem()
        Dim output As New ucOutputWindow()
        OnShownForm(output, Sub()
                                Dim logger = output.CreateLoggerService()
                                output.AppendLine("first line")
                                logger.Warning("disk almost full")
                                Dim file = TempFile(".txt")
                                output.Save(file)
                                Dim text = IO.File.ReadAllText(file)
                                Assert.Contains("first line", text)
                                Assert.Contains("disk almost full", text)
                            End Sub)
    End Sub

    <Fact>
    Public Sub MaskedOutputHidesSensitiveLines()
        Dim output As New ucOutputWindow() With {.MaskSensitiveInformation = True}
        OnShownForm(output, Sub()
                                output.AppendLine("user login; password=hunter2")
                                Assert.DoesNotContain("hunter2", output.RichEditCtl.Text)
                                Assert.Contains("THE LINE IS REMOVED", output.RichEditCtl.Text)
                            End Sub)
    End Sub

    <Fact>
    Public Sub FileExtensionChoosesTheDocumentFormat()
        Assert.Equal(DevExpress.XtraRichEdit.DocumentFormat.OpenXml, ucOutputWindow.GetRichEditDocumentFormatFromFileName("Report.DOCX"))
        Assert.Equal(DevExpress.XtraRichEdit.DocumentFormat.PlainText, ucOutputWindow.GetRichEditDocumentFormatFromFileName("notes"))
    End Sub
End Class
