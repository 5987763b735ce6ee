Partial Class frmLogReportCommand
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    ''' <summary>
    ''' Shows the query's name as the window and grid captions.
    ''' </summary>
    Private Sub SetCommandText()
        Me.Text = Query.fld_QueryName.Trim
        grdReport.Caption = Query.fld_QueryName.Trim
    End Sub
End Class
