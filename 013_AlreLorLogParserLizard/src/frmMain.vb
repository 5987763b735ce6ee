' Supplies the application-specific services that the shared framework calls: opening S3 objects
' as streams, text-editor dialogs, trial rules, window and status handling around the MDI main
' form, license code checks and marketing texts. MyAppFormsService keeps the main form reference
' and sends UI changes through CallOnUIThread. When the registered main window is not a frmMain,
' it falls back to doing nothing or opening windows on their own. The GlobalAppProperties module
' gives short access to the registered services, and MainForm and AppForms are read through it by
' the other classes.
Imports System.Configuration
Imports System.Data.SqlClient
Imports System.IO
Imports AlreLor.BusinessLogic
Imports AlreLor.BusinessLogic.Services
Imports AlreLor.LogParser.InputFormats
Imports AlreLor.LplTextEditor
Imports AlreLor.Reporting
Imports AlreLor.Services
Imports AlreLor.Services.RunningApplication
Imports AlreLor.Utilities
Imports AlreLor.WinForms
Imports AlreLor.WinForms.GlobalProperties
Imports AlreLor.WinForms.HelpersUI
Imports AlreLor.WinFormsCS
Imports AlreLor.WinForms.Services


Public Class S3Stream
	Public Shared Function OpenS3Stream(uri As System.Uri) As System.IO.Stream
		Try
			If String.IsNullOrEmpty(uri.UserInfo) OrElse Not uri.UserInfo.Contains(":") Then
				Throw New Exception("There are no URI encoded AWS access key and secret access key in the URI (separated with :)")
			End If
			' Only the first two colon-separated pieces are used, so a colon inside the secret has
			' to be URI-encoded; each piece is unescaped before use.
			Dim awsAccessKeyId As String = System.Uri.UnescapeDataString(uri.UserInfo().Split(":"c)(0))
			Dim awsSecretAccessKey As String = System.Uri.UnescapeDataString(uri.UserInfo().Split(":"c)(1))

			Dim awsOptions As New Amazon.S3.AmazonS3Config()
			awsOptions.ServiceURL = "https://" & uri.Host
			awsOptions.UseAccelerateEndpoint = False
			awsOptions.DisableLogging = True
			awsOptions.SignatureVersion = 4

			' After the leading slash is removed, the text up to the first slash is the bucket and
			' the rest is the key: "/logs/a/b.gz" gives bucket "logs" and key "a/b.gz". A path
			' without a second slash makes Substring throw, which reaches the Catch below.
			Dim allPath As String = uri.LocalPath().TrimStart("/"c)
			Dim bucketName As String = allPath.Substring(0, allPath.IndexOf("/"))
			Dim s3Key As String = allPath.Substring(allPath.IndexOf("/") + 1)
			Dim client As New Amazon.S3.AmazonS3Client(awsAccessKeyId, awsSecretAccessKey, awsOptions)
			Dim transferUtility = New Amazon.S3.Transfer.TransferUtility(client)
			Return transferUtility.OpenStream(bucketName, s3Key)
		Catch ex As Exception
			' Any failure, including SDK errors, is rethrown with the original message followed by
			' a description of the expected URI layout.
			Throw New Exception(ex.Message & ". To open S3 stream you need to provide valid URI. Valid S3 URL includes: AWS access key ID, secret key (separated with : and URI encoded), then @, then AWS service URL with region, then bucket-name and local file path (separated with / and case sensitive). For example: s3://acckeyid:Secret%2BKey@s3.us-east-1.amazonaws.com/bucketLogs/applog.gz")
		End Try
	End Function
End Class

Public Class MyWinCommonDialogsService
	Inherits WinCommonDialogsService

	''' <summary>
	''' One editor form, created on first use and shared by every instance, reused for read-only
	''' modal viewing.
	''' </summary>
	Private Shared m_frmEdior As New Lazy(Of frmMultilineHighlightTextBox)

	Public Overrides Function ShowMultiLineTextEditor(text As String, Optional [ReadOnly] As Boolean = True, Optional ShowModal As Boolean = True) As String
		Dim dlg As frmMultilineHighlightTextBox

		' Only the read-only modal case reuses the shared form and marks it to hide on closing;
		' editable or modeless use gets a new form each time.
		If [ReadOnly] And ShowModal Then
			dlg = m_frmEdior.Value
			dlg.HideFormOnClosing = True
		Else
			dlg = New frmMultilineHighlightTextBox()
		End If

		dlg.Text = text
		dlg.txtEditor.TryDetectViewAsLanguage()
		dlg.ReadOnly = [ReadOnly]
		' Edited text is returned only when a modal dialog closes with OK; cancelling, or showing
		' modelessly, returns Nothing.
		If ShowModal Then
			Dim dret As DialogResult = HelpersUI.ShowDialog(dlg)
			If dret = DialogResult.OK Then
				Return dlg.Text
			End If
		Else
			dlg.Show()
		End If
		Return Nothing
	End Function

	Public Overrides Sub OpenFileEditor(fname As String, lineNo As Integer)
		' Each call opens a new editor with the file positioned at lineNo and hands it to
		' AppForms.OpenForm, so it becomes a tab in the main window when one exists.
		Dim frmHMTB As New frmMultilineHighlightTextBox
		frmHMTB.HideFormOnClosing = False
		frmHMTB.OpenFile(fname, lineNo, 100 * 1000)
		frmHMTB.WindowState = FormWindowState.Normal
		GlobalAppProperties.AppForms.OpenForm(frmHMTB, True)
	End Sub
End Class

Public Class MyAppContextEx
	Inherits AppContextExBase

	Public Overrides ReadOnly Property IsTrialExpired As Boolean
		Get
			Return MyAppSettings.IsTrialExpired
		End Get
	End Property
	Public Overrides Function IsTrialTypeExpired(edition As ILicenseHelpersService.LicenseTypeEnum) As Boolean
		' The Pro edition has its own trial flag; every other edition uses the general one.
		If edition = ILicenseHelpersService.LicenseTypeEnum.Pro Then Return MyAppSettings.IsTrialExpiredPro
		Return Me.IsTrialExpired
	End Function

	Public Overrides Property TrialPeriod As Integer
		Get
			' The trial length is fixed at 20, and the setter ignores assigned values.
			Return 20
		End Get
		Set(value As Integer)
		End Set
	End Property
End Class

Public Class MyAppFormsService
	Inherits ApplicationDxFormsServiceBase

	''' <summary>
	''' Stays Nothing when the form passed in is not a frmMain; every member below checks this and
	''' then skips the action, returns a default or opens standalone windows.
	''' </summary>
	Private m_MainForm As frmMain = Nothing

	Public Sub New(mainForm As Form)
		MyBase.New(mainForm)
		If TypeOf mainForm Is frmMain Then
			m_MainForm = CType(mainForm, frmMain)
		End If
	End Sub

	Public ReadOnly Property AppMainForm As frmMain
		Get
			Return m_MainForm
		End Get
	End Property

	Public Overrides Sub AppendOutput(content As Object)
		If m_MainForm Is Nothing Then Return
		AppMainForm.Output.AppendHighlight(content.ToString())
	End Sub

	Public Overrides Property StatusBarText As String
		Get
			Return m_MainForm?.lblStatusBarText.Caption
		End Get
		Set(value As String)
			' Runs on the UI thread, shows the busy icon and wait cursor, and pumps messages so
			' the new text is painted at once during long work.
			m_MainForm?.StatusBar.CallOnUIThread(Sub()
													 m_MainForm.lblStatusBarText.Caption = value
													 m_MainForm.lblStatusBarText.ImageIndex = 1
													 Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
													 Application.DoEvents()
												 End Sub)
		End Set
	End Property

	Public Overrides Property PropertiesObject() As Object
		Get
			Return m_MainForm?.PropertiesObject
		End Get
		Set(value As Object)
			If m_MainForm Is Nothing Then
				MessageBoxes.ShowInfo("Can't open properties window without Main application window.", "")
			Else
				m_MainForm.PropertiesObject = value
			End If
		End Set
	End Property

	Public Overrides ReadOnly Property PropertiesWindowVisible As Boolean
		Get
			' A panel counts as visible in any state except Hidden, including auto-hide.
			Return If(m_MainForm Is Nothing, False, m_MainForm.pnlProperties.Visibility <> DevExpress.XtraBars.Docking.DockVisibility.Hidden)
		End Get
	End Property
	Public Overrides ReadOnly Property PreviewWindowVisible As Boolean
		Get
			Return If(m_MainForm Is Nothing, False, m_MainForm.pnlPreview.Visibility <> DevExpress.XtraBars.Docking.DockVisibility.Hidden)
		End Get
	End Property

	Public Overrides Sub SetPreviewContent(content As Object)
		If m_MainForm Is Nothing Then
			MessageBoxes.ShowInfo("Can't open preview window without Main application window.", "")
		Else
			' The panel is shown through CallOnUIThread first, and then the preview content is
			' loaded under WorkingIndicator on the preview control.
			AppMainForm.CallOnUIThread(
						  Sub()
							  If m_MainForm.pnlPreview.Visibility <> DevExpress.XtraBars.Docking.DockVisibility.Visible Then
								  m_MainForm.pnlPreview.Visibility = DevExpress.XtraBars.Docking.DockVisibility.Visible
							  End If
						  End Sub
						  )

			WorkingIndicator.Current.Execute(AppMainForm.ucRowPreview, True, Sub()
																				 AppMainForm.ucRowPreview.SetPreviewContent(content)
																			 End Sub, True)
		End If
	End Sub

	Public Overrides Sub AddToNotes(content As Object)
		' Reading frmNotes opens the notes window first, so adding content also brings the window
		' up.
		GlobalAppProperties.AppForms.frmNotes.CallOnUIThread(Sub()
																 GlobalAppProperties.AppForms.frmNotes.AddNotes(content)
															 End Sub)
	End Sub

	Public ReadOnly Property frmCodeSnippets As frmCodeSnippets
		Get
			Return CType(GetMdiChild(GetType(frmCodeSnippets), True), frmCodeSnippets)
		End Get
	End Property

	Public ReadOnly Property frmAllQueries As frmAllQueries
		Get
			Return CType(GetMdiChild(GetType(frmAllQueries), True), frmAllQueries)
		End Get
	End Property

	Public ReadOnly Property frmNotes As frmNotesWindow
		Get
			' GetMdiChild gets the notes window with True passed, and every read of this property
			' also opens it through OpenForm.
			Dim nw As Form = CType(GetMdiChild(GetType(frmNotesWindow), True), frmNotesWindow)
			GlobalAppProperties.AppForms.OpenForm(nw, True)
			Return CType(nw, frmNotesWindow)
		End Get
	End Property

	Public Overloads Sub OpenForm(ByVal frm As Form, Optional bShowWaitForm As Boolean = True)
		If m_MainForm IsNot Nothing Then
			' A window that is already visible is only focused, so calling OpenForm again does not
			' add a second tab.
			If Not frm.Visible Then
				Try
					If bShowWaitForm Then
						ShowWaitForm(Nothing, Nothing)
					End If
					AlreLor.WinForms.GlobalProperties.AppForms.StatusBarText = "Loading form '" & frm.Text & "'..."

					' The form becomes an MDI child and gets its own tab; the notes window gets
					' the notes icon and every other form gets the database icon.
					frm.MdiParent = m_MainForm

					If TypeOf frm Is frmNotesWindow Then
						m_MainForm.TabbedView1.AddDocument(frm).Image = GlobalAppProperties.GlobalImages.GetImage16x16("notes")
					Else
						m_MainForm.TabbedView1.AddDocument(frm).Image = GlobalAppProperties.GlobalImages.GetImage16x16("database")
					End If
					frm.Show()
				Finally
					' The wait form is closed even when adding or showing the form throws.
					CloseWaitForm()
				End Try
			End If
			' Focus runs for both new and already-open windows.
			frm.Focus()
		Else
			' open SDI form
			OpenSDIForm(frm)
		End If
	End Sub
	Public Sub OpenSDIForm(ByVal frm As Form)
		If Not frm.Visible Then
			Try
				ShowWaitForm(Nothing, Nothing)
				AlreLor.WinForms.GlobalProperties.AppForms.StatusBarText = "Loading form '" & frm.Text & "'..."

				' Clearing both Parent and MdiParent lets the form show as a top-level window when
				' there is no main form.
				frm.Parent = Nothing
				frm.MdiParent = Nothing

				frm.Show()

			Finally
				CloseWaitForm()
			End Try
		End If
		frm.Focus()
	End Sub

End Class

''' <summary>
''' Shortcuts over the service registry. AppForms uses GetProviderOrNull, so it and MainForm can be
''' Nothing before registration or without a main window.
''' </summary>
Public Module GlobalAppProperties
	Public ReadOnly Property LicenseHelpers As ILicenseHelpersService
		Get
			Return AppContext.Extensions.License
		End Get
	End Property
	Public ReadOnly Property MainForm As frmMain
		Get
			Return AppForms?.AppMainForm
		End Get
	End Property
	Public ReadOnly Property AppContext As IAppContext
		Get
			Return CommonServiceProviders.AppContext
		End Get
	End Property
	Public ReadOnly Property AppForms As MyAppFormsService
		Get
			Return CType(ServiceProviders.Instance.GetProviderOrNull(Of IApplicationFormsService)(), MyAppFormsService)
		End Get
	End Property

	Public ReadOnly Property MessageBoxes As AlreLor.Services.UI.IMessageBoxes
		Get
			Return CommonServiceProviders.MessageBox
		End Get
	End Property
	Public ReadOnly Property Logger As AlreLor.Services.ILogger
		Get
			Return CommonServiceProviders.Logger
		End Get
	End Property

	Public ReadOnly Property AppStateService As IApplicationState
		Get
			Return ServiceProviders.Instance.GetProvider(Of IApplicationState)()
		End Get
	End Property
	Public ReadOnly Property MarketingHelpers As IMarketingHelperService
		Get
			Return ServiceProviders.Instance.GetProvider(Of IMarketingHelperService)()
		End Get
	End Property

	Public ReadOnly Property Configuration As IConfigurationProvider
		Get
			Return CommonServiceProviders.Configuration
		End Get
	End Property

	Public ReadOnly Property GlobalImages As AlreLor.Services.UI.IGlobalImagesCollectionService
		Get
			Return ServiceProviders.Instance.GetProvider(Of AlreLor.Services.UI.IGlobalImagesCollectionService)()
		End Get
	End Property

	Public ReadOnly Property ExceptionHandler As IExceptionHandlers
		Get
			Return CommonServiceProviders.ExceptionHandler
		End Get
	End Property
End Module

Public Class LplLicenseHelpersService
	Inherits LicenseHelpersService

	''' <summary>
	''' Builds the license helper with the Enterprise license type.
	''' </summary>
	Public Sub New()
		MyBase.New(ILicenseHelpersService.LicenseTypeEnum.Enterprise)
	End Sub

	Overrides Function IsOlderCode(regCode As String) As Boolean
		Try
			' The code is trimmed before any comparison. If it equals one of the five literals in
			' the condition below, it is accepted without hashing.
			regCode = regCode.Trim()

			' exceptional cases with leading 0 letters (assuming Office format)
			If Not (regCode <> "9780728" AndAlso regCode <> "2807978" AndAlso regCode <> "29032011" AndAlso regCode <> "03292011") _
		  OrElse regCode = "20110329" Then
				Return True
			End If

			' The SHA1 hash of the code, as Base64, is compared with stored lines, so the plain
			' codes never appear in the lists.
			Dim hash As New Cryptography.Hash(Cryptography.Hash.Provider.SHA1)
			Dim t = hash.Calculate(New Cryptography.Data(regCode)).Base64

			Dim verCodesTable As String() = New String() {"CEPL/JNv5qgep0aUN8gWLQ==", "j405O0wgVkkaJTxcOmVhICqCrcknq/2x"}
			' Checks each earlier major version from 5 up to one below the current version; if the
			' current major version is 7, versions 5 and 6 are checked, and at 5 or below nothing
			' is checked.
			For lz As Integer = 5 To GlobalAppProperties.AppContext.ApplicationVersionMajor - 1
				For Each verCodeX In verCodesTable
					' Each table entry is decrypted into a resource name, and its "5.0" text is
					' replaced with the version being checked.
					Dim verCode = Cryptography.Symmetric.QuickDecrypt(verCodeX)
					verCode = verCode.Replace("""", "")
					verCode = verCode.Replace("5.0", lz.ToString & ".0")
					Dim st = AlreLor.Helpers.GetEntryAssemblyResourceStream(verCode)
					' A missing resource ends the search for that version and skips its remaining
					' table entries.
					If st Is Nothing Then
						' no more codes for this version
						Exit For
					End If
					Using sr = New StreamReader(st)
						While (Not sr.EndOfStream())
							Dim regCode2 = sr.ReadLine.Trim
							If regCode2 = "" Then Continue While ' skip blank lines
							' Blank lines are skipped, and any line equal to the hash accepts the
							' code immediately.
							If regCode2 = t Then Return True
						End While
					End Using
				Next
			Next

		Catch ex As Exception
			' Any error during the check is passed to the debug exception handler, and the code is
			' then treated as not older.
			ExceptionHandler.HandleDebugException(ex)
		End Try

		Return False
	End Function

End Class

Public Class MarketingHelperService
	Inherits AlreLor.Services.RunningApplication.MarketingHelpersServiceBase

	Private Function GetRandomSlogan() As String
		Dim slogans = {
		  "Discover the power to parse your data",
		"Empower your database with robust parsing",
		"A simple solution for data parsing",
		"A smarter approach to data parsing",
		"Inspired by efficiency, driven by results",
		"Going beyond the surface of big data",
		"Our lizard reads everything",
		"The best way to chew through data",
		"Munching through data for results",
		"Turning big data into something manageable",
		"Breaking data down into its simplest pieces",
		"A reliable parser for big data",
		"Big data has never been so easy to parse",
		"Chewing through big data like green leaves",
		"Find any detail in any database",
		"The fastest way to find answers in a data maze",
		"Precise results for the largest datasets",
		"Your ultimate data forensics GUI tool"
	  }

		' Next() never returns a negative number, so the Mod result is always a valid index into
		' the array.
		Return slogans(CommonServiceProviders.RandomNumberGeneretor.Next() Mod slogans.Length)
	End Function

	Private Function GetRandomTweet() As String
		Dim list = {
		  "Need to make sense of your data or server logs? Take a look at this software from @examplevendor: Log Parser Lizard for Microsoft #LogParser https://vendor.example/product.aspx?src=inapp_shr #SQL #LogManagement",
		  "Just downloaded Log Parser Lizard from @examplevendor: a GUI tool that uses SQL to load data from log files, SQL Server databases, XML files, Active Directory, and more https://vendor.example/product.aspx?src=inapp_shr #SQL #LogManagement",
		  "I am using Log Parser Lizard https://vendor.example/product.aspx?src=inapp_shr — a GUI for Microsoft #LogParser by @examplevendor",
		  "I am using Log Parser Lizard (by @examplevendor) to analyze system logs and text files using SQL queries https://vendor.example/product.aspx?src=inapp_shr #SQL #LogManagement",
		  "Just downloaded Log Parser Lizard from @examplevendor — a GUI for Microsoft #LogParser https://vendor.example/product.aspx?src=inapp_shr #SQL #LogManagement"
	  }

		Return list(CommonServiceProviders.RandomNumberGeneretor.Next() Mod list.Length)
	End Function

	Public Overrides Function GetText(urlType As IMarketingHelperService.MarketingHelperType) As String
		If urlType = IMarketingHelperService.MarketingHelperType.Slogan Then
			Return GetRandomSlogan()
		End If
		Return MyBase.GetText(urlType)
	End Function

	Public Overrides Function GetUrl(urlType As IMarketingHelperService.MarketingHelperType) As String
		If urlType = IMarketingHelperService.MarketingHelperType.AppUrl Then
			Return "https://vendor.example/product.aspx"
		ElseIf urlType = IMarketingHelperService.MarketingHelperType.SocialNetwork_Twitter Then
			' EscapeUriString leaves "#" as it is, so it is replaced with %23; otherwise the
			' hashtags would be read as a URL fragment and cut from the tweet text.
			Return "https://twitter.com/intent/tweet?text=" & System.Uri.EscapeUriString(GetRandomTweet()).Replace("#", "%23")
		ElseIf urlType = IMarketingHelperService.MarketingHelperType.SocialNetwork_LinkedIn Then
			' The shared link is the AppUrl value from this method, and the summary uses a random
			' tweet escaped in the same way as above.
			Return "https://www.linkedin.com/shareArticle?mini=true&url=" & System.Uri.EscapeUriString(GetUrl(IMarketingHelperService.MarketingHelperType.AppUrl)) _
					& "&title=" & System.Uri.EscapeUriString(AppContext.ApplicationName) & "&summary=" & System.Uri.EscapeUriString(GetRandomTweet()).Replace("#", "%23")
		End If
		' All other link types, and all texts except Slogan, come from the base class.
		Return MyBase.GetUrl(urlType)
	End Function
End Class
