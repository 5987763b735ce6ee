Imports DevExpress.XtraEditors.DXErrorProvider
Imports AlreLor.Services.RunningApplication
Imports DevExpress.XtraWizard
Imports DevExpress.Utils


''' <summary>
''' Runs the product activation wizard. On load it fills placeholder tokens in labels, check boxes
''' and page texts with live values: app name, links and trial length. While the user moves between
''' pages, SelectedPageChanging picks the next page from the license type, the
''' AllowFreePerosnaolAndEducationalUse flag and the chosen usage check box. It also checks a trial
''' key or opens the register dialog before going on. Finishing the wizard stores the "IsActivated"
''' setting and, for the personal or government/education choice, registers the application with
''' fixed arguments.
''' </summary>
Public Class frmActivationWizard
    ''' <summary>
    ''' Prefix that a typed trial key must start with: the upper-cased application code name plus
    ''' "TRIAL-". For code name "abc" this is "ABCTRIAL-".
    ''' </summary>
    Private m_TeialAkticationKeyStart As String = GlobalProperties.AppContext.ApplicationCodeName.ToUpper & "TRIAL-"


    ''' <summary>
    ''' Read from the marketing service on each access; it is used only once, to fill the BUYNOWLINK
    ''' token at load.
    ''' </summary>
    Private ReadOnly Property BuyNowUrl As String
        Get
            Return ServiceProviders.Instance.GetProvider(Of IMarketingHelperService).GetUrl(IMarketingHelperService.MarketingHelperType.BuyUrl)
        End Get
    End Property

    ''' <summary>
    ''' When False, the usage-type page is skipped both going forward and going back, and the
    ''' personal/edu branches in page navigation are never taken.
    ''' </summary>
    Public Property AllowFreePerosnaolAndEducationalUse As Boolean = True

    Private Sub frmActivationWizard_Load(sender As Object, e As EventArgs) Handles Me.Load
        'Setup text
        Text = GlobalProperties.AppContext.ApplicationNameAndVersion & " " & "Activation Wizard"

        ' Stops the user from leaving the completion page backward; the Backward branch of
        ' SelectedPageChanging enforces the same rule.
        CompletionWizardPage1.AllowBack = False

        ' An empty message clears any error icon on the key box.
        DxErrorProvider1.SetError(TextEdit1, "")

        ' Maps each placeholder token to the text that replaces it in every label and page text
        ' below.
        Dim s As New Dictionary(Of String, String)()

        With s
            ' With a debugger attached, the request-key link points at a local server instead of
            ' the public site.
            If System.Diagnostics.Debugger.IsAttached = True Then
                .Add("REQUESTACTIVATIONKEY", $"http://localhost:5420/redirect.aspx?arg={GlobalProperties.AppContext.ApplicationCodeName.ToLower()}-ak")
            Else
                .Add("REQUESTACTIVATIONKEY", $"https://www.vendor.example/redirect.aspx?arg={GlobalProperties.AppContext.ApplicationCodeName.ToLower()}-ak")
            End If
            .Add("BUYNOWLINK", BuyNowUrl)
            .Add("APPNAME", GlobalProperties.AppContext.ApplicationName)
            ' A trial period of 9999 is shown as "UNLIMITED"; any other value is shown as its
            ' number of days.
            .Add("TRIALDAYS", If(GlobalProperties.AppContext.Extensions.TrialPeriod = 9999, "UNLIMITED", GlobalProperties.AppContext.Extensions.TrialPeriod))
        End With

        ' Every token is replaced in every text, so a token may appear in any of these controls.
        For Each k As KeyValuePair(Of String, String) In s
            chkUseComercial.Text = chkUseComercial.Text.Replace(k.Key, k.Value)
            chkUsePerosnal.Text = chkUsePerosnal.Text.Replace(k.Key, k.Value)
            chkUseGovOrEdu.Text = chkUseGovOrEdu.Text.Replace(k.Key, k.Value)

            lblCommercialUse.Text = lblCommercialUse.Text.Replace(k.Key, k.Value)
            lblPersonalUse.Text = lblPersonalUse.Text.Replace(k.Key, k.Value)
            lblGovEduUse.Text = lblGovEduUse.Text.Replace(k.Key, k.Value)
            lblActivationInfo.Text = lblActivationInfo.Text.Replace(k.Key, k.Value)
            lblPurchasingInfo.Text = lblPurchasingInfo.Text.Replace(k.Key, k.Value)
            lblTrialPeriodInfo.Text = lblTrialPeriodInfo.Text.Replace(k.Key, k.Value)
            WelcomeWizardPage1.IntroductionText = WelcomeWizardPage1.IntroductionText.Replace(k.Key, k.Value)
            CompletionWizardPage1.FinishText = CompletionWizardPage1.FinishText.Replace(k.Key, k.Value)

            ' TryCast skips pages that are not WizardPage instances; the welcome and completion
            ' pages get their texts replaced above.
            For Each wpPage As BaseWizardPage In WizardControl1.Pages
                Dim wp As WizardPage = TryCast(wpPage, WizardPage)
                If wp Is Nothing Then Continue For
                wp.Text = wp.Text.Replace(k.Key, k.Value)
                wp.DescriptionText = wp.DescriptionText.Replace(k.Key, k.Value)
            Next
        Next
    End Sub

    ''' <summary>
    ''' e.Page is the page about to be shown and e.PrevPage the one being left. Reassigning e.Page
    ''' redirects navigation, and e.Cancel keeps the user on the current page.
    ''' </summary>
    Private Sub WizardControl1_SelectedPageChanging(sender As Object, e As WizardPageChangingEventArgs) Handles WizardControl1.SelectedPageChanging
        If e.Direction = Direction.Forward Then
            'Select next page based on current choices
            If e.Page Is wzrdPageUsageType Then
                ' Redirecting here makes e.Page the activation page, so the next block applies
                ' straight away in the same call.
                If AllowFreePerosnaolAndEducationalUse = False Then
                    e.Page = wzrdActivationPage
                End If
            End If

            If e.Page Is wzrdActivationPage Then
                ' Trial-licensed installs always go to the key entry page, whatever usage type was
                ' chosen.
                If GlobalProperties.AppContext.Extensions.License.LicenseType = ILicenseHelpersService.LicenseTypeEnum.Trial Then
                    e.Page = wzrdEnterTrial
                Else
                    If AllowFreePerosnaolAndEducationalUse Then

                        ' Personal use reuses the trial key page. Its texts are reworded from
                        ' "trial" to "activation", and DAYSOFTRIAL becomes "unlimited". Going back
                        ' from that page is turned off.
                        If chkUsePerosnal.Checked Then
                            e.Page = wzrdEnterTrial
                            wzrdEnterTrial.AllowBack = False
                            lblActivationInfo.Text =
                                lblActivationInfo.Text.Replace("trial", "activation").Replace("Trial", "Activation").Replace("TRIAL", "ACTIVATION").Replace("Trial License Key", "Personal License Activation Code")
                            lblEnterTrialKey.Text =
                                lblEnterTrialKey.Text.Replace("trial", "activation").Replace("Trial", "Activation").Replace("TRIAL", "ACTIVATION")
                            wzrdEnterTrial.Text = wzrdEnterTrial.Text.Replace("trial", "activation").Replace("Trial", "Activation").Replace("TRIAL", "ACTIVATION")
                            wzrdEnterTrial.DescriptionText =
                                wzrdEnterTrial.DescriptionText.Replace("DAYSOFTRIAL", "unlimited").Replace("trial",
                                    "activation").Replace("Trial", "Activation").Replace("TRIAL", "ACTIVATION")

                        Else
                            ' Other usage types keep the trial wording except that DAYSOFTRIAL
                            ' becomes the configured trial period; the Replace calls still switch
                            ' "trial" to "activation".
                            wzrdEnterTrial.DescriptionText =
                                wzrdEnterTrial.DescriptionText.Replace("DAYSOFTRIAL",
                                    GlobalProperties.AppContext.Extensions.TrialPeriod).Replace("trial", "activation").Replace("Trial",
                                    "Activation").Replace("TRIAL", "ACTIVATION")

                        End If

                        ' Government/education use needs no key, so the user goes straight to the
                        ' completion page.
                        If chkUseGovOrEdu.Checked Then e.Page = CompletionWizardPage1

                    End If
                End If
            End If

            If e.PrevPage Is wzrdActivationPage Then
                If chkLicensed.Checked Then
                    ' The gov/edu choice already chose the completion page, so the licensed check
                    ' is skipped.
                    If e.Page Is CompletionWizardPage1 Then Return
                    If GlobalProperties.AppContext.Extensions.License.IsRegisteredProduct Then
                        GlobalProperties.Configuration.SetConfig("IsActivated", True)
                        e.Page = CompletionWizardPage1
                    Else
                        Dim dlg As New AlreLor.WinForms.frmRegisterProduct

                        ' Only an OK from the registration dialog marks the product activated; any
                        ' other result keeps the user on the activation page.
                        If HelpersUI.ShowDialog(dlg, Me) = DialogResult.OK Then
                            GlobalProperties.Configuration.SetConfig("IsActivated", True)
                            e.Page = CompletionWizardPage1
                        Else
                            e.Cancel = True
                            Return
                        End If
                    End If
                End If
            End If

            If e.PrevPage Is wzrdEnterTrial Then
                DxErrorProvider1.SetError(TextEdit1, "")
                ' The key is trimmed and upper-cased before comparison, so " abctrial-x " passes
                ' for code name "abc". Only the prefix is checked.
                If TextEdit1.Text.Trim.ToUpper.StartsWith(m_TeialAkticationKeyStart) Then
                    GlobalProperties.Configuration.SetConfig("IsActivated", True)
                    e.Page = CompletionWizardPage1
                Else
                    DxErrorProvider1.SetError(TextEdit1, "Invalid trial key. Click 'Request Free Trial' to obtain your trial key.")
                    e.Cancel = True
                End If
            End If

        ElseIf e.Direction = Direction.Backward Then
            ' Leaving the completion page backward is always refused with a message.
            If e.PrevPage Is CompletionWizardPage1 Then
                GlobalProperties.MessageBoxes.ShowInfo("You cannot move back from this screen.", "")
                e.Cancel = True
                Return
            Else
                If e.Page Is wzrdActivationPage Then
                    ' Trial-licensed users skip the activation page when going back, matching the
                    ' forward route that sent them past it.
                    If GlobalProperties.AppContext.Extensions.License.LicenseType = ILicenseHelpersService.LicenseTypeEnum.Trial Then
                        e.Page = wzrdPageUsageType
                    End If
                End If

                ' Going back to the usage-type page goes to the welcome page if that page is
                ' disabled; otherwise the move is refused.
                If e.Page Is wzrdPageUsageType Then
                    If AllowFreePerosnaolAndEducationalUse = False Then
                        e.Page = WelcomeWizardPage1
                    Else
                        GlobalProperties.MessageBoxes.ShowInfo("You cannot move back from this screen.", "")
                        e.Cancel = True
                        Return
                    End If
                End If
            End If

        End If

    End Sub

    Private Sub LabelControl1_HyperlinkClick(sender As Object, e As HyperlinkClickEventArgs) Handles lblActivationInfo.HyperlinkClick
        Try
            ' A link whose text is "here" is copied to the clipboard instead of being opened.
            ' Every other link is started as a process, which opens it in the default handler.
            If e.Text = "here" Then
                WinHelpers.ClipboardThreadSafe.SetText(e.Link)
                CommonServiceProviders.MessageBox.ShowInfo($"The URL '{e.Link}' has been copied to the clipboard. Open it in your browser to request a free trial key.", "")
            Else
                Process.Start(e.Link)
            End If
        Catch ex As Exception
            CommonServiceProviders.ExceptionHandler.HandleAppException(ex)
        End Try
    End Sub

    Private Sub lblPurchadingInfo_HyperlinkClick(sender As Object, e As HyperlinkClickEventArgs) Handles lblPurchasingInfo.HyperlinkClick
        Try
            Process.Start(e.Link)
        Catch ex As Exception
            CommonServiceProviders.ExceptionHandler.HandleAppException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' "IsActivated" is set before registration, and a failed registration or an exception cancels
    ''' the finish so the wizard stays open.
    ''' </summary>
    Private Sub WizardControl1_FinishClick(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles WizardControl1.FinishClick
        Try
            GlobalProperties.Configuration.SetConfig("IsActivated", True)
            If chkUseGovOrEdu.Checked Then
                Dim lc = ServiceProviders.Instance.GetProvider(Of ILicenseHelpersService)()
                ' Gov/edu is checked before personal, so if both boxes are checked the gov/edu
                ' registration is used.
                If Not lc.RegisterApplication("12345", "644-966-222", "free4edu", "") Then
                    e.Cancel = True
                End If
            ElseIf chkUsePerosnal.Checked Then
                Dim lc = ServiceProviders.Instance.GetProvider(Of ILicenseHelpersService)()
                If Not lc.RegisterApplication("12345", "644-966-222", "free4personal", "") Then
                    e.Cancel = True
                End If
            End If
        Catch ex As Exception
            e.Cancel = True
            GlobalProperties.ExceptionHandler.HandleAppException(ex)
        End Try
    End Sub
End Class
