''' <summary>
''' A dialog for editing a value of a given flags enum through the embedded UcFlags1 control. Only
''' the constructor that takes the enum type is public, so the type is set before any use. Value and
''' Caption pass through to the control and the label, and OK and Cancel set DialogResult before
''' closing.
''' </summary>
Public Class frmFlagsForm

    Private Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

    End Sub

    Sub New(ByVal FlagsEnum As Type)
        Me.New()
        Me.UcFlags1.FlagsEnum = FlagsEnum
    End Sub

    Public Property Value As Long
        Get
            Return Me.UcFlags1.Value
        End Get
        Set(ByVal Value As Long)
            Me.UcFlags1.Value = Value
        End Set
    End Property

    Public Property Caption As String
        Get
            Return Me.lblCaption.Text
        End Get
        Set(value As String)
            lblCaption.Text = value
        End Set
    End Property

    Private Sub btnOk_Click(sender As System.Object, e As System.EventArgs) Handles btnOk.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(sender As System.Object, e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class
