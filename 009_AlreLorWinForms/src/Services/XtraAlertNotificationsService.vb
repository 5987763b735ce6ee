' Queues alerts and shows them one at a time on the UI thread. Each ShowAlertInformation overload
' fills in the caption, icon or delay and ends in the five-argument overload, which enqueues an
' item. A background task starts when the main form is first shown; it drains the queue, builds a
' DevExpress AlertControl for each item and pauses 500 ms between alerts. Items queued before that
' point wait in the queue. Dispose completes the queue, which ends the consuming loop once the
' queue is empty.
Imports System.Collections.Concurrent
Imports System.Threading
Imports DevExpress.Utils.Animation
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Alerter
Imports AlreLor.Services.UI
Imports AlreLor.Extensions

Namespace Services
    Public Class XtraAlertNotificationsService
        Implements AlreLor.Services.UI.IAlertNotfications, IDisposable

        ''' <summary>
        ''' One queued alert. delay is in milliseconds; image is a private clone owned by the item
        ''' and disposed by the consumer; autoHigh sets AlertControl.AutoHeight.
        ''' </summary>
        Private Class Alerts
            Public caption As String
            Public info As String
            Public image As Image
            Public delay As Integer
            Public action As Action
            Public autoHigh As Boolean = False
        End Class
        ''' <summary>
        ''' A thread-safe queue between the callers that add alerts and the single consumer task.
        ''' </summary>
        Private m_AlertsQue As New BlockingCollection(Of Alerts)
        Private _MainForm As Form = Nothing

        ''' <summary>
        ''' Called from the main form's Shown handler, so no consumer runs when the constructor
        ''' received Nothing.
        ''' </summary>
        Private Sub StartAlertQueProcessing()
            Task.Factory.StartNew(Sub()
                                      ConsumeAlertQue()
                                  End Sub)
        End Sub

        Private Sub ConsumeAlertQue()
            For Each alert In m_AlertsQue.GetConsumingEnumerable()
                ' Returning here ends the consumer task for good.
                If _MainForm Is Nothing Then Return
                ' Suppression is checked again when the item is dequeued, because it may have been
                ' switched on after the alert was queued. The item's image is disposed here, since
                ' nothing else will dispose it.
                If GlobalProperties.MessageBoxes.SuppressMessageBoxes Then alert.image.Dispose() : Continue For
                Dim a As Alerts = Nothing
                Try
                    a = alert
                Catch ex As Exception
                    Continue For
                End Try
                If a Is Nothing Then Continue For
                Try
                    Dim myalert As New AlertControl()
                    ' The control and its image copy are released once the alert form has closed.
                    AddHandler myalert.FormClosing, Sub() _MainForm.BeginInvoke(New MethodInvoker(Sub()
                                                                                                          myalert.Dispose()
                                                                                                          a.image.Dispose()
                                                                                                      End Sub))

                    'set alert appearance
                    myalert.AutoHeight = a.autoHigh
                    myalert.ShowToolTips = True
                    myalert.FormShowingEffect = AlertFormShowingEffect.SlideVertical

                    'set alert
                    myalert.AutoFormDelay = a.delay

                    ' Without an action, the alert has no hot-tracking. With an action, a click
                    ' closes the first alert form of this control and then runs the action.
                    If a.action Is Nothing Then
                        myalert.AllowHotTrack = False
                    Else
                        AddHandler myalert.AlertClick, Sub(newsender As Object, newe As AlertClickEventArgs)
                                                           DirectCast(myalert.AlertFormList(0), AlertFormCore).Close()
                                                           a.action.Invoke()
                                                       End Sub
                    End If

                    'show alert
                    If Form.ActiveForm IsNot Nothing Then
                        ' The alert is shown on the UI thread of the active form, or of the main
                        ' form when no form is active; in both cases the main form owns it.
                        Form.ActiveForm.CallOnUIThread(Sub()
                                                           If _MainForm IsNot Nothing Then
                                                               myalert.Show(_MainForm, a.caption, a.info, a.image)
                                                           End If
                                                       End Sub)
                    Else

                        _MainForm.CallOnUIThread(Sub()
                                                     If _MainForm IsNot Nothing Then
                                                         myalert.Show(_MainForm, a.caption, a.info, a.image)
                                                     End If
                                                 End Sub)
                    End If
                    Thread.Sleep(500)
                Catch ex As Exception
                    ' A failing alert is skipped, and the loop continues with the next item.
                    If System.Diagnostics.Debugger.IsAttached Then GlobalProperties.ExceptionHandler.HandleDebugException(ex)
                End Try
            Next
        End Sub

        Public Sub New(mainform As Form)
            If mainform Is Nothing Then Return
            _MainForm = mainform

            ' Processing starts from Shown so that the main form has a handle when CallOnUIThread
            ' and BeginInvoke target it.
            AddHandler _MainForm.Shown, Sub(s As Object, e As EventArgs)
                                            StartAlertQueProcessing()
                                        End Sub
        End Sub

        Public Sub ShowAlertInformation(caption As String, info As String, image As Image, delayInSeconds As Integer, action As Action) Implements IAlertNotfications.ShowAlertInformation
            If GlobalProperties.MessageBoxes.SuppressMessageBoxes Then Return
            Dim a As New Alerts
            a.action = action
            a.caption = caption
            ' Converts seconds to the milliseconds that AutoFormDelay expects: 10 gives 10000.
            a.delay = delayInSeconds * 1000
            ' The caller's image is cloned so that the queue owns its own copy. Neither image nor
            ' info may be Nothing, since both are dereferenced here.
            a.image = image.Clone
            a.info = info
            ' Texts longer than 200 characters let the alert form grow to fit them.
            a.autoHigh = info.Length > 200

            m_AlertsQue.Add(a)
        End Sub

        ''' <summary>
        ''' The convenience overloads below use the application name with ' - Info' or ' - Help' as
        ''' the caption. When no image is passed, they take a 32x32 icon from the global image
        ''' service, and they use 10 seconds unless a delay is passed.
        ''' </summary>
        Public Sub ShowAlertInformation(info As String, image As Image, action As Action) Implements IAlertNotfications.ShowAlertInformation
            If GlobalProperties.MessageBoxes.SuppressMessageBoxes Then Return
            ShowAlertInformation(GlobalProperties.AppContext.ApplicationName & " - Info", info, image, 10, action)
        End Sub

        Public Sub ShowAlertInformation(info As String, action As Action) Implements IAlertNotfications.ShowAlertInformation
            If GlobalProperties.MessageBoxes.SuppressMessageBoxes Then Return
            ShowAlertInformation(GlobalProperties.AppContext.ApplicationName & " - Info", info, GlobalProperties.GlobalImages.GetImage32x32("suggestion"), 10, action)
        End Sub
        Public Sub ShowAlertInformationInfo(info As String, action As Action) Implements IAlertNotfications.ShowAlertInformationInfo
            If GlobalProperties.MessageBoxes.SuppressMessageBoxes Then Return
            ShowAlertInformation(GlobalProperties.AppContext.ApplicationName & " - Info", info, GlobalProperties.GlobalImages.GetImage32x32("info"), 10, action)
        End Sub
        Public Sub ShowAlertInformationInfo(info As String, delayInSeconds As Integer, action As Action) Implements IAlertNotfications.ShowAlertInformationInfo
            If GlobalProperties.MessageBoxes.SuppressMessageBoxes Then Return
            ShowAlertInformation(GlobalProperties.AppContext.ApplicationName & " - Info", info, GlobalProperties.GlobalImages.GetImage32x32("info"), delayInSeconds, action)
        End Sub

        Public Sub ShowAlertInformationHelp(info As String, action As Action) Implements IAlertNotfications.ShowAlertInformationHelp
            If GlobalProperties.MessageBoxes.SuppressMessageBoxes Then Return
            ShowAlertInformation(GlobalProperties.AppContext.ApplicationName & " - Help", info, GlobalProperties.GlobalImages.GetImage32x32("help"), 10, action)
        End Sub
        Public Sub ShowAlertInformationHelp(info As String, delayInSeconds As Integer, action As Action) Implements IAlertNotfications.ShowAlertInformationHelp
            If GlobalProperties.MessageBoxes.SuppressMessageBoxes Then Return
            ShowAlertInformation(GlobalProperties.AppContext.ApplicationName & " - Help", info, GlobalProperties.GlobalImages.GetImage32x32("help"), delayInSeconds, action)
        End Sub

        Friend Sub ShowAlertInformation(info As String, image As Image, delayInSeconds As Integer, action As Action) Implements IAlertNotfications.ShowAlertInformation
            If GlobalProperties.MessageBoxes.SuppressMessageBoxes Then Return
            ShowAlertInformation(GlobalProperties.AppContext.ApplicationName & " - Info", info, image, delayInSeconds, action)
        End Sub

#Region "IDisposable Support"
        Private disposedValue As Boolean ' To detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    ' After CompleteAdding, GetConsumingEnumerable ends once the queue is empty,
                    ' and any further Add call throws InvalidOperationException.
                    Me.m_AlertsQue.CompleteAdding()
                End If
            End If
            Me.disposedValue = True
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)
        End Sub
#End Region
    End Class
End Namespace
