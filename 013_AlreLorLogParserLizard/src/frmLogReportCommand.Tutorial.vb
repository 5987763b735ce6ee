' Runs this form's step-by-step tutorial and shows or hides three ribbon items. StartTutorial
' creates one StepByStepGuide on first use and starts it at lesson 0. It hands the guide SetLesson
' as its per-lesson callback and TutorialFinished as a second callback. SetLesson uses the caption
' of one of this form's pages to find and select a page on the main form's ribbon, then points the
' guide's flyout at a control or ribbon group. The m_StepByStepGuide field is the shared state,
' and SetLesson relies on StartTutorial having assigned it first.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports DevExpress.Charts.Model
Imports DevExpress.Dashboard.Model
Imports DevExpress.DataAccess.Sql
Imports DevExpress.Utils
Imports DevExpress.Utils.VisualEffects
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraCharts
Imports DevExpress.XtraEditors
Imports DevExpress.XtraPrinting
Imports AlreLor.WinForms
Imports AlreLor.WinForms.CommonDialogs
Imports AlreLor.WinForms.Utils
Imports System.Data.SqlClient
Imports System.Deployment.Application
Imports System.Drawing
Imports System.Management.Automation


Partial Public Class frmLogReportCommand
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    ''' <summary>
    ''' Shows the three chart-related bar items when bShow is True and sets them to Never otherwise,
    ''' which hides them instead of disabling them.
    ''' </summary>
    Private Sub ShowLegacyFreatures(bShow As Boolean)

        If bShow Then
            Me.chkChartVisible.Visibility = BarItemVisibility.Always
            Me.btnChartWizard.Visibility = BarItemVisibility.Always
            Me.btnTreeMap.Visibility = BarItemVisibility.Always
        Else
            Me.chkChartVisible.Visibility = BarItemVisibility.Never
            Me.btnChartWizard.Visibility = BarItemVisibility.Never
            Me.btnTreeMap.Visibility = BarItemVisibility.Never
        End If

    End Sub

#Region "Tutorial"

    Public Sub StartTutorial()

        Try

            ' The guide is built once and then reused. Later calls restart the same instance from
            ' lesson 0 with the owner, callbacks and text size captured on the first call, so a
            ' later change to ChangeTextSizeInPercents is not picked up here.
            If Me.m_StepByStepGuide Is Nothing Then
                ' The owner is Nothing when AppForms is Nothing. The lambda forwards each lesson
                ' index unchanged to SetLesson.
                Me.m_StepByStepGuide = New StepByStepGuide(GlobalAppProperties.AppForms?.AppMainForm, "LogParserLizardCommand", Sub(i) Me.SetLesson(i), AddressOf TutorialFinished, Nothing, MyAppSettings.ChangeTextSizeInPercents)
            End If

            Me.m_StepByStepGuide.StartTutorial(0)
        Catch ex As Exception
            ' Any failure while building or starting the guide is reported as a warning and not
            ' rethrown, so the form stays usable.
            GlobalAppProperties.ExceptionHandler.HandleWarningException("Sorry. I can't start the guide.", ex)
        End Try

    End Sub

    ''' <summary>
    ''' The index is zero-based, so the Select shifts it by one: index 0 is lesson 1 and index 12 is
    ''' lesson 13. Every case selects a ribbon page before reading SelectedPage, so Groups(n) refers
    ''' to the page just chosen. Reversing those two steps would target a group on whatever page was
    ''' open before.
    ''' </summary>
    Public Sub SetLesson(index As Integer)
        Select Case index + 1
            Case 1
                Dim pageName = Me.pageQuery.Text
                ' Looks up the page by this form's page caption, first in the main ribbon's own
                ' pages and then, if that returns Nothing, in its merged pages. This way a page
                ' that exists only among the merged pages is still found. If AppForms or
                ' AppMainForm is Nothing, the whole call is skipped.
                GlobalAppProperties.AppForms?.AppMainForm?.RibbonControl1.SelectPage(If(GlobalAppProperties.AppForms?.AppMainForm?.RibbonControl1.Pages.GetPageByText(pageName), GlobalAppProperties.AppForms?.AppMainForm?.RibbonControl1.MergedPages.GetPageByText(pageName)))

                Me.m_StepByStepGuide.FlyoutLocation = GuideFlyoutLocation.bottom
                ' The first lesson points at the command text box on this form rather than at a
                ' ribbon group.
                Me.m_StepByStepGuide.TargetElement = Me.txtCommand
            Case 2 'Query and Command
                Dim pageName = Me.pageQuery.Text
                GlobalAppProperties.AppForms?.AppMainForm?.RibbonControl1.SelectPage(If(GlobalAppProperties.AppForms?.AppMainForm?.RibbonControl1.Pages.GetPageByText(pageName), GlobalAppProperties.AppForms?.AppMainForm?.RibbonControl1.MergedPages.GetPageByText(pageName)))

                Me.m_StepByStepGuide.FlyoutLocation = GuideFlyoutLocation.bottom
                ' Groups is zero-based, so this targets the second group of the query page. If the
                ' main form is missing, the null-conditional chain sets TargetElement to Nothing.
                Me.m_StepByStepGuide.TargetElement = GlobalAppProperties.AppForms?.AppMainForm?.RibbonControl1.SelectedPage.Groups(1)
            Case 3 'Write Query
                Dim pageName = Me.pageQuery.Text
                GlobalAppProperties.AppForms?.AppMainForm?.RibbonControl1.SelectPage(If(GlobalAppProperties.AppForms?.AppMainForm?.RibbonControl1.Pages.GetPageByText(pageName), GlobalAppProperties.AppForms?.AppMainForm?.RibbonControl1.MergedPages.GetPageByText(pageName)))

                Me.m_StepByStepGuide.FlyoutLocation = GuideFlyoutLocation.left
                ' Third group of the query page, with the flyout placed to its left.
                Me.m_StepByStepGuide.TargetElement = GlobalAppProperties.AppForms?.AppMainForm?.RibbonControl1.SelectedPage.Groups(2)
            Case 4 'Run Query
                Dim pageName = Me.pageQuery.Text
                GlobalAppProperties.AppForms?.AppMainForm?.RibbonControl1.SelectPage(If(GlobalAppProperties.AppForms?.AppMainForm?.RibbonControl1.Pages.GetPageByText(pageName), GlobalAppProperties.AppForms?.AppMainForm?.RibbonControl1.MergedPages.GetPageByText(pageName)))

                Me.m_StepByStepGuide.FlyoutLocation = GuideFlyoutLocation.bottom
                ' First group of the query page.
                Me.m_StepByStepGuide.TargetElement = GlobalAppProperties.AppForms?.AppMainForm?.RibbonControl1.SelectedPage.Groups(0)
            Case 5 'Log Report Analysis
                Dim pageName = Me.pageQuery.Text
                GlobalAppProperties.AppForms?.AppMainForm?.RibbonControl1.SelectPage(If(GlobalAppProperties.AppForms?.AppMainForm?.RibbonControl1.Pages.GetPageByText(pageName), GlobalAppProperties.AppForms?.AppMainForm?.RibbonControl1.MergedPages.GetPageByText(pageName)))

                Me.m_StepByStepGuide.FlyoutLocation = GuideFlyoutLocation.bottom
                ' This is the only lesson with side effects beyond page selection: it focuses the
                ' report grid and calls RunQuery with Nothing.
                Me.m_StepByStepGuide.TargetElement = Me.grdReport
                FocusGrid()
                RunQuery(Nothing)

            Case 6 'Data View
                Dim pageName = Me.pageDataView.Text
                GlobalAppProperties.AppForms?.AppMainForm?.RibbonControl1.SelectPage(If(GlobalAppProperties.AppForms?.AppMainForm?.RibbonControl1.Pages.GetPageByText(pageName), GlobalAppProperties.AppForms?.AppMainForm?.RibbonControl1.MergedPages.GetPageByText(pageName)))

                Me.m_StepByStepGuide.FlyoutLocation = GuideFlyoutLocation.left
                ' The data view lesson highlights the whole main ribbon rather than one group.
                Me.m_StepByStepGuide.TargetElement = GlobalAppProperties.AppForms?.AppMainForm?.RibbonControl1
            Case 7 'data report tools

                Dim pageName = Me.pageDataView.Text
                GlobalAppProperties.AppForms?.AppMainForm?.RibbonControl1.SelectPage(If(GlobalAppProperties.AppForms?.AppMainForm?.RibbonControl1.Pages.GetPageByText(pageName), GlobalAppProperties.AppForms?.AppMainForm?.RibbonControl1.MergedPages.GetPageByText(pageName)))

                Me.m_StepByStepGuide.FlyoutLocation = GuideFlyoutLocation.left
                ' Second group of the data view page.
                Me.m_StepByStepGuide.TargetElement = GlobalAppProperties.AppForms?.AppMainForm?.RibbonControl1.SelectedPage.Groups(1)

            Case 8 'Export
                Dim pageName = Me.pageExport.Text
                GlobalAppProperties.AppForms?.AppMainForm?.RibbonControl1.SelectPage(If(GlobalAppProperties.AppForms?.AppMainForm?.RibbonControl1.Pages.GetPageByText(pageName), GlobalAppProperties.AppForms?.AppMainForm?.RibbonControl1.MergedPages.GetPageByText(pageName)))

                Me.m_StepByStepGuide.FlyoutLocation = GuideFlyoutLocation.left
                ' Second group of the export page.
                Me.m_StepByStepGuide.TargetElement = GlobalAppProperties.AppForms?.AppMainForm?.RibbonControl1.SelectedPage.Groups(1)
            Case 9 'Chart
                Dim pageName = Me.pageReportAndAnalysis.Text
                GlobalAppProperties.AppForms?.AppMainForm?.RibbonControl1.SelectPage(If(GlobalAppProperties.AppForms?.AppMainForm?.RibbonControl1.Pages.GetPageByText(pageName), GlobalAppProperties.AppForms?.AppMainForm?.RibbonControl1.MergedPages.GetPageByText(pageName)))

                Me.m_StepByStepGuide.FlyoutLocation = GuideFlyoutLocation.bottom
                ' Lessons 9 and 10 both use the report and analysis page and differ only in the
                ' group (first, then second) and the flyout side.
                Me.m_StepByStepGuide.TargetElement = GlobalAppProperties.AppForms?.AppMainForm?.RibbonControl1.SelectedPage.Groups(0)
            Case 10 'TreeMap
                Dim pageName = Me.pageReportAndAnalysis.Text
                GlobalAppProperties.AppForms?.AppMainForm?.RibbonControl1.SelectPage(If(GlobalAppProperties.AppForms?.AppMainForm?.RibbonControl1.Pages.GetPageByText(pageName), GlobalAppProperties.AppForms?.AppMainForm?.RibbonControl1.MergedPages.GetPageByText(pageName)))

                Me.m_StepByStepGuide.FlyoutLocation = GuideFlyoutLocation.left
                Me.m_StepByStepGuide.TargetElement = GlobalAppProperties.AppForms?.AppMainForm?.RibbonControl1.SelectedPage.Groups(1)
            Case 11 'Text Editor
                ' Selects the tools page but, like lesson 6, highlights the whole main ribbon.
                Dim pageName = Me.pageTools.Text


                GlobalAppProperties.AppForms?.AppMainForm?.RibbonControl1.SelectPage(If(GlobalAppProperties.AppForms?.AppMainForm?.RibbonControl1.Pages.GetPageByText(pageName), GlobalAppProperties.AppForms?.AppMainForm?.RibbonControl1.MergedPages.GetPageByText(pageName)))

                Me.m_StepByStepGuide.FlyoutLocation = GuideFlyoutLocation.left
                Me.m_StepByStepGuide.TargetElement = GlobalAppProperties.AppForms?.AppMainForm?.RibbonControl1

            Case 12
                ' Lessons 12 and 13 both target the report grid, one on the data view page and one
                ' on the query page, without rerunning the query.
                Dim pageName = Me.pageDataView.Text
                GlobalAppProperties.AppForms?.AppMainForm?.RibbonControl1.SelectPage(If(GlobalAppProperties.AppForms?.AppMainForm?.RibbonControl1.Pages.GetPageByText(pageName), GlobalAppProperties.AppForms?.AppMainForm?.RibbonControl1.MergedPages.GetPageByText(pageName)))

                Me.m_StepByStepGuide.FlyoutLocation = GuideFlyoutLocation.bottom
                Me.m_StepByStepGuide.TargetElement = Me.grdReport
            Case 13 'chart mode

                Dim pageName = Me.pageQuery.Text
                GlobalAppProperties.AppForms?.AppMainForm?.RibbonControl1.SelectPage(If(GlobalAppProperties.AppForms?.AppMainForm?.RibbonControl1.Pages.GetPageByText(pageName), GlobalAppProperties.AppForms?.AppMainForm?.RibbonControl1.MergedPages.GetPageByText(pageName)))

                Me.m_StepByStepGuide.FlyoutLocation = GuideFlyoutLocation.bottom
                Me.m_StepByStepGuide.TargetElement = Me.grdReport


            Case Else
                ' Any index outside 0 to 12 ends here. For example, index 13 becomes 14 and
                ' throws, and the exception goes back to the caller of SetLesson.
                Throw New ArgumentOutOfRangeException("No lesson at position " & index)
        End Select

    End Sub

    Private Sub TutorialFinished()
        ' Passed to the guide as a callback. It does nothing when either AppForms or AppMainForm
        ' is Nothing.
        GlobalAppProperties.AppForms?.AppMainForm?.OpenSamples()

    End Sub

#End Region


End Class
