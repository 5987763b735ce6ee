''' <summary>
''' The reminder shown when an unregistered copy closes: the message, a link to buy a licence and
''' a Close button.
''' </summary>
Public Class frmClosingForm
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' The form builds its controls in code. A null or empty message is replaced by the standard
    ''' evaluation text.
    ''' </summary>
    Public Sub New(message As String)
        Text = GlobalAppProperties.AppContext.ApplicationNameAndVersion
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Drawing.Size(480, 200)
        If String.IsNullOrEmpty(message) Then message = $"Thank you for evaluating {GlobalAppProperties.AppContext.ApplicationName}. This copy is not registered. Please order a license to keep using it."
        ' With right-to-left flow, the first control added (Close) sits at the right edge and Buy
        ' Now sits to its left.
        Dim pnl As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 34}
        Dim btnClose As New Button With {.Text = "Close", .DialogResult = DialogResult.OK}
        Dim btnBuy As New Button With {.Text = "Buy Now", .AutoSize = True}
        ' Opens the buy address from the marketing service in the default handler and leaves the
        ' dialog open.
        AddHandler btnBuy.Click, Sub() Process.Start(GlobalAppProperties.MarketingHelpers.GetUrl(AlreLor.Services.RunningApplication.IMarketingHelperService.MarketingHelperType.BuyUrl))
        pnl.Controls.AddRange({btnClose, btnBuy})
        Controls.Add(New Label With {.Dock = DockStyle.Fill, .Padding = New Padding(10), .Text = message})
        Controls.Add(pnl)
        ' Enter presses Close, whose DialogResult ends the modal dialog.
        AcceptButton = btnClose
    End Sub

    Public Shared Sub ShowClosingForm(owner As Form, message As String)
        ' A form shown with ShowDialog is not disposed when it closes, so Using disposes it once
        ' ShowDialog returns.
        Using frm As New frmClosingForm(message)
            frm.ShowDialog(owner)
        End Using
    End Sub
End Class
