Partial Class frmMain
    Inherits DevComponents.DotNetBar.Office2007RibbonForm

    Friend WithEvents ButtonItem13 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents GalleryContainer2 As DevComponents.DotNetBar.GalleryContainer
    Friend WithEvents LabelItem2 As DevComponents.DotNetBar.LabelItem
    Friend WithEvents RibbonTabItemGroup1 As DevComponents.DotNetBar.RibbonTabItemGroup
    Friend WithEvents bSave As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents tPrint As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents bUndo As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents bRedo As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents mSaveAs As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ContextMenuBar1 As DevComponents.DotNetBar.ContextMenuBar
    Friend WithEvents bTabMenu As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents mPageAdd As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents mPageRemove As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents mPageRename As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents mPageCopy As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents bContext As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents cZoomSelection As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents cLockObject As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents cCut As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents cCopy As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents cCopy2 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents cPaste As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ButtonItem20 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents cDelete As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents cSaveAsTemplate As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents cSaveDefault As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents cSendToFront As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents cSendToBack As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents propsRibbon As DevComponents.DotNetBar.RibbonPanel
    Friend WithEvents propsRibbonTab As DevComponents.DotNetBar.RibbonTabItem
    Friend WithEvents LabelItem13 As DevComponents.DotNetBar.LabelItem
    Friend WithEvents ItemContainer24 As DevComponents.DotNetBar.ItemContainer
    Friend WithEvents insertRibbon As DevComponents.DotNetBar.RibbonPanel
    Friend WithEvents insertRibbonTab As DevComponents.DotNetBar.RibbonTabItem
    Public WithEvents CommandFont As DevComponents.DotNetBar.Command
    Friend WithEvents PropertiesCTL As ctlProperties
    Friend WithEvents item_283 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents item_284 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents item_285 As DevComponents.DotNetBar.ButtonItem
End Class
