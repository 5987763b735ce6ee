' Declares the fields of a DevExpress ribbon form: the ribbon pages, groups and bar items, a
' status bar, a grid, a chart, a dashboard viewer, a layout control, a timer and a background
' worker, plus private state fields of application-defined types. The control fields are Friend
' WithEvents, so event handlers can attach to them through Handles clauses. The fields under Local
' Variables start as Nothing, zero or False until something assigns them.
Imports System.Deployment.Application
Imports System.IO
Imports DevExpress.Data.Linq.Helpers
Imports DevExpress.Utils
Imports DevExpress.Utils.Frames
Imports DevExpress.Utils.Serializing.Helpers
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Docking
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraLayout
Imports DevExpress.XtraRichEdit
Imports DevExpress.XtraRichEdit.API.Native
Imports AlreLor
Imports AlreLor.ApplicationBuildingBlocksVB
Imports AlreLor.LogParserLizard.DataLayer
Imports AlreLor.LplTextEditor
Imports AlreLor.WinForms
Imports LplInputFormats
Imports System.Threading
Imports DevExpress.DataAccess.Native
Imports DevExpress.XtraCharts
Imports AlreLor.LogParserLizard.DataLayer.Generated
Imports Path = System.IO.Path
Partial Public Class frmLogReportCommand
  Inherits DevExpress.XtraBars.Ribbon.RibbonForm

  Private components As System.ComponentModel.IContainer

  ''' <summary>
  ''' Friend WithEvents lets any method in the class with a Handles clause naming one of these
  ''' fields receive that object's events. Assigning a new object to such a field moves those
  ''' handlers from the old object to the new one, and while a field is Nothing none of its handlers
  ''' can run.
  ''' </summary>
  Friend WithEvents RepositoryItemGridLookUpEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemGridLookUpEdit
  Friend WithEvents RepositoryItemGridLookUpEdit1View As DevExpress.XtraGrid.Views.Grid.GridView
  Friend WithEvents RepositoryItemSearchLookUpEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemSearchLookUpEdit
  Friend WithEvents RepositoryItemSearchLookUpEdit1View As DevExpress.XtraGrid.Views.Grid.GridView
  Friend WithEvents btnQueryType As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents BarButtonItem6 As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents BackstageViewItemSeparator1 As DevExpress.XtraBars.Ribbon.BackstageViewItemSeparator
  Friend WithEvents BackstageViewTabItem3 As DevExpress.XtraBars.Ribbon.BackstageViewTabItem
  Friend WithEvents BackstageViewItemSeparator2 As DevExpress.XtraBars.Ribbon.BackstageViewItemSeparator
  Friend WithEvents BackstageViewTabItem4 As DevExpress.XtraBars.Ribbon.BackstageViewTabItem
  ''' <summary>
  ''' A BackgroundWorker raises DoWork on a thread-pool thread, so code run there must not touch the
  ''' controls declared here directly. ProgressChanged and RunWorkerCompleted are raised back on the
  ''' UI thread when RunWorkerAsync is called from a thread that has a Windows Forms synchronization
  ''' context.
  ''' </summary>
  Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
  Friend WithEvents StatusBar As DevExpress.XtraBars.Ribbon.RibbonStatusBar
  Friend WithEvents lblStatusBarText As DevExpress.XtraBars.BarStaticItem
  Friend WithEvents btnStop As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents lblDataSourceType As DevExpress.XtraBars.BarStaticItem
  Friend WithEvents activityIndicator As DevExpress.XtraEditors.Repository.RepositoryItemMarqueeProgressBar

  Friend WithEvents chkCompressNullValues As DevExpress.XtraBars.BarCheckItem
  Friend WithEvents grdReport As AlreLor.WinForms.ucDatasetGridView
  Friend WithEvents RibbonControl1 As DevExpress.XtraBars.Ribbon.RibbonControl
  Friend WithEvents btnQueryOutputType As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents chrtResultsChart As DevExpress.XtraCharts.ChartControl
  Friend WithEvents chkGridVisible As DevExpress.XtraBars.BarCheckItem
  Friend WithEvents chkChartVisible As DevExpress.XtraBars.BarCheckItem
  Friend WithEvents chkPivotGridVisible As DevExpress.XtraBars.BarCheckItem
  Friend WithEvents chkPivotChartVisible As DevExpress.XtraBars.BarCheckItem
  Friend WithEvents chkGroupedView As DevExpress.XtraBars.BarCheckItem
  Friend WithEvents BarCheckItem1 As DevExpress.XtraBars.BarCheckItem
  Friend WithEvents BarCheckItem2 As DevExpress.XtraBars.BarCheckItem
  Friend WithEvents btnOutputProperties As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents btnOutputChooseFile As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents lstLayouts As DevExpress.XtraBars.BarListItem
  Friend WithEvents item3 As DevExpress.XtraLayout.LayoutControlGroup
  Friend WithEvents item4 As DevExpress.XtraLayout.LayoutControlGroup
  Friend WithEvents laytTabGroupGrid As DevExpress.XtraLayout.LayoutControlGroup
  Friend WithEvents chkEditorVisible As DevExpress.XtraBars.BarCheckItem
  Friend WithEvents ToolTipController1 As DevExpress.Utils.ToolTipController
  Friend WithEvents btnInputProperties As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents chkDashboardVisible As DevExpress.XtraBars.BarCheckItem
  ''' <summary>
  ''' This type name is unqualified and resolves through the Imports above, unlike most controls
  ''' here, which spell out their full namespaces.
  ''' </summary>
  Friend WithEvents ucDashboardViewerEx As DashboardViewerEx
  Friend WithEvents PopupMenu1 As DevExpress.XtraBars.PopupMenu
  ''' <summary>
  ''' A Windows Forms Timer raises Tick on the UI thread through the message loop, so its handler
  ''' may update controls directly, but a long-running handler keeps the form from responding until
  ''' it returns.
  ''' </summary>
  Friend WithEvents tmrAutoRun As System.Windows.Forms.Timer
  Friend WithEvents PopupMenu2 As DevExpress.XtraBars.PopupMenu
  Friend WithEvents pageQuery As DevExpress.XtraBars.Ribbon.RibbonPage
  Friend WithEvents WorkspaceManager1 As DevExpress.Utils.WorkspaceManager
  Friend WithEvents laytTabGroupChart As DevExpress.XtraLayout.LayoutControlGroup
  Friend WithEvents LayoutControl1 As DevExpress.XtraLayout.LayoutControl
  Friend WithEvents Root As DevExpress.XtraLayout.LayoutControlGroup
  Friend WithEvents grpOutputProperites As DevExpress.XtraBars.Ribbon.RibbonPageGroup
  Friend WithEvents btnRunQuery As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents pageTools As DevExpress.XtraBars.Ribbon.RibbonPage
  Friend WithEvents btnRunWithParameters As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents btnCopyCommandToClipboard As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents btnChartWizard As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents BarButtonItem45 As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents grpRunQuery As DevExpress.XtraBars.Ribbon.RibbonPageGroup
  Friend WithEvents grpQueryProperties As DevExpress.XtraBars.Ribbon.RibbonPageGroup
  Friend WithEvents grpLayout As DevExpress.XtraBars.Ribbon.RibbonPageGroup

#Region "Local Variables"
  Private m_Query As LplQuries
  Private m_SettingCheckMenuState As Boolean 'need this to prevent a stack overflow loop trying to set the checked state of things acts as a semaphore
  Private m_PivotGrid As frmPivotGrid
  Private m_TreeMap As frmTreeMapView
  Private m_pnlDescription As NotePanel8_1
  ''' <summary>
  ''' This field is Protected rather than Private like its neighbours, so a form derived from this
  ''' class can read or replace the result object directly.
  ''' </summary>
  Protected m_Results As LplExecutionResults
  ''' <summary>
  ''' Being Friend, this counter can be read or changed by other code in the same assembly; as an
  ''' Integer field it starts at 0 and is limited to the Int32 range.
  ''' </summary>
  Friend m_AutoRunCounter As Integer
  ''' <summary>
  ''' Until assigned, this holds DateTime.MinValue, the default value for a DateTime field.
  ''' </summary>
  Private _startTime As DateTime
  Private m_RunQueryParameters As RunQueryParameters
  ''' <summary>
  ''' Declared without WithEvents, so no Handles clause can bind to this object's events; it is
  ''' Nothing until an instance is created and assigned.
  ''' </summary>
  Private chrtprnt As DevExpress.XtraCharts.Printing.ChartPrinter
  Private m_StepByStepGuide As StepByStepGuide
#End Region

End Class
