Partial Class frmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    Friend WithEvents RepositoryItemHyperLinkEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemHyperLinkEdit
    Friend WithEvents lnkStaticBuyUpgrade As DevExpress.XtraBars.BarStaticItem
    Friend WithEvents grpActions As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents grpManage As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents grpHelp As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents grpOnTheWeb As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents grpWindows As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents pnlPreview As DevExpress.XtraBars.Docking.DockPanel
    Friend WithEvents ControlContainer2 As DevExpress.XtraBars.Docking.ControlContainer
    Friend WithEvents AccordionControlElement6 As DevExpress.XtraBars.Navigation.AccordionControlElement
    Friend WithEvents UcQueriesNavBar1 As ucQueriesNavBar
    Friend WithEvents imgColDataSources As DevExpress.Utils.ImageCollection
    Friend WithEvents btnAllQueries As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPageGroup2 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents RibbonPageGroup1 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents BarButtonItem38 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents galDataSourceType As DevExpress.XtraBars.Ribbon.GalleryDropDown
    Friend WithEvents grpTools As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents galPalleteSkins As DevExpress.XtraBars.RibbonGalleryBarItem
    Friend WithEvents RibbonPage3 As DevExpress.XtraBars.Ribbon.RibbonPage
End Class
