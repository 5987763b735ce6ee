<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BaseWizardForm
  Inherits DevExpress.XtraEditors.XtraForm

  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing AndAlso components IsNot Nothing Then
      components.Dispose()
    End If
    MyBase.Dispose(disposing)
  End Sub

  Private components As System.ComponentModel.IContainer = Nothing
  Private imageList1 As DevExpress.Utils.ImageCollection
  Friend WithEvents DocumentManager1 As DevExpress.XtraBars.Docking2010.DocumentManager
  Friend WithEvents WindowsUIView1 As DevExpress.XtraBars.Docking2010.Views.WindowsUI.WindowsUIView
  Friend WithEvents PageGroup1 As DevExpress.XtraBars.Docking2010.Views.WindowsUI.PageGroup
  Friend WithEvents Flyout1 As DevExpress.XtraBars.Docking2010.Views.WindowsUI.Flyout

#Disable Warning BC40000 ' Type or member is obsolete
  Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BaseWizardForm))
    Me.imageList1 = New DevExpress.Utils.ImageCollection(Me.components)
    Me.DocumentManager1 = New DevExpress.XtraBars.Docking2010.DocumentManager(Me.components)
    Me.WindowsUIView1 = New DevExpress.XtraBars.Docking2010.Views.WindowsUI.WindowsUIView(Me.components)
    Me.PageGroup1 = New DevExpress.XtraBars.Docking2010.Views.WindowsUI.PageGroup(Me.components)
    Me.Flyout1 = New DevExpress.XtraBars.Docking2010.Views.WindowsUI.Flyout(Me.components)
    CType(Me.imageList1, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.DocumentManager1, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.WindowsUIView1, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.PageGroup1, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Flyout1, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'imageList1
    '
    Me.imageList1.ImageSize = New System.Drawing.Size(32, 32)
    Me.imageList1.ImageStream = CType(resources.GetObject("imageList1.ImageStream"), DevExpress.Utils.ImageCollectionStreamer)
    Me.imageList1.InsertGalleryImage("backward_32x32.png", "grayscaleimages/navigation/backward_32x32.png", DevExpress.Images.ImageResourceCache.Default.GetImage("grayscaleimages/navigation/backward_32x32.png"), 0)
    Me.imageList1.Images.SetKeyName(0, "backward_32x32.png")
    Me.imageList1.InsertGalleryImage("forward_32x32.png", "grayscaleimages/navigation/forward_32x32.png", DevExpress.Images.ImageResourceCache.Default.GetImage("grayscaleimages/navigation/forward_32x32.png"), 1)
    Me.imageList1.Images.SetKeyName(1, "forward_32x32.png")
    Me.imageList1.InsertGalleryImage("cancel_32x32.png", "grayscaleimages/actions/cancel_32x32.png", DevExpress.Images.ImageResourceCache.Default.GetImage("grayscaleimages/actions/cancel_32x32.png"), 2)
    Me.imageList1.Images.SetKeyName(2, "cancel_32x32.png")
    '
    'DocumentManager1
    '
    Me.DocumentManager1.ContainerControl = Me
    Me.DocumentManager1.ShowThumbnailsInTaskBar = DevExpress.Utils.DefaultBoolean.False
    Me.DocumentManager1.View = Me.WindowsUIView1
    Me.DocumentManager1.ViewCollection.AddRange(New DevExpress.XtraBars.Docking2010.Views.BaseView() {Me.WindowsUIView1})
    '
    'WindowsUIView1
    '
    Me.WindowsUIView1.AddTileWhenCreatingDocument = DevExpress.Utils.DefaultBoolean.False
    Me.WindowsUIView1.Caption = "Wizard"
    Me.WindowsUIView1.ContentContainers.AddRange(New DevExpress.XtraBars.Docking2010.Views.WindowsUI.IContentContainer() {Me.PageGroup1, Me.Flyout1})
    Me.WindowsUIView1.UseSplashScreen = DevExpress.Utils.DefaultBoolean.False
    '
    'PageGroup1
    '
    Me.PageGroup1.Name = "PageGroup1"
    Me.PageGroup1.Properties.ShowPageHeaders = DevExpress.Utils.DefaultBoolean.False
    Me.PageGroup1.Properties.SwitchDocumentAnimationMode = DevExpress.XtraBars.Docking2010.Customization.TransitionAnimation.HorizontalSlide
    '
    'Flyout1
    '
    Me.Flyout1.FlyoutButtons = System.Windows.Forms.MessageBoxButtons.YesNo
    Me.Flyout1.Name = "Flyout1"
    '
    'BaseWizardForm
    '
    Me.ClientSize = New System.Drawing.Size(792, 543)
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.Name = "BaseWizardForm"
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
    Me.Text = "Wizard"
    CType(Me.imageList1, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.DocumentManager1, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.WindowsUIView1, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.PageGroup1, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Flyout1, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)

  End Sub
#Enable Warning BC40000 ' Type or member is obsolete

End Class
