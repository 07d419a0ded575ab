' Declares the state and child controls of the application's main window, a DotNetBar Office 2007
' ribbon form marked as designer-generated, together with two Win32 window helpers. A shared
' LockWindowUpdate wrapper forwards to modMain so painting can be suspended without a form
' instance. A private SetWindowPos declaration and its HWND and SWP constants let the form change
' a window's z-order, position or visibility. The rest are fields: folder and file paths, project
' objects, dirty and startup flags, page counters, and the ribbon, dock, backstage, print and
' export controls. Apart from the two helpers the file holds only declarations, so it imposes no
' order of calls itself.
Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.Controls


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmMain
    Inherits DevComponents.DotNetBar.Office2007RibbonForm

    ''' <summary>
    ''' Shared, so this can be called as frmMain.LockWindowUpdate without an instance; it hands on
    ''' to modMain.LockWindowUpdate (user32 on Windows only). Win32 stops painting the given window until it is called again with a
    ''' zero handle. Only one window can be locked at a time, so the lock should be released before
    ''' another window is locked.
    ''' </summary>
    Public Shared Function LockWindowUpdate(hwndLock As Long) As Long
        ' Nothing is checked or converted here, so a zero argument reaches modMain unchanged and,
        ' as the summary says, releases the lock.
        Return modMain.LockWindowUpdate(hwndLock)
    End Function


    ''' <summary>
    ''' Declared as a Sub, so the Win32 BOOL result is dropped and a failed call goes unnoticed.
    ''' hWndInsertAfter is an IntPtr while the HWND constants below are Integers, so a caller must
    ''' wrap them, for example New IntPtr(HWND_TOPMOST). With SWP_NOSIZE and SWP_NOMOVE set, the X,
    ''' Y, cx and cy values are ignored, so zeros can be passed.
    ''' </summary>
    Private Declare Sub SetWindowPos Lib "User32" (
       ByVal hWnd As IntPtr,
       ByVal hWndInsertAfter As IntPtr,
       ByVal X As Integer,
       ByVal Y As Integer,
       ByVal cx As Integer,
       ByVal cy As Integer,
       ByVal wFlags As Integer)


    Public GraphicLibrary As clsGraphicLibrary

    Public m_AppModes As AppModes

    ''' <summary>
    ''' WithEvents means any Handles clause for Bar is hooked to whatever object is currently
    ''' assigned; assigning a new Bar unhooks the old one, and while it is Nothing no handler fires.
    ''' </summary>
    Public WithEvents Bar As DevComponents.DotNetBar.Bar


    ''' <summary>
    ''' One declaration with a single trailing As Boolean makes all three names Boolean, and each
    ''' starts False until set.
    ''' </summary>
    Private _isDirty,
            _isDirtyPrintPreview,
            _isDirtyExportPreview As Boolean

    Public isStartingUp As Boolean
    ''' <summary>
    ''' These String fields start as Nothing, not empty, so code that reads a path before it is
    ''' assigned must allow for Nothing.
    ''' </summary>
    Public ProjectXMLFile As String
    Public ResFolder As String
    Public ResFolder_Short As String
    Public DocumentFolder As String
    ''' <summary>
    ''' An Integer field, so it reads 0 until something assigns it.
    ''' </summary>
    Public intDocumentCompatability As Integer
    Public AppName As String
    Public AppTitle As String
    Public VisualVersion As String
    Public m_ProjectDirectory As String
    Public CommonDataDirectory As String
    Public CommonRootDataDir As String
    Public DefDir As String
    Public TableDir As String
    Public UserTitleBlocksDir As String
    Public UserNotesDir As String
    Public UserDefDir As String
    Public UserObjectsDir As String
    Public UserPagesDir As String
    Public GeometryFile As String
    Public InitialBrowseDir As String
    Public PageForm As frmLayout
    Public ProjectProps As ProjectProperties
    Public ProjectResources As CYRINO.VisualObjects.IllustrationGraphicResources
    Public ToolBars As clsToolBarUtility
    Public ToolBox As clsToolBox
    Public Settings As clsSettings
    Public Logging As CYRINO.CHelpers.Logging


    ''' <summary>
    ''' Dim at class level gives Private access, the same as the Private fields below.
    ''' </summary>
    Dim m_DebugMode As Boolean
    Dim windowInitialized As Boolean
    Dim promptToSave As Boolean

    Public ExportBackStageClass As clsBackStage_Export
    Public PrintBackStageClass As clsBackStage_Print


    'private vars
    Private PrinterPaper As udtPageSize
    Private PageCount2 As Integer
    Private PageCount As Integer
    Private IsFirst As Boolean
    Private cPage As Integer
    Private _IsFirstPrint As Boolean
    Private m_Updating As Boolean
    Private m_Reloading As Boolean
    Private bIgnoreZoomHandle As Boolean
    Private lstRibbon As Integer

    ''' <summary>
    ''' HWND_TOPMOST (-1) and HWND_NOTOPMOST (-2) are the Win32 insert-after values for
    ''' SetWindowPos. The first places a window above all non-topmost windows; the second moves it
    ''' back behind them.
    ''' </summary>
    Private Const HWND_TOPMOST As Integer = -1
    Private Const HWND_NOTOPMOST As Integer = -2
    ''' <summary>
    ''' The SWP values are single bits meant to be combined with Or. For example, SWP_NOSIZE Or
    ''' SWP_NOMOVE Or SWP_NOACTIVATE is &amp;H1 + &amp;H2 + &amp;H10 = &amp;H13, which changes only
    ''' the z-order and does not take focus.
    ''' </summary>
    Private Const SWP_NOSIZE As Integer = &H1
    Private Const SWP_NOMOVE As Integer = &H2
    Private Const SWP_NOACTIVATE As Integer = &H10
    ''' <summary>
    ''' SWP_SHOWWINDOW (&amp;H40) also shows the window as part of the same call.
    ''' </summary>
    Private Const SWP_SHOWWINDOW As Integer = &H40

    Private m_ColorSelected As Boolean

    ''' <summary>
    ''' Holds one value of the DotNetBar eOffice2007ColorScheme enumeration; until assigned it holds
    ''' that enumeration's zero value.
    ''' </summary>
    Private m_BaseColorScheme As DevComponents.DotNetBar.Rendering.eOffice2007ColorScheme

    Private lastDebug As String
    Public lastCMD As String

    Public isGeoChanged As Boolean
    Public clearCount As Integer

    Private isVisualBusy As Boolean
    Private OpenCount As Integer
    Private brandString As String
    Private productPrompt As String

    Private _firstLoad As Boolean

    Public stageIsActive As Boolean
    Private isFirstExpand As Boolean

    ''' <summary>
    ''' Components the designer adds to this container are disposed together when the container is
    ''' disposed, so it must stay referenced for the form's lifetime.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' The controls from here on are all WithEvents, so their Handles clauses bind automatically.
    ''' Their Friend, Private or Public access decides whether code outside the form can reach them.
    ''' </summary>
    Friend WithEvents ribbonControl1 As DevComponents.DotNetBar.RibbonControl
    Private WithEvents layoutRibbon As DevComponents.DotNetBar.RibbonPanel
    Friend WithEvents pageRibbonTab As DevComponents.DotNetBar.RibbonTabItem
    Friend WithEvents ButtonFile As DevComponents.DotNetBar.Office2007StartButton
    Private WithEvents AppCommandTheme As DevComponents.DotNetBar.Command
    Private WithEvents buttonChangeStyle As DevComponents.DotNetBar.ButtonItem
    Private WithEvents buttonStyleOffice2007Blue As DevComponents.DotNetBar.ButtonItem
    Private WithEvents buttonStyleOffice2007Black As DevComponents.DotNetBar.ButtonItem
    Private WithEvents buttonStyleOffice2007Silver As DevComponents.DotNetBar.ButtonItem
    Private WithEvents buttonStyleCustom As DevComponents.DotNetBar.ColorPickerDropDown
    Public WithEvents AppCommand As DevComponents.DotNetBar.Command
    Public WithEvents AppColorCommand As DevComponents.DotNetBar.Command
    Public WithEvents AppInsertCommand As DevComponents.DotNetBar.Command
    Private WithEvents RibbonTabItemGroup2 As DevComponents.DotNetBar.RibbonTabItemGroup
    Private WithEvents DockSite2 As DevComponents.DotNetBar.DockSite
    Private WithEvents DockSite1 As DevComponents.DotNetBar.DockSite
    Private WithEvents DockSite3 As DevComponents.DotNetBar.DockSite
    Private WithEvents DockSite4 As DevComponents.DotNetBar.DockSite
    Private WithEvents DockSite5 As DevComponents.DotNetBar.DockSite
    Private WithEvents DockSite6 As DevComponents.DotNetBar.DockSite
    Private WithEvents DockSite7 As DevComponents.DotNetBar.DockSite
    Private WithEvents DockSite8 As DevComponents.DotNetBar.DockSite
    Private WithEvents DotNetBarManager1 As DevComponents.DotNetBar.DotNetBarManager
    Private WithEvents SuperTooltip1 As DevComponents.DotNetBar.SuperTooltip
    Private WithEvents groupAddVisual As DevComponents.DotNetBar.RibbonBar
    Public WithEvents cmTableLabel As DevComponents.DotNetBar.LabelItem

    Public WithEvents TableSizeSelector1 As TableSizeSelector
    Friend WithEvents groupAddGeneral As DevComponents.DotNetBar.RibbonBar
    Public WithEvents btnToolsTable As DevComponents.DotNetBar.ButtonItem
    Public WithEvents btnTemplates As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents groupViews As DevComponents.DotNetBar.RibbonBar

    Public WithEvents cmColumnHideGroup As DevComponents.DotNetBar.ButtonItem

    ''' <summary>
    ''' These are standard Windows Forms controls hosted alongside the DotNetBar items, so they
    ''' follow Windows Forms rather than DotNetBar event and layout behaviour.
    ''' </summary>
    Public WithEvents btnPaperSelect As System.Windows.Forms.Button
    Public WithEvents cPaperSizes As System.Windows.Forms.ComboBox
    Private WithEvents MarginPanel As System.Windows.Forms.GroupBox
    Private WithEvents OreintPanel As System.Windows.Forms.GroupBox
    Public WithEvents Label6 As System.Windows.Forms.Label
    Private WithEvents status2 As DevComponents.DotNetBar.Bar
    Friend WithEvents status As DevComponents.DotNetBar.Bar
    Private WithEvents saveRibbon As DevComponents.DotNetBar.RibbonBar
    Public WithEvents btnShowPropPanel As DevComponents.DotNetBar.ButtonItem
    Public WithEvents ButtonItem32 As DevComponents.DotNetBar.ButtonItem
    Public WithEvents btnSyncTitleBlocks2 As DevComponents.DotNetBar.ButtonItem
    Public WithEvents WarningBox1 As DevComponents.DotNetBar.Controls.WarningBox
    Public WithEvents btnViews As DevComponents.DotNetBar.ButtonItem
    Private WithEvents snapshotGallery As GalleryContainer
    Private WithEvents GalleryContainer3 As GalleryContainer
    ''' <summary>
    ''' A System.Windows.Forms.Timer raises Tick on the UI thread, so a handler can touch controls
    ''' directly. A long-running handler, though, blocks the window while it runs.
    ''' </summary>
    Public WithEvents tmrExternalCommands As System.Windows.Forms.Timer
    Public WithEvents WarningBox2 As WarningBox
    ''' <summary>
    ''' Also a Windows Forms timer, so Tick does not fire until Enabled is set True or Start is
    ''' called, and Interval is in milliseconds.
    ''' </summary>
    Public WithEvents tmrShowHasChanges As System.Windows.Forms.Timer
    Public WithEvents btnPrintSetup As ButtonItem
    Public WithEvents contPrintSetup As ControlContainerItem
    Private WithEvents groupZoom As RibbonBar
    Public WithEvents btnStats As ButtonItem
    Public WithEvents btnSyncTitleBlocks As ButtonItem
    Public WithEvents ButtonItem33 As ButtonItem
    Public WithEvents btnProducts2 As ButtonItem
    Public WithEvents btnViews2 As ButtonItem
    Public WithEvents groupClipBoard3 As DevComponents.DotNetBar.RibbonBar
    Public WithEvents bPaste3 As ButtonItem
    Public WithEvents bCut3 As ButtonItem
    Public WithEvents bCopy3 As ButtonItem
    ''' <summary>
    ''' SuperTabControl hosts the SuperTabItem pages declared next, and DotNetBar shows only one
    ''' item's panel at a time.
    ''' </summary>
    Public WithEvents SuperTabControl1 As DevComponents.DotNetBar.SuperTabControl
    Public WithEvents PrintStage As DevComponents.DotNetBar.SuperTabItem
    Public WithEvents HelpStage As DevComponents.DotNetBar.SuperTabItem
    Public WithEvents ExportStage As DevComponents.DotNetBar.SuperTabItem
    Public WithEvents SuperTabItem1 As DevComponents.DotNetBar.SuperTabItem
    Public WithEvents btnOpenProject As DevComponents.DotNetBar.ButtonItem
    Public WithEvents linkPrintUpdateLayout As System.Windows.Forms.LinkLabel
    Public WithEvents lblExportStatus As LabelX
    Public WithEvents cmbExportType As ComboBoxEx
    Public WithEvents pnlPrintPreview As PanelEx
    Public WithEvents lblPrintInfo As LabelX
    Public WithEvents ProgressBarX1 As ProgressBarX
    Public WithEvents chkOpenExportFile As CheckBoxX
    ''' <summary>
    ''' A standard ListView, so its entries are ListViewItem objects in its Items collection.
    ''' </summary>
    Public WithEvents itemPanelExportLayers As System.Windows.Forms.ListView
    Public WithEvents pnlExportPreview As PanelEx
    Friend WithEvents propGroupFormat As RibbonBar
    Friend WithEvents groupText As RibbonBar
    Public WithEvents btnResetFonts As ButtonItem
    Public WithEvents btnBold As ButtonItem
    Public WithEvents btnItalic As ButtonItem
    Public WithEvents btnUnderline As ButtonItem
    Public WithEvents TextLeft As ButtonItem
    Public WithEvents TextCenter As ButtonItem
    Public WithEvents TextRight As ButtonItem
    Private WithEvents groupClipBoard2 As RibbonBar
    Public WithEvents bCut2 As ButtonItem
    Public WithEvents bCopy2 As ButtonItem
    Friend WithEvents groupExport As RibbonBar
    Friend WithEvents groupScaleImage As RibbonBar
    Friend WithEvents groupIllustration As RibbonBar
    Friend WithEvents groupTable As RibbonBar
    Private WithEvents TableBar As ItemContainer
    Public WithEvents btnColumns As ButtonItem
    Public WithEvents btnRows As ButtonItem
    Public WithEvents btnNewRow As ButtonItem
    Public WithEvents btnInsertRow As ButtonItem
    Public WithEvents btnRemoveRow As ButtonItem
    Public WithEvents btnExpandAllRows As ButtonItem
    Public WithEvents btnCollapseAll As ButtonItem
    Public WithEvents lblCoords As LabelItem
    Public WithEvents btnSnapToggle As ButtonItem
    Public WithEvents cmbSnap As ComboBoxItem
    Public WithEvents btnSnapSelection As ButtonItem
    Friend WithEvents ButtonItem61 As ButtonItem
    Friend WithEvents ButtonItem62 As ButtonItem
    Friend WithEvents ButtonItem63 As ButtonItem
    Friend WithEvents ItemContainer7 As ItemContainer
    Friend WithEvents ItemContainer13 As ItemContainer
    Public WithEvents cmbScaleFrom As ComboBoxItem
    Friend WithEvents lblScaleFrom As LabelItem
    Friend WithEvents ItemContainer14 As ItemContainer
    Friend WithEvents ButtonItem1 As ButtonItem
    Friend WithEvents ItemContainer15 As ItemContainer
    Public WithEvents cmbScaleTo As ComboBoxItem
    Public WithEvents lblScaleTo As LabelItem
    Friend WithEvents btnViewCrop As ButtonItem
    Friend WithEvents btnImageCrop As ButtonItem
    Friend WithEvents ButtonItem45 As ButtonItem
    Friend WithEvents btnImageCropRemove As ButtonItem
    Friend WithEvents LabelItem5 As LabelItem
    ''' <summary>
    ''' A DotNetBar Bar, like Bar, status and status2 above, so its buttons live in its own Items
    ''' collection.
    ''' </summary>
    Friend WithEvents sideToolBar As DevComponents.DotNetBar.Bar
    Friend WithEvents sideAddPage As ButtonItem
    Friend WithEvents ButtonItem49 As ButtonItem
    Friend WithEvents ButtonItem48 As ButtonItem
    Friend WithEvents ButtonItem47 As ButtonItem
    Private WithEvents panelLeftTabWell As System.Windows.Forms.Panel
    Private WithEvents picBlueLine As System.Windows.Forms.PictureBox
    Private WithEvents tabPages As System.Windows.Forms.Button
    Private WithEvents tabProperties As System.Windows.Forms.Button
    Private WithEvents panelLeftTabHost As System.Windows.Forms.Panel
    Friend WithEvents btnViewDropDown2 As ButtonItem
    Friend WithEvents btnViewDropDown As ButtonItem

End Class
