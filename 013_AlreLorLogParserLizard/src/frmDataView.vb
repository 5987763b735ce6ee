' Pushes one data set to a grid, a chart and a dashboard viewer at once, and wraps it as execution
' results for the inherited form.
Imports AlreLor.PortableLogParserCommon
Public Class frmDataView
    Inherits frmLogReportCommand

    Public WriteOnly Property DataSource As Object
        Set(ByVal value As Object)
            grdReport.DataSource = value
            chrtResultsChart.DataSource = value
            ucDashboardViewerEx.SetDataSet(value)
            ' Each assignment replaces m_Results with a new wrapper around the value.
            Dim results As New LplExecutionResults()
            results.Data = value
            m_Results = results
        End Set
    End Property

    Private Sub frmDataView_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        IsGridVisible = True
    End Sub

    Public Sub DataBind()
    End Sub

End Class
