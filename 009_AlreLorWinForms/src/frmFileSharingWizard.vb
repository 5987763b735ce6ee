' Runs a wizard that shares files through a chosen sharing service. Each file is produced on
' demand by an export callback. The load handler builds the pages in order: start, a file chooser
' only when there is more than one file, the service list, the options page and the finish page.
' It then restores the saved service choice and settings. OnNext drives the flow: leaving the
' service list binds that service to the property grid, and leaving the options page runs
' ProcessPageStart, which exports the checked files, sends them, shows the log and saves the
' service settings under a fixed key.
Imports AlreLor.Winforms.ConnectionDialog
Imports AlreLor.Shared
Imports AlreLor.CommonServiceProviders
Imports System.IO
Imports System.Text
Imports DevExpress.XtraEditors

Public Class frmFileSharingWizard
    Inherits BaseWizardForm
    Private m_SelectedService As FileSender.FileSenderService
    ''' <summary>
    ''' Fetched once per form; list box positions mirror this list, so OnNext and
    ''' LoadPersistentState index it directly with SelectedIndex.
    ''' </summary>
    Private sharingServices As List(Of FileSender.FileSenderService) = FileSender.FileSenderService.GetServices()
    Private pageList As ucListChooserPage = New ucListChooserPage() With {
        .Text = "Select sharing method"
    }
    ''' <summary>
    ''' Stays Nothing for a single file, and ProcessPageStart uses that to choose its single-file
    ''' branch.
    ''' </summary>
    Private pageFiles As ucCheckedListChooserPage = Nothing
    Private pageOptions As ucPropertiesPage = New ucPropertiesPage() With {
        .Text = "Options"
    }
    Private pageFinish As ucFinishPage = New ucFinishPage() With {
        .Text = "Finished",
        .CanBack = True,
        .CanNext = False
    }

    ''' <summary>
    ''' Each entry pairs a target path with a callback that writes the file there; nothing is
    ''' exported until sharing starts.
    ''' </summary>
    Property Files As New List(Of FileExportDelegate)
    Property SharingWizardState As SharingWizardStateClass
    Property ZipBeforeShare As Boolean = False

    Private Sub frmSharingWizard_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Caption = "File Sharing Wizard"
        Dim pageStart = New ucStartPage() With {.Text = "Start"}
        pageStart.Caption = "Welcome to " + Me.Caption
        Dim instructionBuilder = New StringBuilder("Follow the simple steps in this Wizard to easily share following file(s): ")
        instructionBuilder.AppendLine()
        For Each file In Files
            instructionBuilder.AppendLine(Path.GetFileName(file.FilePath))
        Next
        pageStart.Instructions = instructionBuilder.ToString()
        pageList.lstListBox.Items.Clear()
        For Each service In sharingServices
            pageList.lstListBox.Items.Add(service.ServiceName)
        Next
        view.AddDocument(pageStart)
        If Me.Files.Count > 1 Then
            pageFiles = New ucCheckedListChooserPage() With {.Text = "Select files"}
            For Each file In Files
                pageFiles.lstListBox.Items.Add(Path.GetFileName(file.FilePath))
            Next
            ' Index 0 exists because this branch needs more than one file; pre-checking it means
            ' the page starts with a valid selection.
            pageFiles.lstListBox.Items(0).CheckState = CheckState.Checked
            view.AddDocument(pageFiles)
        End If
        view.AddDocument(pageList)
        view.AddDocument(pageOptions)
        view.AddDocument(pageFinish)
        ' The group receives pages in the order added above, which the fixed index used by OnPrev
        ' relies on.
        For Each doc In Me.WindowsUIView1.Documents
            PageGroup1.Items.Add(doc)
        Next
        ' Must follow filling the service list box, because restoring state sets its
        ' SelectedIndex.
        LoadPersistentState()
    End Sub


    Protected Async Sub ProcessPageStart(sender As Object)
        Try
            ' Drops paths that an earlier failed or aborted run may have left on the reused
            ' service object.
            m_SelectedService.Files.Clear()
            PreventClosingWizard = True
            WorkingIndicator.Current.StartAnimation(Me, "File sharing in progress")
            ' The null-conditional yields Nothing when Extensions is Nothing, which If treats as
            ' False, so sharing continues.
            If GlobalProperties.AppContext.Extensions?.IsTrialExpired Then
                WorkingIndicator.Current.StopAnimation()
                Prev()
                Return
            End If
            If pageFiles IsNot Nothing Then
                'multi file
                For Each fileIndex In pageFiles.lstListBox.CheckedIndices
                    ' A failed export is reported and skipped, so the remaining checked files are
                    ' still sent.
                    Try
                        Files(fileIndex).ExportDelegate(Files(fileIndex).FilePath)
                        m_SelectedService.Files.Add(Files(fileIndex).FilePath)
                    Catch ex As Exception
                        ExceptionHandler.HandleAppException("Error Exporting File", ex)
                    End Try
                Next
            Else
                'single file
                Try
                    Files(0).ExportDelegate(Files(0).FilePath)
                    m_SelectedService.Files.Add(Files(0).FilePath)
                Catch ex As Exception
                    ExceptionHandler.HandleAppException("Error Exporting File", ex)
                End Try
            End If

            ' Nothing exported, for example when every export threw, so the wizard steps back
            ' instead of sending.
            If m_SelectedService.Files.Count = 0 Then
                WorkingIndicator.Current.StopAnimation()
                Prev()
                Return
            End If
            Dim sharingLog = Await m_SelectedService.SendFilesAsync()
            pageFinish.txtFinisfh.Text = sharingLog
            GlobalProperties.Logger.Info("Share Wizard Finished successfully:" & vbCrLf & sharingLog, Nothing)
            ' Paths are cleared before the service object is stored, so saved settings never carry
            ' this run's file list.
            m_SelectedService.Files.Clear()

            ' Settings are saved only after a successful send; failures land in the Catch and
            ' leave the stored state unchanged.
            SharingWizardState.SelectedServiceProperties = m_SelectedService
            PersistentStateSvc.SetValue("ShareingWizStateClass", SharingWizardState)
        Catch ex As Exception
            WorkingIndicator.Current.StopAnimation()
            ExceptionHandler.HandleAppException(ex)
            Prev()
        Finally
            PreventClosingWizard = False
            WorkingIndicator.Current.StopAnimation()
        End Try

    End Sub

    Sub LoadPersistentState()
        Try
            ' A missing stored value gives a fresh state with index 0 and no saved properties.
            SharingWizardState = If(PersistentStateSvc.GetValue(Of SharingWizardStateClass)("ShareingWizStateClass"), New SharingWizardStateClass())
            pageList.lstListBox.SelectedIndex = SharingWizardState.SelectedIndex
            ' The restored object replaces the new service only when its runtime type matches the
            ' service at that position. Its ServiceName is then reset to the current one.
            If SharingWizardState.SelectedServiceProperties IsNot Nothing AndAlso
                sharingServices(SharingWizardState.SelectedIndex).GetType Is SharingWizardState.SelectedServiceProperties.GetType Then
                Dim serviceName = sharingServices(SharingWizardState.SelectedIndex).ServiceName
                sharingServices(SharingWizardState.SelectedIndex) = SharingWizardState.SelectedServiceProperties
                sharingServices(SharingWizardState.SelectedIndex).ServiceName = serviceName
            End If
        Catch ex As Exception
            ' An invalid stored index can throw above; this still leaves a usable state object,
            ' and the error is shown only under a debugger.
            If SharingWizardState Is Nothing Then
                SharingWizardState = New SharingWizardStateClass()
            End If
            If Debugger.IsAttached Then
                ExceptionHandler.HandleAppException(ex)
            End If
        End Try

    End Sub

    Protected Overrides Function GetLabelBack() As String
        If CurrentPage Is pageFinish Then
            Return "Start Over Again"
        Else
            Return MyBase.GetLabelBack()
        End If
    End Function

    Protected Overrides Function GetLabelNext() As String
        If CurrentPage Is pageOptions Then
            ' On the options page Next begins sharing, so the button says so.
            Return "Start"
        Else
            Return "Next"
        End If
    End Function

    Protected Overrides Sub OnNext()
        If CurrentPage Is pageList Then
            m_SelectedService = sharingServices(pageList.lstListBox.SelectedIndex)
            pageOptions.propGrid.SelectedObject = m_SelectedService
            pageOptions.propGrid.Update()
            SharingWizardState.SelectedIndex = pageList.lstListBox.SelectedIndex
            SharingWizardState.SelectedServiceProperties = m_SelectedService
        ElseIf CurrentPage Is pageOptions Then
            ' Async Sub is not awaited: Next below runs once exporting ends and the send reaches
            ' its first Await, or the method returns.
            ProcessPageStart(Me)
        ElseIf CurrentPage Is pageFiles Then
            ' Blocks moving on with no checked file, since ProcessPageStart would then have
            ' nothing to export.
            If pageFiles.lstListBox.CheckedItems.Count = 0 Then
                XtraMessageBox.Show("Please select at least one file", "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
        End If
        Me.[Next]()
    End Sub

    Protected Overrides Sub OnPrev()
        If CurrentPage Is pageFinish Then
            ' From the finish page, Back jumps to a fixed position in the page order instead of
            ' the previous page, so the user can pick files or a service again.
            ActivatePage(1)
        Else
            Me.Prev()
        End If
    End Sub

    Public Class SharingWizardStateClass
        Public Property SelectedIndex As Integer = 0
        ''' <summary>
        ''' Typed as Object, so LoadPersistentState compares runtime types before reusing it.
        ''' </summary>
        Public Property SelectedServiceProperties As Object = Nothing
    End Class

    Public Class FileExportDelegate
        Public FilePath As String
        ''' <summary>
        ''' Called with FilePath; it is expected to write the file at that path before the path is
        ''' handed to the service.
        ''' </summary>
        Public ExportDelegate As Action(Of String) = Nothing
    End Class
End Class
