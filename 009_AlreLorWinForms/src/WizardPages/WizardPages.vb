Imports System.ComponentModel

Namespace WizardPages
    ''' <summary>A page of the wizard forms (BaseWizardForm): says whether the user may go on, back or close.</summary>
    Public Class BaseWizardPage
        Inherits UserControl
        ''' <summary>
        ''' All three default to True, and a page clears the ones that do not apply, as ucStartPage
        ''' does with CanBack.
        ''' </summary>
        Public Property CanNext As Boolean = True
        Public Property CanBack As Boolean = True
        Public Property CanClose As Boolean = True

        ''' <summary>
        ''' Text is overridden only to add Browsable(True), so it shows in a property grid. Get and
        ''' set pass straight to the base.
        ''' </summary>
        <Browsable(True)>
        Public Overrides Property Text As String
            Get
                Return MyBase.Text
            End Get
            Set(value As String)
                MyBase.Text = value
            End Set
        End Property

        ''' <summary>
        ''' AddFill returns the control it was given, so a field can be declared, docked to fill and
        ''' added to Controls in one initializer.
        ''' </summary>
        Protected Function AddFill(Of T As Control)(control As T) As T
            control.Dock = DockStyle.Fill
            Controls.Add(control)
            Return control
        End Function
    End Class

    Public Class ucStartPage
        Inherits BaseWizardPage
        ''' <summary>
        ''' Field initializers run before the constructor body, so this label is added to Controls
        ''' before lblCaption.
        ''' </summary>
        Private ReadOnly lblInstructions As Label = AddFill(New Label)
        Private ReadOnly lblCaption As New Label With {.Dock = DockStyle.Top, .Font = New Font(Control.DefaultFont.FontFamily, 12, FontStyle.Bold), .Height = 30}

        Public Sub New()
            ' Going back is turned off on this page, while CanNext and CanClose keep their True
            ' defaults.
            CanBack = False
            Controls.Add(lblCaption)
        End Sub

        Public Property Caption As String
            Get
                Return lblCaption.Text
            End Get
            Set(value As String)
                lblCaption.Text = value
            End Set
        End Property

        Public Property Instructions As String
            Get
                Return lblInstructions.Text
            End Get
            Set(value As String)
                lblInstructions.Text = value
            End Set
        End Property
    End Class

    Public Class ucListChooserPage
        Inherits BaseWizardPage
        ''' <summary>
        ''' The field is public and ReadOnly, so wizard code can fill and read this list but cannot
        ''' replace the control.
        ''' </summary>
        Public ReadOnly lstListBox As ListBox = AddFill(New ListBox)
    End Class

    Public Class ucCheckedListChooserPage
        Inherits BaseWizardPage
        Public ReadOnly lstListBox As DevExpress.XtraEditors.CheckedListBoxControl = AddFill(New DevExpress.XtraEditors.CheckedListBoxControl)
    End Class

    Public Class ucPropertiesPage
        Inherits BaseWizardPage
        ''' <summary>
        ''' A property grid lists the selected object's browsable public properties, so members
        ''' marked Browsable(False) are not shown here.
        ''' </summary>
        Public ReadOnly propGrid As System.Windows.Forms.PropertyGrid = AddFill(New System.Windows.Forms.PropertyGrid)
    End Class

    Public Class ucFinishPage
        Inherits BaseWizardPage
        ''' <summary>
        ''' The box is multiline and ReadOnly, so its text can be selected and copied but not
        ''' edited, with scroll bars in both directions.
        ''' </summary>
        Public ReadOnly txtFinisfh As TextBox = AddFill(New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both})
    End Class
End Namespace
