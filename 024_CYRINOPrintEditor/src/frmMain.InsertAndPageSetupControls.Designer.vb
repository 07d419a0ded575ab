Partial Class frmMain
    Inherits DevComponents.DotNetBar.Office2007RibbonForm

    Friend WithEvents cPageAddBlank As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ButtonItem28 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ButtonItem27 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ButtonItem26 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents btnStats2 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ButtonItem29 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents btnTitleBlock As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents btnProducts As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents cmColumnHide As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents cmColumnInsert As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents cmColumnDel As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents cmRowsExpand As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents cmRowsCollapse As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents tvIllLayers As System.Windows.Forms.TreeView
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents LabelItem3 As DevComponents.DotNetBar.LabelItem
    Friend WithEvents btnToolsImages As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents btnToolsNotes As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents btnToolsPDF As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents btnToolShapes As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents btnToolTableContainer As DevComponents.DotNetBar.ControlContainerItem
    Friend WithEvents galViews As DevComponents.DotNetBar.GalleryContainer
    Friend WithEvents ButtonItem18 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ButtonItem19 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ButtonItem21 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ButtonItem16 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents pnlPrint As System.Windows.Forms.Panel
    Friend WithEvents lblHeight As System.Windows.Forms.Label
    Friend WithEvents txtBottom As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtRight As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtTop As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtLeft As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents radLandScape As System.Windows.Forms.RadioButton
    Friend WithEvents radPortrait As System.Windows.Forms.RadioButton
    Friend WithEvents ItemContainer18 As DevComponents.DotNetBar.ItemContainer
    Friend WithEvents LabelItem7 As DevComponents.DotNetBar.LabelItem
    Friend WithEvents LabelItem4 As DevComponents.DotNetBar.LabelItem
    Friend WithEvents chkCustomPaper As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmbPrintersSelect As System.Windows.Forms.ComboBox
    Friend WithEvents txtPaperName As System.Windows.Forms.TextBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents txtPrintHeight As System.Windows.Forms.TextBox
    Friend WithEvents txtPrintWidth As System.Windows.Forms.TextBox

    Friend WithEvents pagesPanel As System.Windows.Forms.Panel
    Friend WithEvents btnZoomAll As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents btnZoomWindow2 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ProgressBar1 As DevComponents.DotNetBar.ProgressBarItem
End Class
