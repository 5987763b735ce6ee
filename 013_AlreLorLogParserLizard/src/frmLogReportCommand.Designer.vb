Partial Class frmLogReportCommand
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    Friend WithEvents grpChartAndDashboard As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents grpInteractiveAnalysis As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents grpReportDesigner As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents grpPreviewReports As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents pageExport As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents pageDataView As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents pageReportAndAnalysis As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents grpTools As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents LayoutControlGroup12 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlGroup13 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents PopupMenu3 As DevExpress.XtraBars.PopupMenu
    Friend WithEvents SvgImageCollection1 As DevExpress.Utils.SvgImageCollection
    Friend WithEvents LayoutControlGroup6 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlGroup7 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents tabDashboard As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlGroup14 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlGroup15 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlGroup4 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlGroup5 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents galQueryTypes As DevExpress.XtraBars.Ribbon.GalleryDropDown
    Friend WithEvents galLogparserOutputTypes As DevExpress.XtraBars.Ribbon.GalleryDropDown
    Friend WithEvents item2 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlItem2 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents item1 As DevExpress.XtraLayout.SplitterItem
    Friend WithEvents LayoutControlGroup8 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents item6 As DevExpress.XtraLayout.TabbedControlGroup
    Friend WithEvents LayoutControlGroup3 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlItem4 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlGroup2 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlItem3 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlGroup1 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlItem5 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents btnTreeMap As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnSaveQuery As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents txtCommand As AlreLor.LplTextEditor.SyntaxEditor.ucLplTextEditor
End Class
