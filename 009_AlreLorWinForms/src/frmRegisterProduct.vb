' Runs a product registration dialog. On load it fills a version label and a purchase hyperlink.
' On OK it checks that the order number and license code are both non-empty, turns away codes from
' an older version with an offer to order, and then asks the license extension to register the
' application. A wait form is shown while registration runs and is closed in a Finally block. On
' success the dialog closes with DialogResult.OK; on failure both fields are marked and the dialog
' stays open.
Imports AlreLor.CommonServiceProviders
Imports AlreLor.Services.RunningApplication

Public Class frmRegisterProduct
    Private Sub frmRegisterProduct_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            lblVersion.Text = GlobalProperties.AppContext.ApplicationName + " v" + GlobalProperties.AppContext.ApplicationVersion
            ' The href markup makes the label raise HyperlinkClick, which the handler below
            ' answers by opening the same buy URL.
            LabelControl1.Text = "<href=" + GlobalProperties.MarketingHelpers.GetUrl(IMarketingHelperService.MarketingHelperType.BuyUrl) +
             ">Purchase License</href>"
        Catch ex As Exception
            ' Load failures are handled as warnings, so the dialog still opens.
            ExceptionHandler.HandleWarningException(ex)
        End Try
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Try
            ' ValidateData has already marked each empty field, so the user sees every problem
            ' before the handler exits.
            If ValidateData() = False Then Exit Sub

            ' The older-code check runs before registration, so such codes never reach
            ' RegisterApplication. The Exit Sub below keeps the dialog open whether or not the
            ' user chooses to order.
            If GlobalProperties.AppContext.Extensions.License.IsOlderCode(txtLicenseCode.Text.Trim) Then
                If MessageBox.ShowConfirm("Your code is for previous version of " + GlobalProperties.AppContext.ApplicationName + ". You have to buy a new license for the latest version of LPL. Also we are glad to inform you that we offer a big discount for upgrades to the latest version. Use this coupon code LIZ-R764-LPL when placing an order." & vbCrLf & vbCrLf &
                                          "We are very sorry for any inconveniences. DO YOU WANT TO ORDER THE PRODUCT NOW?", "Product registration") Then
                    Process.Start(MarketingHelpersServiceBase.GetDiscountLink(MarketingHelpersServiceBase.CurrentDiscoun))
                End If
                Exit Sub
            End If

            Dim firstName As String = "user"
            Dim lastName As String = "company"

            If firstName = "" Then Exit Sub

            Dim result As Boolean = False

            ' Register application
            Try
                Try
                    ' A failure to show the wait form is swallowed so that registration still
                    ' proceeds.
                    GlobalProperties.AppForms?.ShowWaitForm(Nothing, Nothing)
                Catch ex As Exception
                End Try
                ' If this call throws, result stays False. After the exception is handled, flow
                ' therefore falls into the failure branch below.
                result = GlobalProperties.AppContext.Extensions.License.RegisterApplication(txtOrderId.Text.Trim, txtLicenseCode.Text.Trim, firstName, lastName)
            Catch ex As Exception
                ExceptionHandler.HandleAppException(ex)
            Finally
                ' Runs on both success and exception, so the wait form never outlives the attempt.
                GlobalProperties.AppForms?.CloseWaitForm()
            End Try

            If result = True Then
                GlobalProperties.AppContext.Extensions.License.LicensedUserFullName = firstName

                ' ToString("G") renders the license type's enum name, or its number when no name
                ' matches.
                Dim msg As String = "Paid license was activated successfully (License type: " & GlobalProperties.AppContext.Extensions.License.LicenseType.ToString("G") & "). Thank you for using and buying " + GlobalProperties.AppContext.ApplicationName
                GlobalProperties.Logger.Info(msg, Nothing)
                MessageBox.ShowInfo(msg, "")
                GlobalProperties.AppForms?.AppendOutput(msg)
                ' Setting DialogResult lets the code that called ShowDialog see that registration
                ' succeeded.
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            Else
                errorProvider.SetError(txtOrderId, "Please enter correct value")
                errorProvider.SetError(txtLicenseCode, "Please enter correct value")
                Dim msg As String = "Error. Please enter valid license code and valid Order Number."
                GlobalProperties.Logger.Error(msg, Nothing)
                MessageBox.ShowError(msg, "")
                GlobalProperties.AppForms?.AppendOutput(msg)
            End If
        Catch ex As Exception
            ExceptionHandler.HandleAppException(ex)
        End Try
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Function ValidateData() As Boolean
        ' Validate controls values
        errorProvider.ClearErrors()
        ' Result starts True, and each empty field sets it False without returning early, so both
        ' fields can show errors at once. The values are trimmed first, so input made only of
        ' spaces counts as empty.
        Dim result As Boolean = True
        If txtLicenseCode.Text.Trim = "" Then
            errorProvider.SetError(txtLicenseCode, "Please enter value")
            result = False
        End If
        If txtOrderId.Text.Trim = "" Then
            errorProvider.SetError(txtOrderId, "Please enter value")
            result = False
        End If
        Return result
    End Function

    Private Sub LabelControl1_HyperlinkClick(sender As Object, e As DevExpress.Utils.HyperlinkClickEventArgs) Handles LabelControl1.HyperlinkClick
        Try
            Process.Start(GlobalProperties.MarketingHelpers.GetUrl(IMarketingHelperService.MarketingHelperType.BuyUrl))
        Catch ex As Exception
            ExceptionHandler.HandleAppException(ex)
        End Try
    End Sub
End Class
