' Lets the user view, configure, start and stop the shared local web server instance. The property
' grid edits that singleton directly. SetLabels redraws the buttons, status text, links and grid
' from the server's active state after load and after each start or stop. Links open their
' displayed URL in the default browser.
Imports AlreLor.LogParserLizard.LocalWebServer

Public Class frmWebServer

    Private Sub SimpleButton3_Click(sender As Object, e As EventArgs) Handles btnClose.Click

        Me.Close()

    End Sub

    Private Sub frmWebServer_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        UcPropertyGrid1.SelectedObject = WebServer.Instance

        SetLabels()

    End Sub

    Private Sub SetLabels()

        ' While the server runs, the property grid is disabled, so settings cannot change until it
        ' is stopped.
        If WebServer.Instance.IsActive Then

            Me.btnStart.Text = "Stop"
            Me.lblStatus.Text = "The local web server is running and accessible. Click the links to open it in your default browser."

            Me.lnkHTTP.Text = WebServer.Instance.HttpURL
            ' The HTTPS link is filled only when HTTPS is enabled and is otherwise left blank.
            If WebServer.Instance.UseHTTPS Then
                Me.lnkHTTPS.Text = WebServer.Instance.HttpsURL
            Else
                Me.lnkHTTPS.Text = ""
            End If

            Me.btnStart.Visible = False
            Me.btnStop.Visible = True

            UcPropertyGrid1.Enabled = False

        Else

            Me.btnStart.Text = "Start"
            Me.lblStatus.Text = "The local web server is not running."

            Me.lnkHTTP.Text = ""
            Me.lnkHTTPS.Text = ""

            Me.btnStart.Visible = True
            Me.btnStop.Visible = False

            UcPropertyGrid1.Enabled = True

        End If

    End Sub

    ''' <summary>
    ''' Both buttons share this handler, and the action depends on IsActive, not on which button was
    ''' clicked.
    ''' </summary>
    Private Sub btnStart_Click(sender As Object, e As EventArgs) Handles btnStart.Click, btnStop.Click

        Try
            If WebServer.Instance.IsActive Then

                If GlobalAppProperties.MessageBoxes.ShowConfirm("Do you really want to stop the server?", "") Then
                    WebServer.Instance.StopServer()
                End If

            Else

                If GlobalAppProperties.MessageBoxes.ShowConfirm("Do you really want to start the server?", "") Then
                    WebServer.Instance.StartServer()
                    ' Settings are saved only after StartServer returns, because an exception
                    ' skips straight to the Catch.
                    WebServer.Instance.SaveSettings()
                End If

            End If

            ' The labels are refreshed even when the user declines, but not when an exception
            ' occurs.
            SetLabels()

        Catch ex As Exception
            GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
        End Try

    End Sub

    Private Sub lnkHTTP_Click(sender As Object, e As EventArgs) Handles lnkHTTP.Click, lnkHTTPS.Click

        Try
            Dim lnk As DevExpress.XtraEditors.HyperlinkLabelControl = CType(sender, DevExpress.XtraEditors.HyperlinkLabelControl)
            ' The link's own text is passed as the target, so the default browser opens it.
            System.Diagnostics.Process.Start(lnk.Text)
        Catch ex As Exception
            GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
        End Try

    End Sub

End Class
