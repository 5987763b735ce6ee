' Prints one string as a DevExpress printing link: Text is set first, BeforeCreate styles the
' shared BrickGraphics, and CreateDetail then draws Text into a fixed 500 by 50 rectangle.
Imports DevExpress.XtraPrinting

Public Class PrintingTextLink
    Inherits Link


    Private m_Text As String = ""
    Public Property Text() As String
        Get
            Return m_Text
        End Get
        Set(ByVal value As String)
            m_Text = value
        End Set
    End Property
    Protected Overrides Sub BeforeCreate()
        MyBase.BeforeCreate()
        ' Styling is skipped when no printing system is attached.
        If PrintingSystem IsNot Nothing Then
            Dim g As BrickGraphics = PrintingSystem.Graph
            g.BackColor = Color.White
            g.BorderColor = Color.Black
            g.Font = New Font("Arial", 12, FontStyle.Bold)
            ' Near line alignment keeps the text at the top of the rectangle drawn in
            ' CreateDetail.
            g.StringFormat = g.StringFormat.ChangeLineAlignment(StringAlignment.Near)
        End If

    End Sub

    Protected Overrides Sub CreateDetail(ByVal graph As BrickGraphics)
        Dim r As New RectangleF(0, 0, 500, 50)
        Dim text_Renamed As String = m_Text


        graph.DrawString(text_Renamed, Color.Black, r, BorderSide.None)

    End Sub

    Public Sub New(ByVal ps As PrintingSystem)
        MyBase.New(ps)
    End Sub
End Class
