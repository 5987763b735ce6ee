Imports DevExpress.XtraLayout
Imports DevExpress.XtraPivotGrid

Namespace PivotGridOlapBrowser
    ''' <summary>The pivot browser of frmPivotGrid: a pivot grid with its field list group and its chart group.</summary>
    Public Class BrowserPivot
        Inherits UserControl

        Public ReadOnly LayoutControl1 As New LayoutControl With {.Dock = DockStyle.Fill}
        Public ReadOnly grpFields As New LayoutControlGroup With {.Name = "grpFields", .Text = "Fields"}
        Public ReadOnly grpPivotChar As New LayoutControlGroup With {.Name = "grpPivotChar", .Text = "Chart"}
        Public ReadOnly pivotGrid As New PivotGridControl With {.Dock = DockStyle.Fill}
        Public ReadOnly PivotChartControl1 As New PivotChartControl With {.Dock = DockStyle.Bottom, .Height = 150}

        Public Sub New()
            LayoutControl1.Controls.Add(pivotGrid)
            LayoutControl1.Controls.Add(PivotChartControl1)
            Controls.Add(LayoutControl1)
        End Sub

        Public Property DataSource As Object
            Get
                Return pivotGrid.DataSource
            End Get
            Set(value As Object)
                pivotGrid.DataSource = value
            End Set
        End Property

        ''' <summary>Drops the fields laid out by the user and takes them again from the data source.</summary>
        Public Sub ClearLayout()
            pivotGrid.Fields.Clear()
            pivotGrid.RetrieveFields()
        End Sub

        Public Sub CopyToClipboard()
            pivotGrid.Cells.CopySelectionToClipboard()
        End Sub
    End Class

    ''' <summary>The chart under the pivot grid; it can be saved as an image or copied.</summary>
    Public Class PivotChartControl
        Inherits UserControl

        Private Function ToImage() As Bitmap
            Dim bmp As New Bitmap(Math.Max(1, Width), Math.Max(1, Height))
            DrawToBitmap(bmp, New Rectangle(Point.Empty, bmp.Size))
            Return bmp
        End Function

        ''' <summary>Saves the chart as PNG; an empty name asks for one.</summary>
        Public Sub SaveChart(fileName As String)
            If String.IsNullOrEmpty(fileName) Then fileName = ServiceProviders.Instance.GetProvider(Of AlreLor.Services.UI.ICommonDialogsService)().ShowSaveFile("chart.png", "PNG image (*.png)|*.png", Nothing, 0)
            If String.IsNullOrEmpty(fileName) Then Return
            Using bmp = ToImage()
                bmp.Save(fileName, Imaging.ImageFormat.Png)
            End Using
        End Sub

        Public Sub CopyChartToClipboard()
            Clipboard.SetImage(ToImage())
        End Sub
    End Class
End Namespace
