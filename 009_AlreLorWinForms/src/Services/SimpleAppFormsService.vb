Imports System.Runtime.CompilerServices
Imports System.Windows.Forms
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports AlreLor.WinForms.Forms
Imports AlreLor.WinForms.WinForms

Namespace Services

''' <summary>
''' This is a working service object which allows the developer to quickly setup an application that
''' uses the full services host for GUI operations (SimpleAppFormsService)
''' This service will create four (4) built in forms for use.  They will be:
'''         Output Form
''' a) A named output form, displaying a text box,
'''     -- use AppendOutput to enter data into the output stream
'''         Preview Form
''' b) A preview form which will show a preview of a given object
'''     -- use the SetPreviewContent method to set the content shown in the preview view
'''         Notes Window Form
''' c) A note taking window which can be used to store relevant information during the execution
'''     -- Use AddToNotes method to add notes to this form
'''         Properties Form
''' d) A property form which can be used to display the properties of a given object
'''     --set the PropertiesObject property in order to show a given objects properties
''' </summary>
Public Class SimpleAppFormsService
    Inherits ApplicationDxFormsServiceBase

    ''' <summary>
    ''' Shared and lazy, so all instances of the service use one output form, created on first use.
    ''' </summary>
    Private Shared frmOutput As New Lazy(Of frmMultilineTextBox)(
                       Function()
                           Dim result As New frmMultilineTextBox With {.Caption = "Output Form"}
                           ' Closing by the user is cancelled and the form hidden, so the Lazy keeps
                           ' a usable form that can be shown again after the user closes it.
                           AddHandler result.FormClosing, Sub(s As Object, e As FormClosingEventArgs)
                                                              If e.CloseReason <> CloseReason.UserClosing Then Return
                                                              DirectCast(s, Form).Hide()
                                                              e.Cancel = True
                                                          End Sub
                           Return result
                       End Function
               )

    ''' <summary>
    ''' The preview control has its own Lazy so that SetPreviewContent updates the same instance the
    ''' preview form hosts.
    ''' </summary>
    Private Shared ucPreviewView As New Lazy(Of ucPreviewView)(
      Function()
          Dim result As New ucPreviewView With {.Dock = DockStyle.Fill}
          Return result
      End Function
    )


    Private Shared frmPreview As New Lazy(Of XtraForm)(
        Function()
            Dim result As New XtraForm With {.Text = "Preview Form"}
            result.Height = 400
            result.Width = 300
            result.TopMost = True
            ' Reading ucPreviewView.Value here creates the control if needed; this form is the
            ' only parent it is given.
            result.Controls.Add(ucPreviewView.Value)
            AddHandler result.FormClosing, Sub(s As Object, e As FormClosingEventArgs)
                                               If e.CloseReason <> CloseReason.UserClosing Then Return
                                               DirectCast(s, Form).Hide()
                                               e.Cancel = True
                                           End Sub
            Return result
        End Function)


    Private Shared frmNotes As New Lazy(Of frmNotesWindow)(
        Function()
            Dim result As New frmNotesWindow
            AddHandler result.FormClosing, Sub(s As Object, e As FormClosingEventArgs)
                                               If e.CloseReason <> CloseReason.UserClosing Then Return
                                               DirectCast(s, Form).Hide()
                                               e.Cancel = True
                                           End Sub
            Return result
        End Function)

    Private Shared frmProperties As New Lazy(Of frmProperties)(
        Function()
            Dim result As New frmProperties With {.Caption = "Properties Form"}
            CType(result, Form).TopMost = True
            AddHandler result.FormClosing, Sub(s As Object, e As FormClosingEventArgs)
                                               If e.CloseReason <> CloseReason.UserClosing Then Return
                                               DirectCast(s, Form).Hide()
                                               e.Cancel = True
                                           End Sub
            Return result
        End Function)

    Public Sub New(ByVal mainForm As Form)
        MyBase.New(mainForm)
    End Sub


    Public Overrides Sub AppendOutput(ByVal content As Object)
        ' The form is created on whichever thread first reads Value; the update itself is then run
        ' on that form's UI thread.
        ExtensionsUI.CallOnUIThread(frmOutput.Value,
                       Sub()


                           If Not frmOutput.Value.Visible Then
                               frmOutput.Value.Show()
                           End If
                           ' Nothing is written as "<NULL>" so every call still adds a line.
                           If content Is Nothing Then
                               frmOutput.Value.txtText.MaskBox.AppendText("<NULL>" & vbCrLf)
                           Else
                               frmOutput.Value.txtText.MaskBox.AppendText(content.ToString & vbCrLf)
                           End If
                       End Sub)
    End Sub

    Public Overrides Sub SetPreviewContent(ByVal content As Object)
        ExtensionsUI.CallOnUIThread(frmPreview.Value,
                       Sub()
                           ' By this point frmPreview.Value already exists, so
                           ' PreviewWindowVisible reduces to the Visible check.
                           If Not Me.PreviewWindowVisible Then
                               frmPreview.Value.Show()
                           End If

                           ucPreviewView.Value.SetPreviewContent(content)

                       End Sub)

    End Sub

    Public Overrides Sub AddToNotes(ByVal content As Object)

        ExtensionsUI.CallOnUIThread(frmNotes.Value,
                       Sub()
                           If Not frmNotes.Value.Visible Then
                               frmNotes.Value.Show()
                           End If

                           frmNotes.Value.AddNotes(content)
                           ' Raised on every note, so the window comes forward even when it was
                           ' already visible.
                           frmNotes.Value.BringToFront()

                       End Sub)

    End Sub

    Public Overrides ReadOnly Property MainForm As Form
        Get
            Return MyBase.MainForm
        End Get
    End Property

    Public Overrides Property StatusBarText As String
        Get

            Return MyBase.StatusBarText
        End Get
        Set(ByVal value As String)
            MyBase.StatusBarText = value
        End Set
    End Property

    Public Overrides Property PropertiesObject As Object
        Get
            ' The getter is not marshalled to the UI thread, and it creates the form if it was
            ' never shown.
            Return frmProperties.Value.SelectedObject

        End Get
        Set(ByVal value As Object)
            ExtensionsUI.CallOnUIThread(frmProperties.Value,
                           Sub()


                               If Not frmProperties.Value.Visible Then

                                   frmProperties.Value.Show()

                               End If
                               frmProperties.Value.SelectedObject = value
                           End Sub)
        End Set
    End Property

    Public Overrides ReadOnly Property PropertiesWindowVisible As Boolean
        Get
            ' IsValueCreated is tested first so that asking about visibility never creates the
            ' form.
            Return frmProperties.IsValueCreated AndAlso frmProperties.Value.Visible
        End Get
    End Property

    Public Overrides ReadOnly Property PreviewWindowVisible As Boolean
        Get
            ' Same rule as above: a preview form never created counts as not visible and is not
            ' created here.
            Return frmPreview.IsValueCreated AndAlso frmPreview.Value.Visible
        End Get
    End Property


End Class
End Namespace
