' Configures and drives a DevExpress RichEditControl used as a mostly read-only output pane with a
' ribbon. SetSkinStyles builds named character styles from the current skin; document
' initialization, Load and a skin-change callback all re-run it, so it must update existing styles
' in place. Load sets control options, builds the ribbon and applies the read-only layout through
' SetEditMode. When m_ConsumerProducerPattern is set, Load also starts a background task that
' drains the log queue into the document through AppentTextWorker on the UI thread. The
' m_bFormCompleatelyLoaded flag, set as Load's last step, holds that task back until loading
' finishes.
Option Explicit On
Imports Humanizer
Imports DevExpress.Printing
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraBars
Imports DevExpress.XtraRichEdit.Commands
Imports DevExpress.XtraEditors
Imports DevExpress.XtraRichEdit
Imports DevExpress.XtraRichEdit.API.Native
Imports AlreLor.Services.UI
Imports DevExpress.Utils.DPI
Imports DevExpress.XtraRichEdit.Export.Html
Imports DevExpress.Utils.Menu
Imports AlreLor.CommonServiceProviders
Imports DevExpress.Dialogs.Core
Imports AlreLor.Shared
Imports System.IO
Imports System.ComponentModel

Partial Public Class ucOutputWindow
    Inherits DevExpress.XtraEditors.XtraUserControl

    ''' <summary>
    ''' Stays False until the final statement of ucOutputWindow_Load. The consumer task reads it
    ''' through Volatile.Read and holds each dequeued item until it turns True.
    ''' </summary>
    Private m_bFormCompleatelyLoaded As Boolean

    ''' <summary>
    ''' Shared so any RichEditControl can be styled, not only this control's. Each named style
    ''' follows the same pattern: look it up by name, create and add it only if absent, then
    ''' overwrite its colors and flags from the current skin. Because of this, repeated calls after
    ''' a skin change refresh the same style objects rather than adding duplicates.
    ''' </summary>
    Friend Shared Sub SetSkinStyles(RichEditCtl As DevExpress.XtraRichEdit.RichEditControl)
        ' With no document there is nothing to style, so the call is a no-op. This also covers
        ' calls that arrive before the control has created its document.
        If RichEditCtl.Document Is Nothing Then
            Return
        End If

        'NOTE: Setup default styles
        Dim fontName = RichEditCtl.Appearance.Text.Font.Name
        ' DefaultCharacterProperties.FontSize is a nullable Single, so the control's font size is
        ' wrapped before assignment.
        Dim fontSize = New Single?(RichEditCtl.Appearance.Text.Font.Size)
        ' The document defaults copy the control's own appearance font. Load sets FontSource to
        ' Control, so a skin or font change followed by this method keeps the plain text in step
        ' with the control.
        RichEditCtl.Document.DefaultCharacterProperties.FontName = fontName
        RichEditCtl.Document.DefaultCharacterProperties.FontSize = fontSize

        RichEditCtl.Document.DefaultParagraphProperties.LineSpacingType = ParagraphLineSpacing.Single

        'NOTE: Setup Hyperlink color for skins
        Dim name1 = $"Hyperlink"
        ' Item returns Nothing when no style has this name, which triggers the create-and-add
        ' branch below. After the first call the style exists and only its properties are changed.
        Dim hyperStyle = RichEditCtl?.Document?.CharacterStyles.Item(name1)
        If hyperStyle Is Nothing Then
            hyperStyle = RichEditCtl?.Document?.CharacterStyles.CreateNew
            hyperStyle.Name = name1
            RichEditCtl?.Document?.CharacterStyles.Add(hyperStyle)
        End If

        Dim HyperlinkTextColor = SkinHelpers.Instance.HyperlinkTextColor
        ' The color is passed through GetCleanRgbColor before it is assigned. Most of the styles
        ' below follow the same route.
        hyperStyle.ForeColor = SkinHelpers.Instance.GetCleanRgbColor(HyperlinkTextColor)


        'NOTE: Setup field title style
        name1 = $"FieldTitle"
        hyperStyle = RichEditCtl?.Document?.CharacterStyles.Item(name1)
        If hyperStyle Is Nothing Then
            hyperStyle = RichEditCtl?.Document?.CharacterStyles.CreateNew
            hyperStyle.Name = name1
            RichEditCtl?.Document?.CharacterStyles.Add(hyperStyle)
        End If
        HyperlinkTextColor = SkinHelpers.Instance.FieldTitle
        hyperStyle.ForeColor = SkinHelpers.Instance.GetCleanRgbSkinColor(HyperlinkTextColor)
        ' FieldTitle is the only one of these colored styles that is also bold.
        hyperStyle.Bold = True

        'Error Styles
        name1 = $"Error"
        hyperStyle = RichEditCtl?.Document?.CharacterStyles.Item(name1)
        If hyperStyle Is Nothing Then
            hyperStyle = RichEditCtl?.Document?.CharacterStyles.CreateNew
            hyperStyle.Name = name1
            RichEditCtl?.Document?.CharacterStyles.Add(hyperStyle)
        End If
        HyperlinkTextColor = SkinHelpers.Instance.ErrorColor
        hyperStyle.ForeColor = SkinHelpers.Instance.GetCleanRgbColor(HyperlinkTextColor)

        'Critical
        name1 = $"Critical"
        hyperStyle = RichEditCtl?.Document?.CharacterStyles.Item(name1)
        If hyperStyle Is Nothing Then
            hyperStyle = RichEditCtl?.Document?.CharacterStyles.CreateNew
            hyperStyle.Name = name1
            RichEditCtl?.Document?.CharacterStyles.Add(hyperStyle)
        End If
        HyperlinkTextColor = SkinHelpers.Instance.RedSkinColor
        ' Critical sets both colors, back from the red skin color and fore from the white one, so
        ' the text shows as a filled band rather than colored letters.
        hyperStyle.BackColor = SkinHelpers.Instance.GetCleanRgbColor(HyperlinkTextColor)
        HyperlinkTextColor = SkinHelpers.Instance.WhiteSkinColor
        hyperStyle.ForeColor = SkinHelpers.Instance.GetCleanRgbColor(HyperlinkTextColor)

        'Setup special Warning style
        name1 = $"Warning"
        hyperStyle = RichEditCtl?.Document?.CharacterStyles.Item(name1)
        If hyperStyle Is Nothing Then
            hyperStyle = RichEditCtl?.Document?.CharacterStyles.CreateNew
            hyperStyle.Name = name1
            RichEditCtl?.Document?.CharacterStyles.Add(hyperStyle)
        End If
        HyperlinkTextColor = SkinHelpers.Instance.WarningColor
        hyperStyle.ForeColor = SkinHelpers.Instance.GetCleanRgbColor(HyperlinkTextColor)

        'Question
        name1 = $"Question"
        hyperStyle = RichEditCtl?.Document?.CharacterStyles.Item(name1)
        If hyperStyle Is Nothing Then
            hyperStyle = RichEditCtl?.Document?.CharacterStyles.CreateNew
            hyperStyle.Name = name1
            RichEditCtl?.Document?.CharacterStyles.Add(hyperStyle)
        End If
        HyperlinkTextColor = SkinHelpers.Instance.QuestionColor
        hyperStyle.ForeColor = SkinHelpers.Instance.GetCleanRgbColor(HyperlinkTextColor)

        'BlueText
        name1 = $"BlueText"
        hyperStyle = RichEditCtl?.Document?.CharacterStyles.Item(name1)
        If hyperStyle Is Nothing Then
            hyperStyle = RichEditCtl?.Document?.CharacterStyles.CreateNew
            hyperStyle.Name = name1
            RichEditCtl?.Document?.CharacterStyles.Add(hyperStyle)
        End If
        HyperlinkTextColor = SkinHelpers.Instance.BlueSkinColor
        hyperStyle.ForeColor = SkinHelpers.Instance.GetCleanRgbColor(HyperlinkTextColor)

        'Information color
        name1 = $"Information"
        hyperStyle = RichEditCtl?.Document?.CharacterStyles.Item(name1)
        If hyperStyle Is Nothing Then
            hyperStyle = RichEditCtl?.Document?.CharacterStyles.CreateNew
            hyperStyle.Name = name1
            RichEditCtl?.Document?.CharacterStyles.Add(hyperStyle)
        End If
        HyperlinkTextColor = SkinHelpers.Instance.InformationTextColor
        hyperStyle.ForeColor = SkinHelpers.Instance.GetCleanRgbColor(HyperlinkTextColor)


        'Highlight
        name1 = $"Highlight"
        hyperStyle = RichEditCtl?.Document?.CharacterStyles.Item(name1)
        If hyperStyle Is Nothing Then
            hyperStyle = RichEditCtl?.Document?.CharacterStyles.CreateNew
            hyperStyle.Name = name1
            RichEditCtl?.Document?.CharacterStyles.Add(hyperStyle)
        End If
        ' Highlight uses one of two fixed color pairs, picked by IsDarkTheme, instead of reading
        ' skin colors. A theme switch that fires the skin-change callback re-evaluates this
        ' choice.
        HyperlinkTextColor = If(AlreLor.Shared.SkinHelpers.Instance.IsDarkTheme, ColorTranslator.FromHtml("#102E4E"), ColorTranslator.FromHtml("#FDF6E3"))
        hyperStyle.BackColor = HyperlinkTextColor
        HyperlinkTextColor = If(AlreLor.Shared.SkinHelpers.Instance.IsDarkTheme, ColorTranslator.FromHtml("#00BFFF"), ColorTranslator.FromHtml("#2AA198"))
        hyperStyle.ForeColor = HyperlinkTextColor


        'Heading 1
        name1 = $"Heading 1"
        hyperStyle = RichEditCtl?.Document?.CharacterStyles.Item(name1)
        If hyperStyle Is Nothing Then
            hyperStyle = RichEditCtl?.Document?.CharacterStyles.CreateNew
            hyperStyle.Name = name1
            RichEditCtl?.Document?.CharacterStyles.Add(hyperStyle)
        End If
        ' The size is relative to the first style in the collection and is recomputed on every
        ' call. For example, if that style is 10 pt, Heading 1 becomes 14 and Heading 2 becomes
        ' 12. If the base size is Nothing, the nullable addition also yields Nothing.
        hyperStyle.FontSize = RichEditCtl?.Document?.CharacterStyles(0).FontSize + 4
        HyperlinkTextColor = SkinHelpers.Instance.BlueSkinColor
        hyperStyle.ForeColor = HyperlinkTextColor
        hyperStyle.Bold = True

        'Heading 2
        name1 = $"Heading 2"
        hyperStyle = RichEditCtl?.Document?.CharacterStyles.Item(name1)
        If hyperStyle Is Nothing Then
            hyperStyle = RichEditCtl?.Document?.CharacterStyles.CreateNew
            hyperStyle.Name = name1
            RichEditCtl?.Document?.CharacterStyles.Add(hyperStyle)
        End If
        hyperStyle.FontSize = RichEditCtl?.Document?.CharacterStyles(0).FontSize + 2
        hyperStyle.Bold = True

        'Heading 3
        name1 = $"Heading 3"
        hyperStyle = RichEditCtl?.Document?.CharacterStyles.Item(name1)
        If hyperStyle Is Nothing Then
            hyperStyle = RichEditCtl?.Document?.CharacterStyles.CreateNew
            hyperStyle.Name = name1
            RichEditCtl?.Document?.CharacterStyles.Add(hyperStyle)
        End If
        ' Heading 3 keeps the inherited size and differs from body text only by bold and italic.
        hyperStyle.Bold = True
        hyperStyle.Italic = True

        'Disabled text
        name1 = $"Disabled"
        hyperStyle = RichEditCtl?.Document?.CharacterStyles.Item(name1)
        If hyperStyle Is Nothing Then
            hyperStyle = RichEditCtl?.Document?.CharacterStyles.CreateNew
            hyperStyle.Name = name1
            RichEditCtl?.Document?.CharacterStyles.Add(hyperStyle)
        End If
        HyperlinkTextColor = SkinHelpers.Instance.DisabledTextColor
        hyperStyle.ForeColor = SkinHelpers.Instance.GetCleanRgbColor(HyperlinkTextColor)

        name1 = $"Disabled"
        hyperStyle = RichEditCtl?.Document?.CharacterStyles.Item(name1)
        If hyperStyle Is Nothing Then
            hyperStyle = RichEditCtl?.Document?.CharacterStyles.CreateNew
            hyperStyle.Name = name1
            RichEditCtl?.Document?.CharacterStyles.Add(hyperStyle)
        End If
        HyperlinkTextColor = SkinHelpers.Instance.DisabledTextColor
        hyperStyle.ForeColor = SkinHelpers.Instance.GetCleanRgbColor(HyperlinkTextColor)

        'Red
        name1 = $"Red"
        hyperStyle = RichEditCtl?.Document?.CharacterStyles.Item(name1)
        If hyperStyle Is Nothing Then
            hyperStyle = RichEditCtl?.Document?.CharacterStyles.CreateNew
            hyperStyle.Name = name1
            RichEditCtl?.Document?.CharacterStyles.Add(hyperStyle)
        End If
        ' Red, RedBold, Blue, Green, Gray, Pink and Purple all derive their color through
        ' AdjustSkinColor with the same argument of 50, then through GetCleanRgbColor.
        HyperlinkTextColor = AlreLor.Shared.SkinHelpers.Instance.AdjustSkinColor(AlreLor.Shared.SkinHelpers.Instance.RedSkinColor, 50)
        hyperStyle.ForeColor = SkinHelpers.Instance.GetCleanRgbColor(HyperlinkTextColor)

        'RedBold
        name1 = $"RedBold"
        hyperStyle = RichEditCtl?.Document?.CharacterStyles.Item(name1)
        If hyperStyle Is Nothing Then
            hyperStyle = RichEditCtl?.Document?.CharacterStyles.CreateNew
            hyperStyle.Name = name1
            RichEditCtl?.Document?.CharacterStyles.Add(hyperStyle)
        End If
        hyperStyle.Bold = True
        HyperlinkTextColor = AlreLor.Shared.SkinHelpers.Instance.AdjustSkinColor(AlreLor.Shared.SkinHelpers.Instance.RedSkinColor, 50)
        hyperStyle.ForeColor = SkinHelpers.Instance.GetCleanRgbColor(HyperlinkTextColor)


        name1 = $"Blue"
        hyperStyle = RichEditCtl?.Document?.CharacterStyles.Item(name1)
        If hyperStyle Is Nothing Then
            hyperStyle = RichEditCtl?.Document?.CharacterStyles.CreateNew
            hyperStyle.Name = name1
            RichEditCtl?.Document?.CharacterStyles.Add(hyperStyle)
        End If
        HyperlinkTextColor = AlreLor.Shared.SkinHelpers.Instance.AdjustSkinColor(AlreLor.Shared.SkinHelpers.Instance.BlueSkinColor, 50)
        hyperStyle.Bold = True
        hyperStyle.ForeColor = SkinHelpers.Instance.GetCleanRgbColor(HyperlinkTextColor)

        name1 = $"Green"
        hyperStyle = RichEditCtl?.Document?.CharacterStyles.Item(name1)
        If hyperStyle Is Nothing Then
            hyperStyle = RichEditCtl?.Document?.CharacterStyles.CreateNew
            hyperStyle.Name = name1
            RichEditCtl?.Document?.CharacterStyles.Add(hyperStyle)
        End If
        HyperlinkTextColor = AlreLor.Shared.SkinHelpers.Instance.AdjustSkinColor(AlreLor.Shared.SkinHelpers.Instance.GreenSkinColor, 50)
        hyperStyle.ForeColor = SkinHelpers.Instance.GetCleanRgbColor(HyperlinkTextColor)

        name1 = $"Gray"
        hyperStyle = RichEditCtl?.Document?.CharacterStyles.Item(name1)
        If hyperStyle Is Nothing Then
            hyperStyle = RichEditCtl?.Document?.CharacterStyles.CreateNew
            hyperStyle.Name = name1
            RichEditCtl?.Document?.CharacterStyles.Add(hyperStyle)
        End If
        HyperlinkTextColor = AlreLor.Shared.SkinHelpers.Instance.AdjustSkinColor(AlreLor.Shared.SkinHelpers.Instance.GraySkinColor, 50)
        hyperStyle.ForeColor = SkinHelpers.Instance.GetCleanRgbColor(HyperlinkTextColor)

        name1 = $"Pink"
        hyperStyle = RichEditCtl?.Document?.CharacterStyles.Item(name1)
        If hyperStyle Is Nothing Then
            hyperStyle = RichEditCtl?.Document?.CharacterStyles.CreateNew
            hyperStyle.Name = name1
            RichEditCtl?.Document?.CharacterStyles.Add(hyperStyle)
        End If
        HyperlinkTextColor = AlreLor.Shared.SkinHelpers.Instance.AdjustSkinColor(AlreLor.Shared.SkinHelpers.Instance.PinkSkinColor, 50)
        hyperStyle.ForeColor = SkinHelpers.Instance.GetCleanRgbColor(HyperlinkTextColor)

        name1 = $"Purple"
        hyperStyle = RichEditCtl?.Document?.CharacterStyles.Item(name1)
        If hyperStyle Is Nothing Then
            hyperStyle = RichEditCtl?.Document?.CharacterStyles.CreateNew
            hyperStyle.Name = name1
            RichEditCtl?.Document?.CharacterStyles.Add(hyperStyle)
        End If
        HyperlinkTextColor = AlreLor.Shared.SkinHelpers.Instance.AdjustSkinColor(Color.Purple, 50)
        hyperStyle.ForeColor = SkinHelpers.Instance.GetCleanRgbColor(HyperlinkTextColor)

    End Sub

    Friend Sub TestDebugStyles()

        Dim bEnabled As Boolean = True

    End Sub
    ''' <summary>
    ''' The tuple carries the text in Item1 and its kind in Item2. The comparison is exact and
    ''' case-sensitive: "html" goes through AppendHtmlText, while "HTML", "text" or any other value
    ''' is appended as plain text. The work is marshalled to the UI thread owning RibbonControl1,
    ''' because the caller is the background consumer task. BeginUpdate and EndUpdate bracket each
    ''' append.
    ''' </summary>
    Private Sub AppentTextWorker(s As System.Tuple(Of String, String))

        ExtensionsUI.CallOnUIThread(Me.RibbonControl1, Sub()

                                                           Me.BeginUpdate()
                                                           If s.Item2 = "html" Then RichEditCtl.Document.AppendHtmlText(s.Item1) Else RichEditCtl.Document.AppendText(s.Item1)

                                                           Me.EndUpdate()

                                                       End Sub)

    End Sub

    ''' <summary>
    ''' The two branches mirror each other. Edit mode makes the editor writable, shows the other
    ''' ribbon pages and lets the ribbon collapse, starting minimized. Read-only mode hides those
    ''' pages, puts page headers in the form caption and keeps the ribbon expanded and
    ''' unminimizable.
    ''' </summary>
    Protected Sub SetEditMode(bEditMode As Boolean)

        If bEditMode Then

            Me.RichEditCtl.ReadOnly = False

            ' The loop starts at index 1, so the first ribbon page is never hidden or shown here.
            ' A later page named "Document" is also left as it is.
            For i As Integer = 1 To Me.RibbonControl1.Pages.Count - 1
                If Me.RibbonControl1.Pages(i).Name <> "Document" Then
                    Me.RibbonControl1.Pages(i).Visible = True
                End If
            Next
            Me.RibbonControl1.ShowPageHeadersInFormCaption = DevExpress.Utils.DefaultBoolean.False
            Me.RibbonControl1.AllowMinimizeRibbon = True
            Me.RibbonControl1.Minimized = True
        Else
            Me.RichEditCtl.ReadOnly = True
            For i As Integer = 1 To Me.RibbonControl1.Pages.Count - 1
                If Me.RibbonControl1.Pages(i).Name <> "Document" Then
                    Me.RibbonControl1.Pages(i).Visible = False
                End If
            Next
            Me.RibbonControl1.ShowPageHeadersInFormCaption = DevExpress.Utils.DefaultBoolean.True
            Me.RibbonControl1.AllowMinimizeRibbon = False
            Me.RibbonControl1.Minimized = False

        End If

    End Sub
    ''' <summary>
    ''' Re-applies the named styles whenever the control initializes a document. Without this, a
    ''' freshly created document would lose the Error, Warning and other styles that appended text
    ''' may refer to.
    ''' </summary>
    Private Sub RichEditCtl_InitializeDocument(sender As Object, e As EventArgs) Handles RichEditCtl.InitializeDocument
        SetSkinStyles(RichEditCtl)
    End Sub
    ''' <summary>
    ''' The order matters. Options are set first, then the skin callback is registered, the ribbon
    ''' is created, the styles are applied, and SetEditMode walks RibbonControl1.Pages. Only after
    ''' that may the consumer task start writing, and the loaded flag is set last.
    ''' </summary>
    Private Sub ucOutputWindow_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        With RichEditCtl

            .ReadOnly = True

            ' Control makes the document font follow the control's appearance font. SetSkinStyles
            ' reads that same font for the document defaults.
            .Options.Behavior.FontSource = RichEditBaseValueSource.Control

            ' KeepTextOnly means pasted content arrives as plain text, so the document keeps only
            ' the styles set by this code.
            .Options.CopyPaste.InsertOptions = API.Native.InsertOptions.KeepTextOnly
            .Views.SimpleView.AdjustColorsToSkins = True
            .Options.Export.Html.EmbedImages = True
            .Options.Layout.SimpleView.AllowTablesToExtendIntoMargins = False
            .Views.SimpleView.WordWrap = False
            .Views.SimpleView.AllowDisplayLineNumbers = False
            .Options.Export.Html.CssPropertiesExportType = CssPropertiesExportType.Style
            .Options.Export.Html.DefaultCharacterPropertiesExportToCss = True
            .ReadOnly = True


            .Options.DocumentCapabilities.Comments = DocumentCapability.Disabled
            .Options.DocumentCapabilities.Bookmarks = DocumentCapability.Disabled
            .Options.DocumentSaveOptions.DefaultFormat = DevExpress.XtraRichEdit.DocumentFormat.OpenXml
            .Options.Behavior.SaveAs = DocumentCapability.Hidden
            ' With no modifier key, a plain click on a hyperlink raises HyperlinkClick; the user
            ' does not need to hold Ctrl.
            .Options.Hyperlinks.ModifierKeys = Windows.Forms.Keys.None
            ' The designer skips this step, so design-time hosting does not touch
            ' GlobalProperties.AppContext.
            If Not Me.DesignMode Then
                .Document.DocumentProperties.Creator = $"{AlreLor.WinForms.GlobalProperties.AppContext?.ApplicationName} - AlreLor Software (www.alrelor.com)"
            End If
        End With
        ' Each skin change re-runs SetSkinStyles so the colors track the new skin. Errors from
        ' that refresh go to the debug exception handler rather than escaping the callback.
        SkinHelpers.Instance.RegisterOnSkinChangeAction(Sub()
            Try
                SetSkinStyles(RichEditCtl)
                TestDebugStyles()
            Catch ex As Exception
                AlreLor.WinForms.GlobalProperties.ExceptionHandler.HandleDebugException(ex)
            End Try

        End Sub)
        CreateRibbon()


        SetSkinStyles(RichEditCtl)

        ' ReadOnly was set True just above, so this always starts the control in the read-only
        ' layout.
        SetEditMode(Not RichEditCtl.ReadOnly)

        ' Runs on a thread-pool task, away from the UI thread. AppentTextWorker moves each append
        ' back onto the UI thread.
        If m_ConsumerProducerPattern Then
            System.Threading.Tasks.Task.Factory.StartNew(
            Sub()

                ' MoveNext waits for the next queued tuple. The loop ends once adding has been
                ' completed and the queue has been drained.
                Dim enumerator = log.GetConsumingEnumerable().GetEnumerator()

                While enumerator.MoveNext()
                    Try
                        ' The task can start before the flag is set at the end of Load. While the
                        ' flag is false, the item just taken is held and the task sleeps 500 ms
                        ' at a time until the flag is set.
                        Do While Not System.Threading.Volatile.Read(m_bFormCompleatelyLoaded)
                            System.Threading.Thread.Sleep(500)
                        Loop

                        ' When this branch is taken, it marks the queue complete so no further
                        ' items are accepted, and leaves the task.
                        If Me Is Nothing OrElse Me.RichEditCtl Is Nothing Then
                            log.CompleteAdding()
                            Return

                        Else
                            Dim s = enumerator.Current
                            AppentTextWorker(s)
                        End If

                    Catch ex As Exception
                        ' Outside the debugger the exception is swallowed and the loop moves on to
                        ' the next item. Under the debugger it is rethrown, which ends the task.
                        If System.Diagnostics.Debugger.IsAttached Then
                            Throw ' If something really bad happen with logging ,the dispose exeption will be thrown , then we can sopt and handle the error

                        End If
                    End Try

                End While
            End Sub)
        End If

        TestDebugStyles()

        ' This plain write is what the Volatile.Read loop in the consumer task waits for. From
        ' here on, queued text flows into the document.
        Me.m_bFormCompleatelyLoaded = True
    End Sub
    ''' <summary>
    ''' Async Sub is used because it serves as a menu click handler. It marshals SelectAllCommand
    ''' onto the RichEditCtl thread. It is Overridable, so a derived control can give the added menu
    ''' item other behaviour.
    ''' </summary>
    Protected Overridable Async Sub OnContextMenuClick(sender As Object, e As EventArgs)
        Await ExtensionsUI.CallOnUIThreadAsync(Me.RichEditCtl, Sub()
                                                                   Me.RichEditCtl.ExecuteCommand(New SelectAllCommand(Me.RichEditCtl))
                                                               End Sub)
    End Sub
    Private Sub RichEditControl1_HyperlinkClick(sender As Object, e As HyperlinkClickEventArgs) Handles RichEditCtl.HyperlinkClick
        Try
            ' Marking the click handled stops the control's own navigation. The URI is then passed
            ' only to HelpersUI.HandleHyperLink, and any failure is routed to the application
            ' exception handler instead of the click event.
            e.Handled = True
            HelpersUI.HandleHyperLink(e.Hyperlink.NavigateUri)
        Catch ex As Exception
            AlreLor.CommonServiceProviders.ExceptionHandler.HandleAppException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' The built-in menu is discarded first. It is then rebuilt from the ribbon's items, plus a
    ''' Select All entry wired to OnContextMenuClick.
    ''' </summary>
    Private Sub RichEditControl1_PopupMenuShowing(sender As Object, e As PopupMenuShowingEventArgs) Handles RichEditCtl.PopupMenuShowing
        With e.Menu
            .Items.Clear()
            ContextMenuHelpers.ImportMenuItemsFromRibbonControl(e.Menu, Me.RibbonControl1)
            ' Create a DXMenuItem. Clicking on this menu item selects the whole document.
            Dim selectAllItem = New DevExpress.Utils.Menu.DXMenuItem("Select All", AddressOf OnContextMenuClick)
            ' Add the item to the Popup Menu.
            .Items.Add(selectAllItem)
            ' Remove the Paste Special item from the Popup menu.
            Dim pasteSpecialItem = .Items.Item("Paste Special")
            ' Items.Item returns Nothing when the ribbon import supplied no entry with that
            ' caption. In that case nothing is removed; the same applies to Quick Styles below.
            If pasteSpecialItem IsNot Nothing Then
                .Items.Remove(pasteSpecialItem)

            End If
            ' Remove the Styles
            Dim quickStyle = .Items.Item("Quick Styles")
            If quickStyle IsNot Nothing Then
                .Items.Remove(quickStyle)
            End If
        End With
    End Sub

    Private Sub richEditControl_DocumentClosing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles RichEditCtl.DocumentClosing
        ' The prompt appears only when the control is configured to ask and the document has
        ' unsaved changes. Otherwise closing proceeds without a prompt.
        If Me.AskToSaveDocumentOnClose Then
            If Me.RichEditCtl.Modified Then
                ' -----------------------------------------
                ' Display confirmation dialog
                ' -----------------------------------------
                Dim MyStandardFullFileName = Me.RichEditCtl.Options.DocumentSaveOptions.CurrentFileName
                Dim MsessageDialog As String

                ' When a current file name is known it is shown in the question, for example
                ' "...for 'C:\out.rtf'?". Otherwise a generic question is used.
                If Not String.IsNullOrEmpty(MyStandardFullFileName) Then
                    MsessageDialog = $"Do you want to save the changes you made for '{MyStandardFullFileName}'?"
                Else
                    MsessageDialog = $"Do you want to save the changes?"
                End If
                ' Answering No leaves e.Cancel False, so the document closes and its changes are
                ' discarded.
                Dim MsessionDialogResult As DialogResultEx = GlobalProperties.MessageBoxes.ShowConfirmYesNoCancel(MsessageDialog, "")
                If MsessionDialogResult = DialogResultEx.Yes Then
                    If Not Me.RichEditCtl.SaveDocument() Then
                        e.Cancel = True
                        Return
                    End If
                End If
                ' Cancel stops the close. After a Yes, closing goes ahead only when SaveDocument
                ' reports that the document was saved.
                e.Cancel = MsessionDialogResult = DialogResultEx.Cancel
            End If
        End If
    End Sub
    ''' <summary>
    ''' The extension is lower-cased before matching, so "Report.DOCX" yields OpenXml. ".xml" maps
    ''' to WordML, and any unlisted or missing extension, such as "notes.log" or "README", falls
    ''' back to PlainText. The fname argument must not be Nothing, because .ToLower is called on the
    ''' result of Path.GetExtension.
    ''' </summary>
    Public Shared Function GetRichEditDocumentFormatFromFileName(fname As String) As DevExpress.XtraRichEdit.DocumentFormat
        Select Case Path.GetExtension(fname).ToLower
            Case ".rtf"
                Return DevExpress.XtraRichEdit.DocumentFormat.Rtf
            Case ".txt"
                Return DevExpress.XtraRichEdit.DocumentFormat.PlainText
            Case ".html", ".htm"
                Return DevExpress.XtraRichEdit.DocumentFormat.Html
            Case ".mht"
                Return DevExpress.XtraRichEdit.DocumentFormat.Mht
            Case ".odt"
                Return DevExpress.XtraRichEdit.DocumentFormat.OpenDocument
            Case ".epub"
                Return DevExpress.XtraRichEdit.DocumentFormat.ePub
            Case ".xml"
                Return DevExpress.XtraRichEdit.DocumentFormat.WordML
            Case ".doc"
                Return DevExpress.XtraRichEdit.DocumentFormat.Doc
            Case ".docx"
                Return DevExpress.XtraRichEdit.DocumentFormat.OpenXml
            Case Else
                Return DevExpress.XtraRichEdit.DocumentFormat.PlainText
        End Select
    End Function


    ''' <summary>
    ''' With no sections or an empty selection, the caller gets the same document instance back.
    ''' Otherwise the selected range is exported as OpenXml bytes and loaded into a new
    ''' RichEditDocumentServer. The caller then receives a separate document holding only the
    ''' selection, so edits to it do not reach the original.
    ''' </summary>
    Public Shared Function GetDocumentSelection(doc As Document) As Document
        If doc.Sections Is Nothing OrElse doc.Selection.Length <= 0 Then
            Return doc
        Else
            Dim dummy As RichEditDocumentServer = New RichEditDocumentServer()
            dummy.OpenXmlBytes = doc.GetOpenXmlBytes(doc.Selection)
            Return dummy.Document
        End If
    End Function

End Class
