' An About dialog that shows product, license and version information and offers license
' registration. On load it chooses the registration group's caption, visibility and link text from
' the current license state. It then loads an RTF about document from resources and swaps its
' version and year tokens for live values. Links in that document either load a second resource
' document into the same control or are handed to the shell. The register button checks the
' entered key, then passes it to a separate registration dialog. Errors in the handlers go to the
' application's exception handler instead of propagating.
Imports System.Linq
Imports AlreLor.Services.RunningApplication
Imports System.IO
Imports System.Linq.Expressions

Public Class frmAbout

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub UltraButton1_Click(sender As Object, e As EventArgs)
        Close()
    End Sub

    Private Sub LinkLabel1_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs)
        Try
            Process.Start("https://www.example-vendor.example/default.aspx?src=inappclick")
        Catch ex As Exception
            GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
        End Try
    End Sub


    Private Sub LinkLabel2_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs)
        Try
            Process.Start("mailto:support@example-vendor.example")
        Catch ex As Exception
            GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
        End Try
    End Sub

    Private Sub btnRegister_Click(sender As Object, e As EventArgs) Handles btnRegister.Click
        Try
            ' Whitespace-only input counts as empty, and the dialog stays open so the user can
            ' enter a key.
            If txtRegistrationKey.Text.Trim = "" Then
                GlobalAppProperties.MessageBoxes.ShowError("Please enter your license code.", "Product registration")
                Exit Sub
            End If

            ' Codes for earlier versions are turned away here, before any registration dialog is
            ' created.
            If GlobalAppProperties.LicenseHelpers.IsOlderCode(txtRegistrationKey.Text.Trim) Then
                GlobalAppProperties.MessageBoxes.ShowInfo("Your code is for previous version of Log Parser Lizard. You have to buy a new license for LPL " & GlobalAppProperties.AppContext.ApplicationVersionShort & ". You can use this coupon code " & AlreLor.Cryptography.Symmetric.QuickDecrypt("") & " to get 50% discount on your order if you like. If you feel like you already paid enough (or even more) than what you got here, feel free to write us and request a free license code, or download previous version of Log Parser Lizard." & vbNewLine & vbNewLine & "We are very sorry for any inconveniences.", "Product registration")
                Exit Sub
            End If

            Dim frm As New AlreLor.WinForms.frmRegisterProduct
            frm.txtLicenseCode.Text = txtRegistrationKey.Text
            ' The About dialog closes only when registration returns OK, so after a cancel the
            ' user can still edit the key.
            If AlreLor.WinForms.HelpersUI.ShowDialog(frm) = DialogResult.OK Then
                Me.Close()
            End If

        Catch ex As Exception
            GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
        End Try
    End Sub

    Private Sub frmAbout_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        btnOK.ImageOptions.Image = AlreLor.WinForms.SkinHelpers.Instance.GetCommonImage16x16(AlreLor.WinForms.SkinHelpers.CommonImages.OK)
        ' Short-circuiting means the license type is read only when Extensions exists, so a
        ' missing Extensions object takes this branch instead of throwing.
        If CommonServiceProviders.AppContext?.Extensions Is Nothing OrElse CommonServiceProviders.AppContext?.Extensions?.License.LicenseType = 4 Then
            'public branded
            grpRegister.Text = CommonServiceProviders.AppContext?.Extensions?.License.EditionName
            ' The group stays enabled but its key box and register button are hidden, leaving only
            ' the website link.
            grpRegister.Enabled = True
            btnRegister.Visible = False
            txtRegistrationKey.Visible = False

            HyperlinkLabelControl1.Text = "Click here to visit the web site"

        Else
            ' Extensions is known to be non-null here, so its members are used without null
            ' checks.
            grpRegister.Text = CommonServiceProviders.AppContext.Extensions.License.EditionName

            ' Registered, non-public licenses get a thank-you and a disabled group, but only when
            ' no standard-edition offer applies or the type is StandardTrialEditionAvailible.
            ' Registered Standard licenses get an upgrade prompt instead. Any other state keeps
            ' the link text and enabled state set in the designer.
            If CommonServiceProviders.AppContext.Extensions.License.IsRegisteredProduct AndAlso CommonServiceProviders.AppContext.Extensions.License.LicenseType <> ILicenseHelpersService.LicenseTypeEnum.Public AndAlso (Not CommonServiceProviders.AppContext.Extensions.License.IsStandardEditionAvailible OrElse CommonServiceProviders.AppContext.Extensions.License.LicenseType = ILicenseHelpersService.LicenseTypeEnum.StandardTrialEditionAvailible) Then
                HyperlinkLabelControl1.Text = "Thank you"
                grpRegister.Enabled = False
            ElseIf CommonServiceProviders.AppContext.Extensions.License.IsRegisteredProduct AndAlso CommonServiceProviders.AppContext.Extensions.License.LicenseType = ILicenseHelpersService.LicenseTypeEnum.Standard Then
                HyperlinkLabelControl1.Text = "Upgrade to Professional Edition now"
                grpRegister.Enabled = True
            End If

        End If

        ' Pressing Enter anywhere in the dialog acts as OK.
        Me.AcceptButton = btnOK

        RichEditControl1.ReadOnly = True
        RichEditControl1.LoadDocument(LplHelpers.GetResourceStream("AboutLPL.rtf"))

        ' The replacement runs on the raw RTF markup, so a token is matched only where it is
        ' contiguous in that markup. The year comes from today's date.
        RichEditControl1.RtfText = RichEditControl1.RtfText.Replace("vMaj.Min.Patch", GlobalAppProperties.AppContext.ApplicationVersion).Replace("Y.E.A.R.", Date.Today.Year.ToString)

    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Close()
    End Sub

    Private Sub RichEditControl1_HyperlinkClick(sender As Object, e As DevExpress.XtraRichEdit.HyperlinkClickEventArgs) Handles RichEditControl1.HyperlinkClick
        Try
            ' Marking the click handled stops the control's own link handling, so only this code
            ' acts on it.
            e.Handled = True
            If e.Hyperlink.NavigateUri = "file://open-source-software" Then
                ' This document replaces the about text, and the version and year substitution is
                ' not applied to it.
                RichEditControl1.LoadDocument(LplHelpers.GetResourceStream("OpenSourceInfo.rtf"))

            Else
                ' Any other link is passed to the shell, which opens it with the handler for its
                ' scheme.
                Process.Start(e.Hyperlink.NavigateUri)
            End If

        Catch ex As Exception
            GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
        End Try
    End Sub

    Private Sub HyperlinkLabelControl1_Click(sender As Object, e As EventArgs) Handles HyperlinkLabelControl1.Click
        Try
            ' The link target comes from the marketing helper rather than a fixed address.
            Process.Start(GlobalAppProperties.MarketingHelpers.GetUrl(IMarketingHelperService.MarketingHelperType.RegisterOnline))
        Catch ex As Exception
            GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
        End Try
    End Sub
End Class
