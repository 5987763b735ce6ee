''' <summary>
''' The WYSIWYG report designer window: a report editing control bound to the query results.
''' </summary>
Public Class frmSnapReportEdit
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    Friend WithEvents SnapControl1 As New DevExpress.Snap.SnapControl With {.Dock = DockStyle.Fill}

    Public Sub New()
        Text = "WYSIWYG Report Designer"
        ClientSize = New Drawing.Size(1000, 700)
        Controls.Add(SnapControl1)
    End Sub
End Class
