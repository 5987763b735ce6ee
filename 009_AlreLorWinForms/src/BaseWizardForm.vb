' Runs a wizard whose pages are the documents of a WindowsUIView, tracked by a zero-based index
' that navigation, the current-page lookup and the action buttons all share. The view asks for
' Back, Next and Exit actions. Their enabled state comes from CanPrev, CanNext and CanClose, which
' combine index bounds with the current page's own flags. Next and Prev shift the index and
' activate the PageGroup1 item at that position. Closing is gated: the start and finish pages
' close with OK after saving application state, and other pages ask for confirmation in a flyout.
Imports DevExpress.Utils
Imports DevExpress.XtraBars.Docking2010.Views.WindowsUI

Public Class BaseWizardForm
  Private Sub frmSharingWizard_Closing(sender As Object, e As ComponentModel.CancelEventArgs) Handles Me.Closing
    Try
      ' PreventClosingWizard blocks every close, including the Exit action, before any
      ' confirmation or state save.
      If PreventClosingWizard Then
        e.Cancel = True
        Return
      End If

      If TypeOf CurrentPage Is ucStartPage OrElse TypeOf CurrentPage Is ucFinishPage Then
        DialogResult = System.Windows.Forms.DialogResult.OK
        PersistentStateSvc.SaveApplicationState()
        Return
      End If

      Flyout1.Action = New FlyoutAction With {
                .Caption = "Close Wizard",
                .Description = "Are you sure you want to exit the wizard?"}

      ' Any answer other than Yes cancels the close and keeps the wizard on its current page.
      If WindowsUIView1.ShowFlyoutDialog(Flyout1) <> System.Windows.Forms.DialogResult.Yes Then
        e.Cancel = True
        Return
      End If

      ' Reached only after confirmation on a middle page, so the caller sees Cancel rather than
      ' OK.
      DialogResult = System.Windows.Forms.DialogResult.Cancel

    Catch ex As Exception
      CommonServiceProviders.ExceptionHandler.HandleWarningException(ex)
    End Try

  End Sub

  Public ReadOnly Property PersistentStateSvc As Global.AlreLor.Services.RunningApplication.IApplicationState
    Get
      ' The provider is looked up on every access, not cached.
      Return ServiceProviders.Instance.GetProvider(Of Global.AlreLor.Services.RunningApplication.IApplicationState)()
    End Get
  End Property

  Private index As Integer = 0

  Public Property Caption As String
    Get
      Return Text
    End Get
    Set(ByVal value As String)
      Text = value
      view.Caption = value
    End Set
  End Property

  Protected ReadOnly Property view As WindowsUIView
    Get
      Return WindowsUIView1
    End Get
  End Property

  Public Property PreventClosingWizard As Boolean = False

  Protected Overridable Sub OnNext()
    [Next]()
  End Sub

  Protected Overridable Sub OnPrev()
    Prev()
  End Sub

  Protected Sub [Next]()
    index += 1
    ActivatePage(index)
  End Sub

  Protected Sub Prev()
    index -= 1
    ActivatePage(index)
  End Sub

  Protected Function CanNext() As Boolean
    ' Next is disabled on the last page: with 4 documents, index 3 fails the test index < 3.
    Return index >= 0 AndAlso index < view.Documents.Count - 1 AndAlso CurrentPage IsNot Nothing AndAlso CurrentPage.CanNext
  End Function

  Protected Function CanPrev() As Boolean
    ' Back needs an index above 0, so the first page never offers it.
    Return index > 0 AndAlso index < view.Documents.Count AndAlso CurrentPage IsNot Nothing AndAlso CurrentPage.CanBack
  End Function

  ''' <summary>
  ''' Lets a page move the wizard forward itself. It does nothing when CanNext is false, for example
  ''' on the last page.
  ''' </summary>
  Public Sub PageCompleted()
    If CanNext() Then
      [Next]()
    End If
  End Sub

  Protected ReadOnly Property CurrentPage As BaseWizardPage
    Get
      If view Is Nothing OrElse view.Documents.Count = 0 Then
        Return Nothing
      End If
      ' Next and Prev don't check bounds, so the index stays valid only when moves are gated by
      ' CanNext or CanPrev.
      Return view.Documents(index).Control
    End Get
  End Property

  Protected Sub ActivatePage(ByVal index As Integer)
    ' The parameter shadows the field, hence Me.index.
    Me.index = index
    view.ActivateDocument(PageGroup1.Items(index))
  End Sub

  Public Function CanClose() As Boolean
    ' Uses the same upper bound as CanNext, so Exit is not offered on the last document.
    Return index >= 0 AndAlso index < view.Documents.Count - 1 AndAlso CurrentPage IsNot Nothing AndAlso CurrentPage.CanClose
  End Function

  Private Sub windowsUIView1_QueryDocumentActions(ByVal sender As Object, ByVal e As QueryDocumentActionsEventArgs) Handles WindowsUIView1.QueryDocumentActions
    Try
      e.DocumentActions.Add(New DocumentAction(Function(document) CanPrev(), Sub(document) OnPrev()) With {
                .Caption = GetLabelBack(),
                .Image = imageList1.Images.Item(0)
                })

      e.DocumentActions.Add(New DocumentAction(Function(document) CanNext(), Sub(document) OnNext()) With {
                .Caption = GetLabelNext(),
                .Image = imageList1.Images.Item(1)
                })

      e.DocumentActions.Add(New DocumentAction(Function(document) CanClose(), Sub(document) Me.Close()) With {
                .Caption = "Exit",
                .Image = imageList1.Images.Item(2)
                })
    Catch ex As Exception
      CommonServiceProviders.ExceptionHandler.HandleAppException("Error sharing file(s) using Sharing Wizard", ex)
    End Try
  End Sub

  Protected Overridable Function GetLabelBack() As String
    Return "Back"
  End Function

  Protected Overridable Function GetLabelNext() As String
    Return "Next"
  End Function

  Private Sub WindowsUIView1_NavigationBarsShowing(ByVal sender As Object, ByVal e As NavigationBarsCancelEventArgs) Handles WindowsUIView1.NavigationBarsShowing
    ' Cancelling keeps the view's built-in navigation bars hidden, leaving the document actions as
    ' the way to move between pages.
    e.Cancel = True
  End Sub

  Private Sub BaseWizardForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    WindowsUIView1.UseSplashScreen = DefaultBoolean.False
  End Sub

End Class
