Imports DevExpress.XtraGrid.Columns
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraLayout
Imports DevExpress.XtraEditors.Controls
Imports System.ComponentModel
Imports System.Threading
Imports log4net
Imports System.Text.RegularExpressions
Imports AlreLor.ApplicationBuildingBlocksVB
Imports Google.Apis.Bigquery.v2
Imports AlreLor.PortableLogParserCommon
Imports AlreLor.WinForms
Imports Google.Apis.Bigquery.v2.Data
Imports System.Data.SqlClient
Imports Microsoft.SqlServer.Types
Imports DevExpress.XtraCharts

Partial Public Class frmLogReportCommand
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    ''' <summary>
    ''' Sets up a report form: the constructor resets its fields to empty or starting values before
    ''' InitializeComponent builds the controls, and Dispose frees the designer's component
    ''' container before the base form cleans up. This counter is Shared, so every open form reads
    ''' and changes the same value.
    ''' </summary>
    Private Shared m_RunningQueries As Integer = 0
    ''' <summary>
    ''' The pattern is lazy and Singleline, so each &lt;% ... %&gt; block matches on its own even
    ''' across line breaks; for "a&lt;%x%&gt;b&lt;%y%&gt;" it yields VbCode "x" and then "y".
    ''' </summary>
    Public Shared m_regexVbScript As New Regex("<%(?<VbCode>.*?)%>", RegexOptions.Compiled Or RegexOptions.Singleline Or RegexOptions.CultureInvariant)

    Public Sub New()
        m_Query = Nothing
        m_SettingCheckMenuState = False
        m_PivotGrid = Nothing
        m_TreeMap = Nothing
        m_pnlDescription = Nothing
        m_Results = Nothing
        FileName = ""
        m_AutoRunCounter = 1
        _startTime = DateTime.Now
        m_RunQueryParameters = Nothing
        chrtprnt = Nothing
        m_StepByStepGuide = Nothing
        InitializeComponent()
    End Sub

    Private Property fname As Object

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then
            ' components can still be Nothing when the form holds no designer components, so the
            ' check avoids calling Dispose on Nothing.
            If components IsNot Nothing Then components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
