Partial Class ucFlags
    Inherits DevExpress.XtraEditors.XtraUserControl

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If components IsNot Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents CheckedListBox1 As DevExpress.XtraEditors.CheckedListBoxControl

#Region "Windows Form Designer generated code"

    ''' <summary>
    ''' Required method for Designer support - do not modify
    ''' the contents of this method with the code editor.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough>
    Private Sub InitializeComponent()
        Me.CheckedListBox1 = New DevExpress.XtraEditors.CheckedListBoxControl()
        Me.SuspendLayout()
        '
        'CheckedListBox1
        '
        Me.CheckedListBox1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CheckedListBox1.CheckOnClick = True
        Me.CheckedListBox1.HorizontalScrollbar = True
        Me.CheckedListBox1.Location = New System.Drawing.Point(0, 0)
        Me.CheckedListBox1.Name = "CheckedListBox1"
        Me.CheckedListBox1.Size = New System.Drawing.Size(150, 214)
        Me.CheckedListBox1.TabIndex = 0
        '
        'ucFlags
        '
        Me.Controls.Add(Me.CheckedListBox1)
        Me.Name = "ucFlags"
        Me.Size = New System.Drawing.Size(150, 216)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
