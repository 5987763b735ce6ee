''' <summary>
''' Shows a printing system's document in a document viewer.
''' </summary>
Public Class frmPrintPreview
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents DocumentViewer1 As New DevExpress.XtraPrinting.Preview.DocumentViewer With {.Dock = DockStyle.Fill}

    Public Sub New()
        Text = "Print Preview"
        ClientSize = New Drawing.Size(900, 700)
        Controls.Add(DocumentViewer1)
    End Sub
End Class
