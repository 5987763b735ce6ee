' Dialog for choosing a query's input and output format types and editing each type's settings in
' two property grids, on tabs where tab 0 is the input page. The caller presets QueryInputType,
' QueryOutputType and the serialized property strings. On load, LoadInputTypeObject and
' LoadOutputTypeObject build a fresh settings object for each type, apply any saved string onto it
' and show it in its grid. Gallery picks change a type and rebuild its grid, and the type buttons
' reset to defaults. OK and SimpleButton3 serialize both grids back into the string properties,
' while two other buttons save or load the visible grid as a plain or encrypted file.
Imports AlreLor.LpLTextEditor

Public Class frmQueryProperties
    ''' <summary>
    ''' Read on load and by the help button, and replaced whenever the input gallery checks a new
    ''' item.
    ''' </summary>
    Public Property QueryInputType As DataFactory.InputTypes

    Public Property QueryOutputType As DataFactory.OutputTypes

    ''' <summary>
    ''' Serialized form of the input settings object: applied onto a fresh object when the grid is
    ''' built, and refilled from the grid when the dialog closes with OK or Yes.
    ''' </summary>
    Public Property QueryInputProperties As String
    Public Property QueryOutputProperties As String

    ''' <summary>
    ''' Captures the designer title once, so each type change yields "title: type" instead of piling
    ''' up suffixes.
    ''' </summary>
    Private baseFormTitle As String

    Private Sub frmQueryProperties_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        AcceptButton = btnOk
        CancelButton = btnCancel
        btnInputType.ToolTip = "This is the selected input type." & vbNewLine &
                               "Click here to reset all properties to their default values." & vbNewLine &
                               "Click the arrow to select a different input type."

        btnOutputType.ToolTip = "This is the selected output type." & vbNewLine &
                                "Click here to reset all properties to their default values." & vbNewLine &
                                "Click the arrow to select a different output type."
        btnOk.Image = WinForms.SkinHelpers.Instance.GetCommonImage16x16(WinForms.SkinHelpers.CommonImages.OkImage)
        btnCancel.Image = WinForms.SkinHelpers.Instance.GetCommonImage16x16(WinForms.SkinHelpers.CommonImages.CancelImage)
        btnHelp.Image = WinForms.SkinHelpers.Instance.GetCommonImage16x16(WinForms.SkinHelpers.CommonImages.HelpImage)

#Disable Warning BC42016 ' Implicit conversion from 'String' to 'Object'.
        ' Both grids must be built before the galleries load, since the gallery filters and help
        ' lookups read the current types.
        LoadInputTypeObject()
        LoadOutputTypeObject()
#Enable Warning BC42016 ' Implicit conversion from 'String' to 'Object'.

        LoadGaleryItems()
    End Sub

    Private Sub btnOk_Click_1(sender As Object, e As EventArgs) Handles btnOk.Click
        Try
            ' DumpObject serializes whatever the grid currently holds, so any edits the user made
            ' are what the caller receives.
            QueryInputProperties = LplHelpers.DumpObject(propgInputTypeProperties.SelectedObject)
            QueryOutputProperties = LplHelpers.DumpObject(propgOutputTypeProperties.SelectedObject)
            ' The output grid can be empty when no output type is chosen, so the result is
            ' normalized to an empty string and callers never get Nothing here.
            If QueryOutputProperties Is Nothing Then QueryOutputProperties = ""

            DialogResult = DialogResult.OK
        Catch ex As Exception
            GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
        End Try
    End Sub

    Private Sub btnHelp_Click_1(sender As Object, e As EventArgs) Handles btnHelp.Click
        Try
            ' Compiled-help address template: {0} is the install folder and {1} is a format type
            ' name, which selects that type's parameters page.
            Dim filePath = "mk:@MSITStore:{0}\LogParser.chm::/html/{1}_Parameters.htm"
            ' This web address stays the subject when neither branch below replaces it, and it is
            ' then opened as a link instead of through hh.
            Dim helpSubject = "https://support.example"

            ' The input page uses the input type's name only for enum values below 19. Otherwise,
            ' or on the output page, a nonzero output type supplies the name.
            If Me.IsInputPageSelected AndAlso QueryInputType < 19 Then
                helpSubject = QueryInputType.ToString()
            Else
                If QueryOutputType <> 0 Then
                    helpSubject = QueryOutputType.ToString()
                End If
            End If

            If helpSubject.StartsWith("https://") Then
                Process.Start(helpSubject)
            Else
                ' Spaces in the install path are encoded, so a folder such as "C:\My Tools"
                ' becomes "C:\My%20Tools" inside the help address.
                filePath = String.Format(filePath, DataFactory.GetLogParserInstallDir().Replace(" ", "%20"), helpSubject)
                Process.Start("hh", filePath)
            End If
        Catch ex As Exception
            GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
        End Try
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        DialogResult = DialogResult.Cancel
    End Sub

    Private ReadOnly Property IsInputPageSelected As Boolean
        Get
            ' Page index 0 is the input tab, and any other page counts as output. Save, load and
            ' help all branch on this.
            Return XtraTabControl1.SelectedTabPageIndex = 0
        End Get
    End Property

    Private Sub saveConfig_Click(sender As Object, e As EventArgs) Handles SimpleButton1.Click
        Try

            ' The button caption, an enum description, serves as both the suggested file name and
            ' the suffix of the state key under which the defaults are stored.
            Dim selectedTypeText As String = btnInputType.Text
            Dim propertySectionName As String = "InputFormatTypesDefaultSettings"
            If Not Me.IsInputPageSelected Then
                selectedTypeText = btnOutputType.Text
                propertySectionName = "OutputFormatTypesDefaultSettings"
            End If
            Dim configFileSaveAs As String = ServiceProviders.Instance.GetProvider(Of Services.UI.ICommonDialogsService)().ShowSaveFile(selectedTypeText, "Encrypted LPL I/O Configuration file (*.lplioecfg)|*.lplioecfg|LPL I/O Configuration file (*.lpliocfg)|*.lpliocfg|All files (*.*)|*.*", Nothing, 0)
            If configFileSaveAs Is Nothing Then Exit Sub

            Dim cfgText As String = LplHelpers.DumpObject(If(Me.IsInputPageSelected, propgInputTypeProperties.SelectedObject, propgOutputTypeProperties.SelectedObject))
            ' Only a .lpliocfg extension, in any case, writes plain text. Every other name,
            ' including "All files" picks, is written encrypted.
            If configFileSaveAs.EndsWith(".lpliocfg", StringComparison.OrdinalIgnoreCase) Then
                IO.File.WriteAllText(configFileSaveAs, cfgText)
            Else
                ' default
                IO.File.WriteAllText(configFileSaveAs, Cryptography.Symmetric.QuickEncrypt(cfgText))
            End If

            Dim queryParamStr As System.Text.StringBuilder = NewQueryParamBuilder()
            queryParamStr.Append("-- QUERY PROPERTIES: ")

            ' The -i value always comes from the input grid, even when the output page was saved.
            ' The clipboard text is offered only on the input page, though.
            Dim inputTypeUsed As DataFactory.InputTypes = DataFactory.GetInputFormatType(propgInputTypeProperties.SelectedObject)

            queryParamStr.Append(" -i=").Append(inputTypeUsed.ToString())
            queryParamStr.Append(" -ConfigFile=").Append(Utilities.StringFromCSharp.ToEscapedCSharpLiteral(configFileSaveAs, True))

            ' Answering Yes stores the file as the default for this format, and the clipboard
            ' offer is then skipped. The clipboard is offered only when defaults are declined, and
            ' only for input settings, which are what -ConfigFile loads.
            If GlobalAppProperties.MessageBoxes.ShowConfirm("The configuration file was saved successfully. Do you want to use these settings as the default values for this I/O format type? To remove the defaults, delete or move the saved file. Click Yes to save these settings as defaults.", "") Then
                ' The key is the section name joined directly to the caption, so a caption "X"
                ' gives "InputFormatTypesDefaultSettingsX". SaveApplicationState then persists it
                ' immediately.
                GlobalAppProperties.AppStateService.SetValue(propertySectionName & selectedTypeText, configFileSaveAs)
                MyAppSettings.SaveApplicationState()
            ElseIf Me.IsInputPageSelected AndAlso GlobalAppProperties.MessageBoxes.ShowConfirm("Do you want to copy this configuration parameter to the clipboard so you can paste it into the query and always use the configuration file properties?" & vbCrLf & vbCrLf & queryParamStr.ToString(), "") Then
                WinForms.WinHelpers.ClipboardThreadSafe.SetText(queryParamStr.ToString())
            End If
        Catch ex As Exception
            GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Gives save and load a fresh, empty builder for the query-parameter comment line.
    ''' </summary>
    Private Shared Function NewQueryParamBuilder() As System.Text.StringBuilder
        Dim queryParamStr As New System.Text.StringBuilder()
        Return queryParamStr
    End Function

    Private Sub loadConfig_Click(sender As Object, e As EventArgs) Handles SimpleButton2.Click
        Try

            Dim configFileOpen As String = ServiceProviders.Instance.GetProvider(Of Services.UI.ICommonDialogsService)().ShowOpenFile("Encrypted LPL I/O Configuration file (*.lplioecfg)|*.lplioecfg|LPL I/O Configuration file (*.lpliocfg)|*.lpliocfg|All files (*.*)|*.*", 0, Nothing)
            If configFileOpen Is Nothing Then Exit Sub

            Dim cfgText As String = IO.File.ReadAllText(configFileOpen)
            ' The file is applied onto the object already in the grid, so properties the file does
            ' not set keep their current values.
            Dim selectedProperties As Object = If(Me.IsInputPageSelected, propgInputTypeProperties.SelectedObject, propgOutputTypeProperties.SelectedObject)
            ' The extension rule mirrors saving: only .lpliocfg is read as plain text, and
            ' anything else is decrypted first.
            If configFileOpen.ToLower.EndsWith(".lpliocfg") Then
                LplHelpers.SetObject(selectedProperties, cfgText)
            Else
                ' default
                LplHelpers.SetObject(selectedProperties, Cryptography.Symmetric.QuickDecrypt(cfgText))
            End If

            Dim queryParamStr As System.Text.StringBuilder = NewQueryParamBuilder()
            queryParamStr.Append("-- QUERY PROPERTIES: ")

            Dim inputTypeUsed As DataFactory.InputTypes = DataFactory.GetInputFormatType(propgInputTypeProperties.SelectedObject)

            queryParamStr.Append(" -i=").Append(inputTypeUsed.ToString())
            queryParamStr.Append(" -ConfigFile=").Append(Utilities.StringFromCSharp.ToEscapedCSharpLiteral(configFileOpen, True))

            ' Unlike saving, loading offers no defaults prompt, only the clipboard copy, and only
            ' on the input page.
            If Me.IsInputPageSelected AndAlso GlobalAppProperties.MessageBoxes.ShowConfirm("Do you want to copy this configuration parameter to the clipboard so you can paste it into the query and always use the configuration file properties?" & vbCrLf & vbCrLf & queryParamStr.ToString(), "") Then
                WinForms.WinHelpers.ClipboardThreadSafe.SetText(queryParamStr.ToString())
            End If
        Catch ex As Exception
            GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
        End Try
    End Sub

    Private Sub btnInputType_Click(sender As Object, e As EventArgs) Handles btnInputType.Click
        Try
            If Not GlobalAppProperties.MessageBoxes.ShowConfirm("Do you want to reset all properties to their default values?", "") Then Return

            ' Clearing the saved string makes LoadInputTypeObject build an object with pure
            ' default values.
            QueryInputProperties = Nothing
            LoadInputTypeObject()
        Catch ex As Exception
            GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
        End Try
    End Sub

    Private Sub btnOutputType_Click(sender As Object, e As EventArgs) Handles btnOutputType.Click
        Try
            ' With no output type chosen there are no settings to reset, so the confirmation is
            ' skipped.
            If propgOutputTypeProperties.SelectedObject Is Nothing Then Return
            If Not GlobalAppProperties.MessageBoxes.ShowConfirm("Do you want to reset all properties to their default values?", "") Then Return

            QueryOutputProperties = Nothing
            LoadOutputTypeObject()
        Catch ex As Exception
            GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Also refreshes the output button caption and sets the form title, so both captions track the
    ''' current types whenever input is rebuilt.
    ''' </summary>
    Private Sub LoadInputTypeObject()
        btnInputType.Text = Utilities.EnumDescriptionAttribute.GetEnumDescription(QueryInputType)
        btnOutputType.Text = Utilities.EnumDescriptionAttribute.GetEnumDescription(QueryOutputType)
        If baseFormTitle Is Nothing Then baseFormTitle = Me.Text
        Me.Text = baseFormTitle & ": " & btnInputType.Text

#Disable Warning BC42016 ' Implicit conversion from 'String' to 'Object'.
        Dim inputTypePropertiesObject As Object = Nothing
#Enable Warning BC42016 ' Implicit conversion from 'String' to 'Object'.
        Try
            ' A new settings object is created on every call, so switching types discards edits
            ' made under the previous type.
            inputTypePropertiesObject = DataFactory.GetInputFormatPropertiesObject(QueryInputType, "")
            If Not String.IsNullOrWhiteSpace(QueryInputProperties) Then
                LplHelpers.SetObject(inputTypePropertiesObject, QueryInputProperties)
            End If

        Catch ex As System.Reflection.TargetInvocationException
            GlobalAppProperties.ExceptionHandler.HandleWarningException(ex.InnerException)
            ' On any failure the partly filled object is dropped and replaced with a fresh default
            ' one. A failure here is not caught and reaches the caller's handler.
            inputTypePropertiesObject = DataFactory.GetInputFormatPropertiesObject(QueryInputType, "")
        Catch ex As Exception
            GlobalAppProperties.ExceptionHandler.HandleWarningException(ex)
            inputTypePropertiesObject = DataFactory.GetInputFormatPropertiesObject(QueryInputType, "")
        End Try
        propgInputTypeProperties.SelectedObject = inputTypePropertiesObject
    End Sub

    Private Sub LoadOutputTypeObject()
        btnOutputType.Text = Utilities.EnumDescriptionAttribute.GetEnumDescription(QueryOutputType)

#Disable Warning BC42016 ' Implicit conversion from 'String' to 'Object'.
        Dim outputTypePropertiesObject As Object = Nothing
#Enable Warning BC42016 ' Implicit conversion from 'String' to 'Object'.
        Try
            ' Output type 0 builds no object, leaving the grid empty. The help button and the
            ' reset button both treat 0 as "no output".
            If QueryOutputType <> 0 Then
                outputTypePropertiesObject = DataFactory.GetOutputFormatPropertiesObject(QueryOutputType)
                If Not String.IsNullOrWhiteSpace(QueryOutputProperties) Then
                    LplHelpers.SetObject(outputTypePropertiesObject, QueryOutputProperties)
                End If
            End If

        Catch ex As System.Reflection.TargetInvocationException
            GlobalAppProperties.ExceptionHandler.HandleWarningException(ex.InnerException)
            outputTypePropertiesObject = DataFactory.GetOutputFormatPropertiesObject(QueryOutputType)
        Catch ex As Exception
            GlobalAppProperties.ExceptionHandler.HandleWarningException(ex)
            outputTypePropertiesObject = DataFactory.GetOutputFormatPropertiesObject(QueryOutputType)
        End Try
        propgOutputTypeProperties.SelectedObject = outputTypePropertiesObject
    End Sub

    Private Sub LoadGaleryItems()
        ' Without a main form ribbon, each gallery gets its own new RibbonControl, so the dialog
        ' also works when opened standalone.
        Me.galInputTypes.Ribbon = If(GlobalAppProperties.MainForm?.Ribbon, New DevExpress.XtraBars.Ribbon.RibbonControl())
        Me.galOutputTypes.Ribbon = If(GlobalAppProperties.MainForm?.Ribbon, New DevExpress.XtraBars.Ribbon.RibbonControl())
        ' Legacy and Log Parser input formats are hidden only when the matching preference is set
        ' and the current type is not of that kind, so the selected type always stays listed.
        frmMain.LoadDataSourceTypes(galInputTypes.Gallery, Not DataFactory.IsLegacyInputFormat(QueryInputType) AndAlso MyAppSettings.CheckPreferencesFlags(MyAppSettings.PreferencesEnum.HideLegacyInputFormats), Not DataFactory.IsMsLogParserFormat(QueryInputType) AndAlso MyAppSettings.CheckPreferencesFlags(MyAppSettings.PreferencesEnum.HideLogParserInputFormats), False)
        frmMain.LoadOutputTypes(galOutputTypes.Gallery)
    End Sub

    Private Sub galInputTypes_GalleryItemCheckedChanged(sender As Object, e As DevExpress.XtraBars.Ribbon.GalleryItemEventArgs) Handles galInputTypes.GalleryItemCheckedChanged
        Try
            ' The gallery item value holds the enum value. Changing the input type rebuilds only
            ' the input grid, and the saved property string is still applied to the new type's
            ' object.
            QueryInputType = CType(e.Item.Value, DataFactory.InputTypes)
            LoadInputTypeObject()
        Catch ex As Exception
            GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
        End Try
    End Sub

    Private Sub galOutputTypes_GalleryItemCheckedChanged(sender As Object, e As DevExpress.XtraBars.Ribbon.GalleryItemEventArgs) Handles galOutputTypes.GalleryItemCheckedChanged
        Try
            QueryOutputType = CType(e.Item.Value, DataFactory.OutputTypes)
            LoadOutputTypeObject()
        Catch ex As Exception
            GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
        End Try
    End Sub

    Private Sub SimpleButton3_Click(sender As Object, e As EventArgs) Handles SimpleButton3.Click
        Try
            QueryInputProperties = LplHelpers.DumpObject(propgInputTypeProperties.SelectedObject)
            QueryOutputProperties = LplHelpers.DumpObject(propgOutputTypeProperties.SelectedObject)
            If QueryOutputProperties Is Nothing Then QueryOutputProperties = ""

            ' Stores the settings exactly as OK does, but returns Yes, so the caller can tell this
            ' button apart from OK.
            DialogResult = DialogResult.Yes
        Catch ex As Exception
            GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
        End Try
    End Sub
End Class
