Imports DevExpress.DashboardWin
Imports DevExpress.DashboardCommon

Partial Class DashboardViewerEx
    Inherits DevExpress.DashboardWin.DashboardViewer

    Friend WithEvents Root As DevExpress.DashboardWin.Native.DashboardLayoutControlGroup

    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DashboardViewerEx))
        Me.Root = New DevExpress.DashboardWin.Native.DashboardLayoutControlGroup()
        Me.DashboardLayoutControlGroup1 = New DevExpress.DashboardWin.Native.DashboardLayoutControlGroup()
        CType(Me.Root, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DashboardLayoutControlGroup1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Root
        '
        Me.Root.AllowDropGroup = True
        Me.Root.AllowHtmlStringInCaption = True
        Me.Root.AppearanceItemCaption.Options.UseTextOptions = True
        Me.Root.AppearanceItemCaption.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.Root.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[True]
        Me.Root.GroupBordersVisible = False
        Me.Root.ItemDesigner = Nothing
        Me.Root.ItemViewer = Nothing
        Me.Root.Name = "Root"
        Me.Root.OptionsCustomization.AllowDrag = DevExpress.XtraLayout.ItemDragDropMode.Disable
        Me.Root.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.Root.Size = New System.Drawing.Size(150, 74)
        Me.Root.Text = "<b><color=32,31,53></color></b>"
        Me.Root.Type = Nothing
        '
        'DashboardLayoutControlGroup1
        '
        Me.DashboardLayoutControlGroup1.AllowDropGroup = True
        Me.DashboardLayoutControlGroup1.AllowHtmlStringInCaption = True
        Me.DashboardLayoutControlGroup1.AppearanceItemCaption.Options.UseTextOptions = True
        Me.DashboardLayoutControlGroup1.AppearanceItemCaption.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.DashboardLayoutControlGroup1.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[True]
        Me.DashboardLayoutControlGroup1.GroupBordersVisible = False
        Me.DashboardLayoutControlGroup1.ItemDesigner = Nothing
        Me.DashboardLayoutControlGroup1.ItemViewer = Nothing
        Me.DashboardLayoutControlGroup1.Name = "DashboardLayoutControlGroup1"
        Me.DashboardLayoutControlGroup1.OptionsCustomization.AllowDrag = DevExpress.XtraLayout.ItemDragDropMode.Disable
        Me.DashboardLayoutControlGroup1.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.DashboardLayoutControlGroup1.Size = New System.Drawing.Size(150, 74)
        Me.DashboardLayoutControlGroup1.Text = "<b><color=32,31,53></color></b>"
        Me.DashboardLayoutControlGroup1.Type = Nothing
        '
        'DashboardViewerEx
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.Name = "DashboardViewerEx"
        CType(Me.Root, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DashboardLayoutControlGroup1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents DashboardLayoutControlGroup1 As DevExpress.DashboardWin.Native.DashboardLayoutControlGroup
End Class
