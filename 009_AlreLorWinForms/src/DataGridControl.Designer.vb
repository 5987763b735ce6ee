<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class DataGridControl
    Inherits DevExpress.XtraEditors.XtraUserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DataGridControl))
        Me.GridControl = New DevExpress.XtraGrid.GridControl()
        Me.GridView = New GridViewEx()
        Me.imageList2 = New System.Windows.Forms.ImageList(Me.components)
        CType(Me.GridControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GridControl
        '
        Me.GridControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl.EmbeddedNavigator.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.GridControl.Location = New System.Drawing.Point(0, 0)
        Me.GridControl.MainView = Me.GridView
        Me.GridControl.Margin = New System.Windows.Forms.Padding(0)
        Me.GridControl.Name = "GridControl"
        Me.GridControl.Size = New System.Drawing.Size(682, 529)
        Me.GridControl.TabIndex = 0
        Me.GridControl.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView})
        '
        'GridView
        '
        Me.GridView.DetailHeight = 431
        Me.GridView.GridControl = Me.GridControl
        Me.GridView.Name = "GridView"
        Me.GridView.OptionsLayout.Columns.StoreAppearance = True
        Me.GridView.OptionsLayout.StoreAppearance = True
        Me.GridView.OptionsLayout.StoreFormatRules = True
        Me.GridView.ViewCaption = "Data Grid"
        '
        'imageList2
        '
        Me.imageList2.ImageStream = CType(resources.GetObject("imageList2.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imageList2.TransparentColor = System.Drawing.Color.Magenta
        Me.imageList2.Images.SetKeyName(0, "")
        Me.imageList2.Images.SetKeyName(1, "")
        Me.imageList2.Images.SetKeyName(2, "")
        Me.imageList2.Images.SetKeyName(3, "Technology_16x16.png")
        Me.imageList2.Images.SetKeyName(4, "CustomizeGrid_16x16.png")
        Me.imageList2.Images.SetKeyName(5, "AlignVerticalCenter_16x16.png")
        Me.imageList2.Images.SetKeyName(6, "GroupFooter_16x16.png")
        Me.imageList2.Images.SetKeyName(7, "IDE_16x16.png")
        '
        'DataGridControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.GridControl)
        Me.Margin = New System.Windows.Forms.Padding(0)
        Me.Name = "DataGridControl"
        Me.Size = New System.Drawing.Size(682, 529)
        CType(Me.GridControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents GridControl As DevExpress.XtraGrid.GridControl
    Public WithEvents GridView As DevExpress.XtraGrid.Views.Grid.GridView
    Private WithEvents imageList2 As System.Windows.Forms.ImageList
End Class
