' Holds the main ribbon window's fields, construction and disposal. The fields cover the docking
' panels, ribbon items, tabbed document manager, property grid, output window and preview view,
' plus form-level state for a query set, a wait-form flag, font sizes, a logger and a guide. The
' constructor's one call must run before any WithEvents control is used, and Dispose releases the
' components container before the ribbon form's own cleanup.
Imports System.ComponentModel
Imports DevExpress.XtraEditors.Controls
Imports AlreLor.ApplicationBuildingBlocks
Imports AlreLor.ApplicationBuildingBlocks.Win
Imports AlreLor.LogParserLizard.DataLayer.DataAccess
Imports AlreLor.PortableLogParserCommon
Imports AlreLor.Services
Imports AlreLor.WinForms

Partial Public Class frmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    ''' <summary>
    ''' Dispose releases the components held here; the field can remain Nothing, hence the null
    ''' check there.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets Handles clauses bind to these controls, and assigning a new instance moves
    ''' those handlers to it.
    ''' </summary>
    Friend WithEvents DockManager1 As DevExpress.XtraBars.Docking.DockManager
    Friend WithEvents pnlProperties As DevExpress.XtraBars.Docking.DockPanel
    Friend WithEvents DockPanel1_Container As DevExpress.XtraBars.Docking.ControlContainer
    Friend WithEvents grdProperties As WinForms.ucPropertyGrid
    Friend WithEvents pnlQueries As DevExpress.XtraBars.Docking.DockPanel
    Friend WithEvents DockPanel2_Container As DevExpress.XtraBars.Docking.ControlContainer
    Friend WithEvents ApplicationMenu1 As DevExpress.XtraBars.Ribbon.ApplicationMenu
    Friend WithEvents lblStatusBarText As DevExpress.XtraBars.BarStaticItem
    Friend WithEvents RibbonStatusBar1 As DevExpress.XtraBars.Ribbon.RibbonStatusBar
    Friend WithEvents DocumentManager1 As DevExpress.XtraBars.Docking2010.DocumentManager
    Friend WithEvents TabbedView1 As DevExpress.XtraBars.Docking2010.Views.Tabbed.TabbedView
    Friend WithEvents pnlOutputWindow As DevExpress.XtraBars.Docking.DockPanel
    Friend WithEvents ControlContainer1 As DevExpress.XtraBars.Docking.ControlContainer
    Private WithEvents m_Output As WinForms.ucOutputWindow
    Friend WithEvents grpRegistration As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Private WithEvents btnTest As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItem26 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItem28 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItem29 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnNew As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonControl1 As DevExpress.XtraBars.Ribbon.RibbonControl
    Friend WithEvents galMenuSkins As DevExpress.XtraBars.RibbonGalleryBarItem
    Friend WithEvents btnShowHideOutputWindow As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnBuyNow As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPageGroup7 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents BarButtonItem22 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents DefaultBarAndDockingController1 As DevExpress.XtraBars.DefaultBarAndDockingController
    Friend WithEvents BarButtonItem34 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents ucRowPreview As WinForms.ucPreviewView

    ''' <summary>
    ''' Stays Nothing until code assigns it.
    ''' </summary>
    Dim m_QueriesSet As DataLayer.QueriesSet
    ''' <summary>
    ''' Starts as True.
    ''' </summary>
    Dim m_EnableWaitForm As Boolean = True
    ''' <summary>
    ''' Shared, so all frmMain instances use one collection, and its WithEvents handlers are shared
    ''' too; it starts as Nothing.
    ''' </summary>
    Private Shared WithEvents m_imgListQueryTypes As DevExpress.Utils.ImageCollection = Nothing
    ''' <summary>
    ''' Both are 0 until code stores values in them.
    ''' </summary>
    Private m_DefaultFontSize, m_DefaultMenuFontSize As Single
    ''' <summary>
    ''' Starts as Nothing, so code must check it before logging.
    ''' </summary>
    Private m_OutputLoggerService As ILogger = Nothing
    Private m_StepByStepGuide As StepByStepGuide = Nothing

    Public Sub New()
        InitializeComponent()
    End Sub

    'RibbonForm overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Components are released only when disposing is True.
        If disposing Then
            If (components IsNot Nothing) Then
                components.Dispose()
            End If
        End If
        ' Always runs, including when components is Nothing.
        MyBase.Dispose(disposing)
    End Sub

End Class
