' A print link that prints the string in Text as one bold Arial 12 block in black, aligned to the
' top of a fixed 500 by 50 area with no border.
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraPrinting.Native

Public Class PrintingTextLink
    Inherits Link

    Private m_Text As String = ""
    Public Property Text As String
        Get
            Return m_Text
        End Get
        Set(value As String)
            m_Text = value
        End Set
    End Property
    Sub New(ps As PrintingSystem)
        MyBase.New(ps)
    End Sub

    Protected Overrides Sub BeforeCreate()
        MyBase.BeforeCreate()
        ' Without a printing system there is no graphics object to style, so the defaults are
        ' skipped.
        If PrintingSystem Is Nothing Then Return
        Dim gr As BrickGraphics = PrintingSystem.Graph
        gr.BackColor = Color.White
        gr.BorderColor = Color.Black
        gr.Font = New Font("Arial", 12, FontStyle.Bold)
        gr.StringFormat = gr.StringFormat.ChangeLineAlignment(StringAlignment.Near)
    End Sub

    Protected Overrides Sub CreateDetail(ByVal graph As BrickGraphics)
        Dim r As New RectangleF(0, 0, 500, 50)
        Dim s As String
        s = Me.Text
        graph.DrawString(s, Color.Black, r, DevExpress.XtraPrinting.BorderSide.None)

    End Sub
End Class
