<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucSqlDataViewer
        Inherits System.Windows.Forms.UserControl

        'UserControl은 구성 요소 목록을 정리하는 Dispose를 재정의합니다.
        <System.Diagnostics.DebuggerNonUserCode()> _
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            Try
                If disposing AndAlso components IsNot Nothing Then
                    components.Dispose()
                End If
            Finally
                MyBase.Dispose(disposing)
            End Try
        End Sub

        'Windows Form 디자이너에 필요합니다.
        Private components As System.ComponentModel.IContainer

        'Windows Form 디자이너를 사용하여 수정할 수 있습니다.  
        'InitializeComponent()를 사용하여 수정하지 마십시오.
        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'ucSqlDataViewer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Name = "ucSqlDataViewer"
        Me.Size = New System.Drawing.Size(981, 612)
        Me.ResumeLayout(False)

    End Sub

End Class
