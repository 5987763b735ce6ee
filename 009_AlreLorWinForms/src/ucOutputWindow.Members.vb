Partial Public Class ucOutputWindow
    ''' <summary>When set, appended lines that may hold secrets are replaced by a notice.</summary>
    Public Property MaskSensitiveInformation As Boolean
    ''' <summary>When set, the view scrolls to the end after appending.</summary>
    Public Property ScrollToCarretOnAppend As Boolean = True

    ''' <summary>The output window's ribbon.</summary>
    Public ReadOnly Property Ribbon As DevExpress.XtraBars.Ribbon.RibbonControl
        Get
            Return RibbonControl1
        End Get
    End Property

    Public Sub BeginUpdate()
        RichEditCtl.BeginUpdate()
    End Sub

    Public Sub EndUpdate()
        RichEditCtl.EndUpdate()
    End Sub
End Class

Partial Public Class ucPreviewView
    ''' <summary>When set, previewed text that may hold secrets is masked.</summary>
    Public Property MaskSensitiveInformation As Boolean
End Class

Partial Public Class frmMultilineTextBox
    Public Property [ReadOnly] As Boolean
        Get
            Return txtText.Properties.ReadOnly
        End Get
        Set(value As Boolean)
            txtText.Properties.ReadOnly = value
        End Set
    End Property
End Class
