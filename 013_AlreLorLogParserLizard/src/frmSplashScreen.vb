''' <summary>
''' The splash window shown while the main window loads.
''' </summary>
Public Class frmSplashScreen
    Inherits DevExpress.XtraSplashScreen.SplashScreen

    Public Sub New()
        ClientSize = New Drawing.Size(420, 120)
        Controls.Add(New Label With {.Dock = DockStyle.Fill, .TextAlign = Drawing.ContentAlignment.MiddleCenter,
                     .Text = MyAppContext.ApplicationNameConst & " " & MyAppContext.ApplicationVersionConst & vbCrLf & MyAppContext.CopyrightMessage})
    End Sub
End Class
