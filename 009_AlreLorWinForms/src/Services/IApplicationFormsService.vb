' Shell services contract: main form, MDI child lookup, wait form, property and preview panes,
' status bar, output, notes, and opening forms or user controls.
Namespace Services
Public Interface IApplicationFormsService
    ReadOnly Property MainForm As System.Windows.Forms.Form

    Function GetMdiChild(formType As Type, createIfNull As Boolean) As System.Windows.Forms.Form

    Sub ShowWaitForm(Optional caption As String = Nothing, Optional description As String = Nothing)

    Sub CloseWaitForm()


    ReadOnly Property PropertiesWindowVisible As Boolean

    Property PropertiesObject As Object

    Property StatusBarText As String

    ReadOnly Property PreviewWindowVisible As Boolean

    Sub SetPreviewContent(ByVal content As Object)

    Sub AppendOutput(ByVal content As Object)

    Sub AddToNotes(ByVal content As Object)

    ''' <summary>
    ''' Both OpenForm overloads take the same options, defaulting to showing a wait form and not
    ''' forcing SDI.
    ''' </summary>
    Sub OpenForm(frm As System.Windows.Forms.Form, Optional ByVal bAlwaysAsSDI As Boolean = False, Optional ByVal bShowWaitForm As Boolean = True)

    Sub OpenForm(userctrl As System.Windows.Forms.UserControl, Optional ByVal bAlwaysAsSDI As Boolean = False, Optional ByVal bShowWaitForm As Boolean = True)


End Interface


End Namespace
