' Shows program output in a rich-edit control and lets the user copy, clear, save, share or mail
' it from a ribbon built from the ToolbarCommands enum. Every append helper funnels into AppendLog
' or the text worker, masking text first when MaskSensitiveInformation is set; AppendLog either
' queues a (text, style) pair in the log collection or writes it at once, depending on
' m_ConsumerProducerPattern. Ribbon clicks go through ExecuteToolbarCommand or
' ToolbarButtonCheckStateChanged, and both end with UpdateRibbonStates so check marks match the
' control. Save, share and mail all export either the whole document or only its selection, and
' several paths stop early once the trial has expired.
Imports System.Diagnostics.CodeAnalysis
Imports DevExpress.XtraBars
Imports DevExpress.XtraRichEdit.API.Native
Imports System.ComponentModel
Imports System.Reflection
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraRichEdit
Imports DevExpress.XtraRichEdit.Model
Imports System.Linq
Imports System.Collections.Generic
Imports System.Collections.Concurrent
Imports AlreLor.TextUtils
Imports AlreLor.Utilities
Imports AlreLor.Services.Logging
Imports AlreLor.Services.UI

Partial Public Class ucOutputWindow
    Inherits DevExpress.XtraEditors.XtraUserControl

    Public WithEvents RichEditCtl As DevExpress.XtraRichEdit.RichEditControl
    Friend WithEvents RibbonControl1 As DevExpress.XtraBars.Ribbon.RibbonControl

    ''' <summary>
    ''' Cached file name proposed by the Save As dialog; it is filled on first use and then replaced
    ''' by the name the user last picked.
    ''' </summary>
    Dim DefaultSaveAsFileName As String

#Region "Appending text to the control"
    ''' <summary>
    ''' When True, appended text is queued in log instead of being written straight into the
    ''' control.
    ''' </summary>
    Private m_ConsumerProducerPattern As Boolean
    ''' <summary>
    ''' Queue of (text, style) pairs, filled only while m_ConsumerProducerPattern is True.
    ''' </summary>
    Private log As BlockingCollection(Of Tuple(Of String, String))

#End Region

#Region "Properties"
    ''' <summary>
    ''' Setting this also calls SetEditMode with the opposite value, so the edit-mode UI follows the
    ''' control's read-only state.
    ''' </summary>
    Public Property [ReadOnly] As Boolean
        Get
            Return RichEditCtl.ReadOnly
        End Get
        Set(value As Boolean)
            RichEditCtl.ReadOnly = value
            SetEditMode(Not value)
        End Set
    End Property

    ''' <summary>
    ''' Reads the checked state of ribbon item 11; Save and the share wizard use it to decide
    ''' whether to export only the selection.
    ''' </summary>
    Private ReadOnly Property chkSelectionOnly As Boolean
        Get
            Return RibbonMenuHelpers.IsRibbonItemChecked(RibbonControl1, 11)
        End Get
    End Property

    Public ReadOnly Property HtmlText As String
        Get
            Return RichEditCtl.HtmlText
        End Get
    End Property

    Public WriteOnly Property EnableSyntaxHyghlighter As Boolean
        Set(value As Boolean)
        End Set
    End Property

    Public Property AskToSaveDocumentOnClose As Boolean

    Public Property AllowCopyInTrial As Boolean
#End Region

#Region "Appending text"
    ''' <summary>
    ''' Every styled append ends here, so masking is applied at this point even when the caller has
    ''' already masked the text.
    ''' </summary>
    Private Sub AppendLog(text As String, style As String)
        If MaskSensitiveInformation Then
            text = TextUtils.TextHelpers.MaskSensitiveInformation(text, "**** THE LINE IS REMOVED. MAY CONTAIN SENSITIVE INFORMATION ****")
        End If

        ' Queued pairs keep their order in the collection; the direct path writes through
        ' AppentTextWorker on the calling thread.
        If (m_ConsumerProducerPattern) Then
            log.Add(Tuple.Create(Of String, String)(text, style))
        Else
            AppentTextWorker(Tuple.Create(Of String, String)(text, style))
        End If
    End Sub
#End Region

#Region "Property Pages"
    Public Sub CreateRibbon()
        ' Skipping this in the designer avoids building ribbon items and hooking handlers at
        ' design time.
        If SkinHelpers.IsInDesignMode Then Return
        RibbonMenuHelpers.CreateRibbonButtons(Ribbon, GetType(ToolbarCommands), 0) 'create appl specific buttons, do not add, do not clear the ribbon
        RibbonControl1.ShowApplicationButton = DevExpress.Utils.DefaultBoolean.False
        Ribbon.Minimized = True
        ' Each ribbon click is routed to the shared default handler, which calls back into
        ' ExecuteToolbarCommand or ToolbarButtonCheckStateChanged.
        AddHandler RibbonControl1.ItemClick,
            Sub(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
                RibbonMenuHelpers.DefaultRibbonCommandHandler(sender, e, AddressOf ExecuteToolbarCommand,
                                                              AddressOf ToolbarButtonCheckStateChanged)
            End Sub

        'hide ribbon when not active, DEFAULT DOES NOT SOLVE THIS ;-( DEV Express is concentrating on new versions :-(
        AddHandler CType(Ribbon.Manager, DevExpress.XtraBars.BarManager).ShortcutItemClick,
            Sub(s, e)
                ' Walks from the ribbon up two parent levels to its docking container; if no such
                ' container is found, shortcuts are left alone.
                Dim doc = TryCast(CType(CType(s, DevExpress.XtraBars.Ribbon.RibbonBarManager).Ribbon, Control)?.Parent?.Parent, DevExpress.XtraBars.Docking.ControlContainer)
                If doc IsNot Nothing Then
                    ' A shortcut is cancelled unless this ribbon's host is the panel's active
                    ' control, so only the focused output window reacts to its keys.
                    If doc.Panel.ActiveControl IsNot TryCast(s, RibbonBarManager).Ribbon.Parent Then
                        e.Cancel = True
                    End If
                End If
            End Sub

        ' Clears focus inside the user control before the initial sync of the check items.
        ActiveControl = Nothing
        UpdateRibbonStates()
    End Sub

    Protected Overridable Sub ToolbarButtonCheckStateChanged(cmd As String,
                                                             bChecked As Boolean,
                                                             e As ItemClickEventArgs)
        ' Command strings are parsed by enum name; an empty string or one that does not parse
        ' (which throws ArgumentException) is ignored.
        If String.IsNullOrEmpty(cmd) Then Return

        Dim enumCmd As ToolbarCommands
        Try
            enumCmd = CType(System.Enum.Parse(GetType(ToolbarCommands), cmd), ToolbarCommands)
        Catch ex As ArgumentException
            Return
        End Try

        Select Case enumCmd
            ' Both cases flip the current state of the control instead of reading bChecked, and
            ' UpdateRibbonStates then sets the check marks to match.
            Case ToolbarCommands.EditMode
                Me.ReadOnly = Not Me.ReadOnly
            Case ToolbarCommands.WordWrap
                RichEditCtl.Views.SimpleView.WordWrap = Not RichEditCtl.Views.SimpleView.WordWrap
        End Select

        UpdateRibbonStates()

    End Sub


    Public Sub ExecuteToolbarCommand(cmd As String, Optional e As ItemClickEventArgs = Nothing)
        If String.IsNullOrEmpty(cmd) Then Return

        Dim enumCmd As ToolbarCommands
        Try
            enumCmd = CType(System.Enum.Parse(GetType(ToolbarCommands), cmd), ToolbarCommands)
        Catch ex As ArgumentException
            Return
        End Try

        Select Case enumCmd
            Case ToolbarCommands.Copy
                'FEATURE REQUEST #125
                If AllowCopyInTrial OrElse (Not GlobalProperties.AppContext.Extensions?.IsTrialExpired).GetValueOrDefault Then
                    RichEditCtl.Copy()
                End If
            Case ToolbarCommands.SelectAll
                RichEditCtl.SelectAll()
            Case ToolbarCommands.Clear
                ClearText()
            Case ToolbarCommands.SaveAs
                SaveAs()
            Case ToolbarCommands.AddToNotes
                AddToNotes()
            Case ToolbarCommands.Find
                RichEditCtl.ShowSearchForm()
            Case ToolbarCommands.PrintPreview
                RichEditCtl.ShowPrintPreview()
            Case ToolbarCommands.Share
                OpenShareDialogBox()
            Case ToolbarCommands.SendMail
                OpenSendMailDialogBox()
            ' Unknown commands throw only while a debugger is attached; otherwise they are ignored
            ' and the ribbon is still refreshed.
            Case Else
                If Debugger.IsAttached Then Throw New NotImplementedException("Undefined menu command (this command is just for debug purposes): " & Command())
        End Select

        UpdateRibbonStates()

    End Sub

    ''' <summary>
    ''' Uses reflection over ToolbarCommands, reading each member's MenuItemAttribute, to find the
    ''' check items and sync them with the control.
    ''' </summary>
    Protected Sub UpdateRibbonStates()
        Try
            Dim enumType As Type = GetType(ToolbarCommands)
            For Each item In [Enum].GetValues(enumType)
                Dim memInfo As FieldInfo = enumType.GetField([Enum].GetName(enumType, item))
                Dim atts As MenuItemAttribute = DirectCast(Attribute.GetCustomAttribute(memInfo, GetType(MenuItemAttribute), True), MenuItemAttribute)
                If atts IsNot Nothing Then
                    If atts.IsCheckItem Then
                        ' The bar item is looked up by id, computed as a fixed base plus the enum
                        ' value; if no item is found, setting Checked throws and the outer Try
                        ' swallows it unless debugging.
                        Dim bcItem As BarCheckItem = Ribbon.Items.FindById(123456789 + item)
                        Select Case CType(item, ToolbarCommands)
                            Case ToolbarCommands.WordWrap
                                bcItem.Checked = RichEditCtl.Views.SimpleView.WordWrap
                            Case ToolbarCommands.EditMode
                                bcItem.Checked = Not Me.ReadOnly
                            ' SaveSelectionOnly is left as the user set it, because its state is a
                            ' user choice and not a property of the control.
                            Case ToolbarCommands.SaveSelectionOnly
                            Case Else
                                If Debugger.IsAttached Then
                                    GlobalProperties.Logger.Error("There is toolbar check item that is not updated: " & bcItem.Caption, Nothing)
                                End If
                        End Select
                    End If
                End If
            Next
        Catch ex As Exception
            ' Outside the debugger, any failure while syncing is swallowed so a ribbon mismatch
            ' never stops the caller.
            If Debugger.IsAttached Then Throw
        End Try
    End Sub

    Public Sub SaveAs(Optional fname As String = "")
        ' An empty name opens the Save As dialog; a non-empty name skips the dialog and saves
        ' straight to that path.
        If fname = "" Then
            Dim fileFilters As String = "Word RTF file (*.rtf)|*.rtf|HTML File (*.html)|*.html|Text File (*.txt)|*.txt|MS Word Open XML document (*.docx)|*.docx|Word document (*.doc)|*.doc|Open Office Text document(*.odt)|*.odt|Portable Document Format (*.pdf)|*.pdf|MHT File (*.mht)|*.mht|All files (*.*)|*.*"

            If String.IsNullOrEmpty(DefaultSaveAsFileName) Then
                DefaultSaveAsFileName = GetDefaultSaveAsFileName()
            End If

            Dim selectedFile As String = ServiceProviders.Instance.GetProvider(Of ICommonDialogsService)().ShowSaveFile(DefaultSaveAsFileName, fileFilters, Nothing, 0)

            ' A cancelled dialog returns Nothing, and nothing is saved or reported.
            If selectedFile Is Nothing Then Return
            If GlobalProperties.AppContext.Extensions?.IsTrialExpired Then Return

            ' Only the file name is kept, so the next dialog proposes the same name.
            DefaultSaveAsFileName = IO.Path.GetFileName(selectedFile)
            fname = selectedFile
        End If

        ' This check also covers callers that pass a file name directly; a Nothing Extensions
        ' counts as not expired here.
        If GlobalProperties.AppContext.Extensions?.IsTrialExpired Then Return

        Save(fname)
        ' The saved path is reported to the IReportFileSaved provider only after Save returns
        ' without throwing.
        ServiceProviders.Instance.GetProvider(Of IReportFileSaved).ReportFileSaved(fname)

    End Sub

    Public Sub AddToNotes()
        GlobalProperties.AppForms.AddToNotes(GetDocumentSelection())
    End Sub


    ''' <summary>
    ''' Save in the default format.
    ''' If the user selects the file in the dialog and gives it ".rtf" extension, then it is saved in RTF format.
    ''' If it gives ".doc" extension, then it is saved in DOC format.
    ''' </summary>
    ''' <param name="fname"></param>
    Public Sub Save(fname As String)
        With RichEditCtl
            ' Title and creator metadata are set on the live document before any export, so every
            ' format, including PDF, carries them.
            .Document.DocumentProperties.Title = IO.Path.GetFileNameWithoutExtension(fname) & " - created using " & GlobalProperties.AppContext.ApplicationName & " from www.contoso.example"
            .Document.DocumentProperties.Creator = GlobalProperties.AppContext.ApplicationName & " - Contoso Software (www.contoso.example)"
        End With

        ' The test ignores case, so "report.Pdf" also takes the PDF path; this export covers the
        ' whole control and ignores the selection-only option.
        If fname.ToUpper.EndsWith(".PDF") Then
            'pdf files are saved in a different way.
            RichEditCtl.ExportToPdf(fname)
            Return
        End If

        ' Other extensions save either the selection or the whole document, in the format chosen
        ' from the extension.
        Dim dsel As DevExpress.XtraRichEdit.API.Native.Document = GetDocumentSelectionIfCheckedInMenu()
        dsel.SaveDocument(fname, GetRichEditDocumentFormatFromFileName(fname))
    End Sub


    ''' <summary>
    ''' Builds one export target per supported extension plus PDF, all in the temp folder under the
    ''' default name; nothing is written until the wizard calls a delegate.
    ''' </summary>
    Public Sub OpenShareDialogBox()
        Dim defaultFileName = GetDefaultSaveAsFileName()

        Dim formats As New List(Of frmFileSharingWizard.FileExportDelegate)

        For Each suporrtedExt As String In SupportedRichEditExportFormats
            formats.Add(New frmFileSharingWizard.FileExportDelegate With {.FilePath = IO.Path.Combine(IO.Path.GetTempPath, defaultFileName & "." & suporrtedExt),
                                                                         .ExportDelegate = New Action(Of String)(
                                                                            Sub(f)
                                                                                ' The selection-only state is read when the wizard
                                                                                ' runs the export, not when the list is built.
                                                                                Dim dsel As DevExpress.XtraRichEdit.API.Native.Document = GetDocumentSelectionIfCheckedInMenu()
                                                                                dsel.SaveDocument(f, GetRichEditDocumentFormatFromFileName(f))
                                                                            End Sub)})
        Next

        formats.Add(New frmFileSharingWizard.FileExportDelegate With {.FilePath = IO.Path.Combine(IO.Path.GetTempPath, defaultFileName & ".pdf"),
                                                                 .ExportDelegate = New Action(Of String)(
                                                                    Sub(f)
                                                                        ' The PDF target always exports the whole control,
                                                                        ' as Save does.
                                                                        RichEditCtl.ExportToPdf(f)
                                                                    End Sub)})

        CommonUiDialogs.ShowFileSharingWizard(formats, True)
    End Sub

    Public Sub OpenSendMailDialogBox()
        ' Mailing stops once the trial has expired; a Nothing Extensions does not stop it.
        If GlobalProperties.AppContext.Extensions?.IsTrialExpired Then Return
        Dim defaultFileName As String = GetDefaultSaveAsFileName()
        Dim tfName As String = IO.Path.Combine(IO.Path.GetTempPath, defaultFileName & ".html")
        'PDF is not supported directly, so HTML is used
        Dim doc = RichEditCtl?.Document
        If doc Is Nothing Then Return

        ' The flag is fixed to True, so the mail attachment and body always come from the
        ' selection and not from the ribbon option.
        Dim selectionOnly As Boolean = True

        If selectionOnly Then
            doc = GetDocumentSelection(doc)
        End If

        doc.SaveDocument(tfName, GetRichEditDocumentFormatFromFileName(tfName))

        ' The selection's plain text becomes the message body, and the HTML file is passed as the
        ' attachment.
        CommonUiDialogs.ShowEmailClient(tfName, "Sending: " & defaultFileName, doc.Text, True)
    End Sub


    Public Sub ClearText()
        ' The delete is marshalled onto the control's UI thread, so ClearText can be called from
        ' worker threads.
        ExtensionsUI.CallOnUIThread(RichEditCtl, Sub()
                                                     Try
                                                         ' Deleting the full document range empties the
                                                         ' control; failures are reported only while a
                                                         ' debugger is attached.
                                                         RichEditCtl.Document.Delete(RichEditCtl.Document.Range)
                                                     Catch ex As Exception
                                                         If Debugger.IsAttached Then
                                                             GlobalProperties.ExceptionHandler.HandleDebugException(ex)
                                                         End If
                                                     End Try
                                                 End Sub)
    End Sub

    Public Sub Append(rawtext As String, Optional ByVal style As String = Nothing)
        If MaskSensitiveInformation Then
            Text = TextUtils.TextHelpers.MaskSensitiveInformation(Text, "**** THE LINE IS REMOVED. MAY CONTAIN SENSITIVE INFORMATION ****")
        End If

        ' Only the style "html", matched ignoring case, converts the raw text into HTML before it
        ' is logged.
        If String.Compare(style, "html", True) = 0 Then
            rawtext = StringHelpers.StringToHtml(rawtext)
        End If

        AppendLog(rawtext, style)
    End Sub


    Public Sub AppendLine(rawtext As String, Optional style As String = Nothing)
        ' For example, AppendLine("done", "Warning") appends "done" followed by CR LF in the
        ' Warning style.
        Append(rawtext & vbCrLf, style)
    End Sub

    Public Sub AppendHtmlLine(text As String)
        If MaskSensitiveInformation Then
            text = TextUtils.TextHelpers.MaskSensitiveInformation(text, "**** THE LINE IS REMOVED. MAY CONTAIN SENSITIVE INFORMATION ****")
        End If
        ' A "<br />" is added instead of CR LF because this text is HTML markup.
        AppendHtml(text & "<br />")
    End Sub

    Public Sub AppendHtml(text As String)
        If MaskSensitiveInformation Then
            text = TextUtils.TextHelpers.MaskSensitiveInformation(text, "**** THE LINE IS REMOVED. MAY CONTAIN SENSITIVE INFORMATION ****")
        End If

        ' Unlike Append with style "html", the markup is passed on unconverted, so callers must
        ' supply valid HTML.
        If (m_ConsumerProducerPattern) Then
            log.Add(Tuple.Create(Of String, String)(text, "html"))
        Else
            AppentTextWorker(Tuple.Create(Of String, String)(text, "html"))
        End If
    End Sub

    Public Sub AppendHighlight(text As String)
        If MaskSensitiveInformation Then
            text = TextUtils.TextHelpers.MaskSensitiveInformation(text, "**** THE LINE IS REMOVED. MAY CONTAIN SENSITIVE INFORMATION ****")
        End If
        Append(text, "Highlight")
    End Sub

    Public Sub AppendHighlightLine(text As String)
        If MaskSensitiveInformation Then
            text = TextUtils.TextHelpers.MaskSensitiveInformation(text, "**** THE LINE IS REMOVED. MAY CONTAIN SENSITIVE INFORMATION ****")
        End If
        AppendLine(text, "Highlight")
    End Sub

    Public Sub AppendErrorLine(text As String)
        If MaskSensitiveInformation Then
            text = TextUtils.TextHelpers.MaskSensitiveInformation(text, "**** THE LINE IS REMOVED. MAY CONTAIN SENSITIVE INFORMATION ****")
        End If
        ' The text is padded with blank lines, so AppendErrorLine("x") writes CR LF, "x", CR LF,
        ' CR LF in the Critical style.
        AppendLine(vbCrLf & text & vbCrLf, "Critical")
    End Sub
    Public Sub AppendError(text As String)
        If MaskSensitiveInformation Then
            text = TextUtils.TextHelpers.MaskSensitiveInformation(text, "**** THE LINE IS REMOVED. MAY CONTAIN SENSITIVE INFORMATION ****")
        End If
        Append(text, "Critical")
    End Sub


    Public Sub AppendWarningLine(text As String)
        If MaskSensitiveInformation Then
            text = TextUtils.TextHelpers.MaskSensitiveInformation(text, "**** THE LINE IS REMOVED. MAY CONTAIN SENSITIVE INFORMATION ****")
        End If
        AppendLine(text, "Warning")
    End Sub

    Public Sub AppendWarning(text As String)
        If MaskSensitiveInformation Then
            text = TextUtils.TextHelpers.MaskSensitiveInformation(text, "**** THE LINE IS REMOVED. MAY CONTAIN SENSITIVE INFORMATION ****")
        End If
        Append(text, "Warning")
    End Sub

    Public Sub AppendDebugLine(text As String)
        If MaskSensitiveInformation Then
            text = TextUtils.TextHelpers.MaskSensitiveInformation(text, "**** THE LINE IS REMOVED. MAY CONTAIN SENSITIVE INFORMATION ****")
        End If
        ' Debug output uses the "Disabled" style.
        AppendLine(text, "Disabled")
    End Sub

    Public Sub AppendDebug(text As String)
        If MaskSensitiveInformation Then
            text = TextUtils.TextHelpers.MaskSensitiveInformation(text, "**** THE LINE IS REMOVED. MAY CONTAIN SENSITIVE INFORMATION ****")
        End If
        Append(text, "Disabled")
    End Sub

    Public Sub AppendInformationLine(text As String)
        If MaskSensitiveInformation Then
            text = TextUtils.TextHelpers.MaskSensitiveInformation(text, "**** THE LINE IS REMOVED. MAY CONTAIN SENSITIVE INFORMATION ****")
        End If
        AppendLine(text, "Information")
    End Sub


    Public Sub AppendInformation(text As String)
        If MaskSensitiveInformation Then
            text = TextUtils.TextHelpers.MaskSensitiveInformation(text, "**** THE LINE IS REMOVED. MAY CONTAIN SENSITIVE INFORMATION ****")
        End If
        Append(text, "Information")
    End Sub


    Public Sub InsertText(text As String)
        If MaskSensitiveInformation Then
            text = TextUtils.TextHelpers.MaskSensitiveInformation(text, "**** THE LINE IS REMOVED. MAY CONTAIN SENSITIVE INFORMATION ****")
        End If

        ' Replaces the current selection, or inserts at the caret when the selection is empty; if
        ' the control or its document is Nothing, nothing happens.
        RichEditCtl?.Document?.Replace(RichEditCtl?.Document?.Selection, text)
    End Sub

    Public Sub AppendTextInline(text As String, Optional style As String = Nothing)
        ' Empty or null text is dropped before masking.
        If String.IsNullOrEmpty(text) Then Return
        If MaskSensitiveInformation Then
            text = TextUtils.TextHelpers.MaskSensitiveInformation(text, "**** THE LINE IS REMOVED. MAY CONTAIN SENSITIVE INFORMATION ****")
        End If
        ' Always writes directly and skips the queue, so with queuing on this text can appear
        ' before queued text that has not yet been written.
        AppentTextWorker(New Tuple(Of String, String)(text, style))
    End Sub


#End Region

#Region "ILogger"
    ''' <summary>
    ''' Each call returns a new logger bound to this output window.
    ''' </summary>
    Public Function CreateLoggerService() As Services.DevexpressOutputWindowConrolLogger
        Return New Services.DevexpressOutputWindowConrolLogger(Me)
    End Function

#End Region

    ''' <summary>
    ''' Shared by Save and the share wizard so that both follow the selection-only option in the
    ''' same way.
    ''' </summary>
    Protected Function GetDocumentSelectionIfCheckedInMenu() As DevExpress.XtraRichEdit.API.Native.Document
        If chkSelectionOnly Then
            Return GetDocumentSelection(RichEditCtl?.Document)
        Else
            Return RichEditCtl?.Document
        End If
    End Function

    Protected Function GetDocumentSelection() As DevExpress.XtraRichEdit.API.Native.Document
        Return GetDocumentSelection(RichEditCtl?.Document)
    End Function

    Protected Overridable Function GetDefaultSaveAsFileName() As String

        ' The name is built from the application code name, " out ", and today's date; because
        ' DateTime.Today is midnight, the "hhmm" part always comes out as "1200".
        Return GlobalProperties.AppContext.ApplicationCodeName + " out " + DateTime.Today.ToString("yyyyMMddhhmm")
    End Function

End Class
