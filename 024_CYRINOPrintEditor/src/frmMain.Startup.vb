' Startup and shutdown for the main editor form. AppStartUp reads up to four command-line
' arguments (a scratch directory, a common data root, a user data root and an application name)
' and derives the template folders from them. Without a first argument it switches to a debug
' folder and test mode. ApplicationInitialize must run afterwards, because it uses those folders
' to pick debug mode, create user folders and move templates from an older per-user folder, before
' building the side bar, lists and event wiring and starting the project load. ApplicationCleanup
' runs on close: it saves settings, removes temporary files and disposes the pages.
Option Compare Text

Imports System.Drawing
Imports System.Windows.Forms
Imports DevComponents.DotNetBar.Metro
Imports DevComponents.DotNetBar
Imports DevComponents.Editors
Imports CYRINO.GraphicObjects
Imports IEMF
Imports System.ComponentModel

Partial Public Class frmMain
    Inherits DevComponents.DotNetBar.Office2007RibbonForm

    ''' <summary>
    ''' Typed as Object; set to True only when loading waits for external commands rather than
    ''' loading geometry directly.
    ''' </summary>
    Public isFirstGeoLoad As Object
    ''' <summary>
    ''' Typed as Object and left Nothing when no third argument is given; ApplicationInitialize
    ''' reads it through CStr.
    ''' </summary>
    Public UserDataDirectory As Object

    ''' <summary>
    ''' Must run before ApplicationInitialize, which relies on the directories and ApplicationMode
    ''' set here.
    ''' </summary>
    Public Sub AppStartUp()
        modMain.fMain = Me
        If CYRINO.CHelpers.Windows.Taskbar.RunningOnWin7 Then
            CYRINO.CHelpers.Windows.Taskbar.SetCurrentProcessAppId("JalrotraBrands.Visual.2.8")
        End If
        modMain.fMain.LockUI(True)
        Dim projectDir As String = ""
        Dim commonDir As String = ""
        Dim userDir As String = ""
        Dim appNameArg As String = ""
        Dim hasArguments As Boolean = False
        Try
            ' With no arguments, indexing element 0 throws, so control jumps to the Catch below
            ' and test mode is used with hasArguments left False.
            projectDir = My.Application.CommandLineArgs(0).ToString().Trim()
            ' Each optional argument has its own Try, so a missing later argument leaves its
            ' variable empty without abandoning the ones already read.
            Try
                ' The suffix is added before quotes are stripped below, so an argument "D:\Data"
                ' yields D:\Data\Print Editor\ once the quote characters are removed.
                commonDir = My.Application.CommandLineArgs(1).ToString().Trim() & "\Print Editor\"
            Catch ex As Exception
            End Try
            Try
                userDir = My.Application.CommandLineArgs(2).ToString().Trim() & "\Print Editor\"
            Catch ex As Exception
            End Try
            Try
                appNameArg = My.Application.CommandLineArgs(3).ToString().Trim()
            Catch ex As Exception
            End Try
            hasArguments = True
        Catch ex As Exception
            projectDir = CStr(ApplicationDebug.GetDebugFolder())
            modMain.isTestDirectory = True
            modMain.DBug = True
        End Try
        projectDir = projectDir.Replace("""", "")
        commonDir = commonDir.Replace("""", "")
        userDir = userDir.Replace("""", "")
        appNameArg = appNameArg.Replace("""", "")
        ' Only checked when arguments were passed; the debug folder used in test mode is not
        ' verified. End stops the process right after the close request.
        If Not IO.Directory.Exists(projectDir) And hasArguments Then
            modMain.ErrorHandle("Cannot find Visual scratch directory at '" & projectDir & "'. Executable error.", Nothing, "", "", False, True)
            Me.Close()
            End
        End If
        ' The editor works in a PrintEditor subfolder of the scratch directory, which is also
        ' where Project.xml is looked for later.
        projectDir = modMain.AddBackSlash(projectDir) & "PrintEditor\"
        modMain.fMain.ApplicationMode = AppModes.VisualPrintEditor
        modMain.fMain.ProjectDirectory = projectDir
        ' After this fallback commonDir is never empty, so the next condition holds on every run.
        If String.IsNullOrEmpty(commonDir) Then
            commonDir = "C:\ProgramData\Jalrotra Brands\Visual Lighting\2_11\Print Editor\"
        End If
        If Not String.IsNullOrEmpty(commonDir) Then
            CommonDataDirectory = commonDir
            ' Replace removes every occurrence of the suffix, e.g. D:\Data\Print Editor\ becomes
            ' D:\Data\.
            CommonRootDataDir = commonDir.Replace("Print Editor\", "")
            DefDir = CommonDataDirectory & "Templates\Default\"
            TableDir = CommonDataDirectory & "Templates\Tables\"
        End If
        ' Without a third argument none of the user template folders is assigned here, and they
        ' keep whatever values they held before.
        If Not String.IsNullOrEmpty(userDir) Then
            UserDataDirectory = userDir
            UserTitleBlocksDir = UserDataDirectory & "Templates\Titleblocks\"
            UserNotesDir = UserDataDirectory & "Templates\Notes\"
            UserDefDir = UserDataDirectory & "Templates\Default\"
            UserObjectsDir = UserDataDirectory & "Templates\Other\"
            UserPagesDir = UserDataDirectory & "Templates\Pages\"
        End If
        If Not String.IsNullOrEmpty(appNameArg) Then
            AppName = appNameArg
        End If
    End Sub

    Public Sub ApplicationInitialize()
        Try
            ' Debug mode is switched on by the presence of a marker file in the common data
            ' folder; any error reading it means debug mode is off.
            m_DebugMode = IO.File.Exists(CommonDataDirectory & "LT.PrintEditor.debug.txt")
        Catch ex As Exception
            m_DebugMode = False
        End Try
        ' Invariant culture makes number parsing and formatting on this thread use a dot decimal
        ' separator, matching strings such as "0.125" used below.
        Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.InvariantCulture
        ApplicationUpgrade.UpGradeVisual()
        btnImageScale.Visible = m_DebugMode
        scaleContainer.Visible = m_DebugMode
        If Not m_DebugMode Then
            ' Outside debug mode the image-scale group is collapsed to zero height, since its
            ' controls were just hidden.
            groupScaleImage.Size = New Size(46, 0)
        End If
        ' IsUpdating stays True for the whole setup and is cleared near the end of this method.
        IsUpdating = True
        sPanel1.Text = "Loading UI..."
        ToolBars = New clsToolBarUtility()
        modMain.fMain.ToolBars.DisableTextBar()
        If GetWindowsDPI() > 100 Then
            ribbonControl1.AutoSize = True
        Else
            ribbonControl1.AutoSize = False
        End If
        PropertiesCTL.IsVisible = True
        ' An empty stored path (compared with Option Compare Text) falls back to the user's
        ' documents folder.
        InitialBrowseDir = Settings.Items.LastOpenPath
        If InitialBrowseDir = "" Then
            InitialBrowseDir = My.Computer.FileSystem.SpecialDirectories.MyDocuments
        End If
        ' AppStartUp sets ApplicationMode to VisualPrintEditor. After it, both buttons are hidden unless the mode
        ' is changed in between.
        If ApplicationMode = AppModes.StandAlone Then
            buttonChangeStyle.Visible = True
        Else
            buttonChangeStyle.Visible = False
            btnOpenProject.Visible = False
        End If
        ' The name "sideBar" is how ApplicationCleanup finds this bar to save its width, tab and
        ' auto-hide state.
        Bar = New DevComponents.DotNetBar.Bar("")
        Bar.Name = "sideBar"
        Bar.LayoutType = eLayoutType.DockContainer
        Bar.Stretch = True
        Bar.AutoHideAnimationTime = 0
        Bar.GrabHandleStyle = eGrabHandleStyle.None
        Bar.CanHide = False
        Bar.CanDockBottom = False
        Bar.CanDockTop = False
        Bar.CloseSingleTab = False
        Bar.Style = eDotNetBarStyle.Windows7
        Bar.MinimumSize = New Size(200, 400)
        ' Auto-hide stays disabled while the bar is built and docked, and is enabled again after
        ' docking.
        Bar.CanAutoHide = False
        Bar.BackColor = Color.FromArgb(241, 241, 241)
        modMain.fMain.sideToolBar.DockedBorderStyle = eBorderType.None
        modMain.fMain.sideToolBar.DockLine = 0
        modMain.fMain.sideToolBar.DockSide = eDockSide.Top
        sideToolBar.BackColor = Bar.BackColor
        pagesPanel.BackColor = Bar.BackColor
        Dim dockItem As New DockContainerItem("leftDockItem1", "Pages")
        Bar.Items.Add(dockItem)
        dockItem.Control = panelLeftTabWell
        dockItem.Width = 225
        Dim snapValues() As String
        Dim oldDataDir As String
        dockItem.DefaultFloatingSize = New Size(225, CInt(Screen.PrimaryScreen.WorkingArea.Height * 0.8))
        SetLeftTab("pages")
        panelLeftTabWell.Visible = True
        dockItem.Expanded = False
        ' A stored width of exactly 180 is raised to 200, matching the minimum width set on the
        ' bar above.
        If Settings.Items.SideBarWidth = 180 Then
            Settings.Items.SideBarWidth = 200
        End If
        Bar.Width = Settings.Items.SideBarWidth
        DotNetBarManager1.Bars.Add(Bar)
        DotNetBarManager1.RightDockSite.GetDocumentUIManager().Dock(Bar)
        Bar.CanAutoHide = True
        Bar.DockTabAlignment = eTabStripAlignment.Left
        ' Restores the auto-hide state that ApplicationCleanup saves on close.
        If Settings.Items.SideBarAutoHide Then
            Bar.AutoHide = True
            Bar.AutoHideVisible = False
        Else
            Bar.AutoHide = False
            Bar.AutoHideVisible = True
        End If
        DotNetBarManager1.RightDockSite.Width = Settings.Items.SideBarWidth
        DotNetBarManager1.ToolbarLeftDockSite.RecalcLayout()
        DotNetBarManager1.BottomDockSite.GetDocumentUIManager().Dock(status)
        DotNetBarManager1.BottomDockSite.RecalcLayout()
        DotNetBarManager1.BottomDockSite.Height = status.Height - 1
        ' Insert(0) reverses the order, so the menu lists 0.5, 0.25, 0.125 from top to bottom.
        snapValues = New String() {"0.125", "0.25", "0.5"}
        btnSnapSelection.AutoExpandOnClick = True
        btnSnapSelection.SubItems.Clear()
        btnSnapSelection.Text = ""
        Dim i As Integer
        Dim snapItem As ButtonItem
        For i = 0 To snapValues.Length - 1
            snapItem = New ButtonItem(snapValues(i), snapValues(i))
            AddHandler snapItem.Click, AddressOf bSnap_SelectedColorChanged
            btnSnapSelection.SubItems.Insert(0, snapItem)
        Next
        ' This hidden list also holds "1", which the snap button menu lacks; index 0 selects
        ' "0.125".
        With cmbSnap
            .Items.Add("0.125")
            .Items.Add("0.25")
            .Items.Add("0.5")
            .Items.Add("1")
            .SelectedIndex = 0
            .Visible = False
        End With
        With comboFontSize
            .Items.AddRange(New String() {"5", "6", "8", "9", "10", "11", "12", "14", "16", "18", "20", "22", "24", "26", "28", "36", "48"})
            .DropDownHeight = 320
        End With
        ' The size and margin boxes share one focus-loss handler and one key-up handler.
        AddHandler txtPrintWidth.LostFocus, AddressOf txt_LostFocus
        AddHandler txtPrintHeight.LostFocus, AddressOf txt_LostFocus
        AddHandler txtTop.LostFocus, AddressOf txt_LostFocus
        AddHandler txtBottom.LostFocus, AddressOf txt_LostFocus
        AddHandler txtRight.LostFocus, AddressOf txt_LostFocus
        AddHandler txtLeft.LostFocus, AddressOf txt_LostFocus
        AddHandler txtPrintWidth.KeyUp, AddressOf txt_KeyUp
        AddHandler txtPrintHeight.KeyUp, AddressOf txt_KeyUp
        AddHandler txtTop.KeyUp, AddressOf txt_KeyUp
        AddHandler txtBottom.KeyUp, AddressOf txt_KeyUp
        AddHandler txtLeft.KeyUp, AddressOf txt_KeyUp
        AddHandler txtRight.KeyUp, AddressOf txt_KeyUp
        AddHandler chkCustomPaper.CheckedChanged, AddressOf chkCustomSize_CheckedChanged
        AddHandler radLandScape.CheckedChanged, AddressOf updateSettings_Click
        AddHandler radLandScape.CheckedChanged, AddressOf updateSettings_Click
        AddHandler bTextColor.SelectedColorChanged, AddressOf bTextColor_SelectedColorChanged
        AddHandler bBackColor.SelectedColorChanged, AddressOf bBackColor_SelectedColorChanged
        AddHandler bLineColor.SelectedColorChanged, AddressOf bBorderColor_SelectedColorChanged
        AddHandler cmbScaleTo.LostFocus, AddressOf cmbScaleTo_SelectedIndexChanged
        AddHandler cmbScaleTo.SelectedIndexChanged, AddressOf cmbScaleTo_SelectedIndexChanged
        AddHandler cmbScaleImageTo.LostFocus, AddressOf cmbScaleImageTo_SelectedIndexChanged
        AddHandler cmbScaleImageTo.SelectedIndexChanged, AddressOf cmbScaleImageTo_SelectedIndexChanged
        AddHandler cmbScaleFrom.LostFocus, AddressOf cmbScaleFrom_SelectedIndexChanged
        AddHandler cmbScaleFrom.SelectedIndexChanged, AddressOf cmbScaleFrom_SelectedIndexChanged
        AddHandler comboFontSize.ComboBoxEx.SelectedIndexChanged, AddressOf CommandFontSize_Executed
        AddHandler btnPrintSetup.ExpandChange, AddressOf btnPrintSetup_ExpandChange
        AddHandler cPaperSizes.SelectedIndexChanged, AddressOf cPaperSizes_SelectedIndexChanged
        ShowDockPanel(DockPanels.pages)
        Me.ResumeLayout(False)
        status.ResumeLayout(False)
        ribbonControl1.ResumeLayout()
        contPrintSetup.Control = pnlPrint
        With pagesList
            .BackgroundStyle.BackColor = Bar.BackColor
            .BackgroundStyle.BackColor2 = Bar.BackColor
            .ResizeItemsToFit = True
            .AutoScroll = True
        End With
        ' One Try covers all five folders, so the first failure stops the rest. For example, with
        ' UserDataDirectory unset, CStr gives an empty string and creating it throws.
        Try
            Dim folder As String = CStr(modMain.fMain.UserDataDirectory)
            If Not IO.Directory.Exists(folder) Then
                IO.Directory.CreateDirectory(folder)
            End If
            folder = UserObjectsDir
            If Not IO.Directory.Exists(folder) Then
                IO.Directory.CreateDirectory(folder)
            End If
            folder = UserDefDir
            If Not IO.Directory.Exists(folder) Then
                IO.Directory.CreateDirectory(folder)
            End If
            folder = UserPagesDir
            If Not IO.Directory.Exists(folder) Then
                IO.Directory.CreateDirectory(folder)
            End If
            folder = UserTitleBlocksDir
            If Not IO.Directory.Exists(folder) Then
                IO.Directory.CreateDirectory(folder)
            End If
        Catch ex As Exception
        End Try
        ' Templates from an older per-user folder are moved into the user data folder. A file
        ' moves when the target is missing or older; otherwise it stays in the old folder.
        oldDataDir = modMain.AddBackSlash(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)) & "Visual 2010\Print Editor\"
        If IO.Directory.Exists(oldDataDir) Then
            ' A single Try covers all three loops, so a missing subfolder (GetFiles throws) or one
            ' failed move abandons the remaining migration.
            Try
                For Each sourceFile As String In IO.Directory.GetFiles(oldDataDir & "Templates\Default\")
                    Dim targetFile As String = UserDataDirectory & "Templates\Default\" & IO.Path.GetFileName(sourceFile)
                    If IO.File.Exists(targetFile) Then
                        ' The target is deleted first because File.Move throws when the
                        ' destination file already exists.
                        If IO.File.GetLastWriteTime(sourceFile) > IO.File.GetLastWriteTime(targetFile) Then
                            IO.File.Delete(targetFile)
                            IO.File.Move(sourceFile, targetFile)
                        End If
                    Else
                        IO.File.Move(sourceFile, targetFile)
                    End If
                Next
                For Each sourceFile As String In IO.Directory.GetFiles(oldDataDir & "Templates\Pages\")
                    Dim targetFile As String = UserDataDirectory & "Templates\Pages\" & IO.Path.GetFileName(sourceFile)
                    If IO.File.Exists(targetFile) Then
                        If IO.File.GetLastWriteTime(sourceFile) > IO.File.GetLastWriteTime(targetFile) Then
                            IO.File.Delete(targetFile)
                            IO.File.Move(sourceFile, targetFile)
                        End If
                    Else
                        IO.File.Move(sourceFile, targetFile)
                    End If
                Next
                For Each sourceFile As String In IO.Directory.GetFiles(oldDataDir & "Templates\Titleblocks\")
                    Dim targetFile As String = UserDataDirectory & "Templates\Titleblocks\" & IO.Path.GetFileName(sourceFile)
                    If IO.File.Exists(targetFile) Then
                        If IO.File.GetLastWriteTime(sourceFile) > IO.File.GetLastWriteTime(targetFile) Then
                            IO.File.Delete(targetFile)
                            IO.File.Move(sourceFile, targetFile)
                        End If
                    Else
                        IO.File.Move(sourceFile, targetFile)
                    End If
                Next
            Catch ex As Exception
            End Try
        End If
        Me.Text = "Loading project..."
        sPanel1.Text = Me.Text
        ' Lets the caption and status text repaint before the slower printer and toolbox setup.
        Application.DoEvents()
        ProjectXMLFile = ProjectDirectory & "Project.xml"
        Printers_Initialize()
        ToolBox.InitializeToolBox()
        ' In test mode geometry is loaded at once; otherwise a progress message is shown and a
        ' timer polls for the external commands that deliver the project.
        If modMain.isTestDirectory Then
            GeometryChangedComplete()
        Else
            Progress.ProgressStart("Loading Project", "Waiting for Visual to update the project...")
            tmrExternalCommands.Enabled = True
            isFirstGeoLoad = True
        End If
        UpdateCaption()
        modMain.fMain.IsUpdating = False
        Progress.EndProgress()
    End Sub

    ''' <summary>
    ''' Returns False only when the user cancels the save prompt; every other path, including a
    ''' swallowed exception, returns True so closing continues.
    ''' </summary>
    Public Function ApplicationCleanup() As Boolean
        Try
            Dim autoHide As Boolean
            Dim answer As MsgBoxResult
            If promptToSave AndAlso CBool(IsDirty) Then
                answer = CType(MessageBox.Show(Me, "Would you like to save your print project?", AppTitle, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1), MsgBoxResult)
                If answer = MsgBoxResult.Yes Then
                    ' The form is already closing: "saveclose" would close it again inside this close, which under Mono
                    ' ends the message loop before the cleanup below and leaves the program running without a window.
                    ExecuteCommand("save", False, "")
                ElseIf answer = MsgBoxResult.Cancel Then
                    Return False
                End If
            End If
            ' Cleared so the second call caused by Application.Exit does not prompt again.
            promptToSave = False
            Progress.UpdateStatus("Cleaning up...")
            ClearExternalCommands_NoWait()
            SendBuzyCommand_Done()
            Settings.Items.LastOpenPath = InitialBrowseDir
            ' Only the width read has its own Try; the bar lookups below are covered only by the
            ' outer Try, so a failure there skips the rest of the save.
            Try
                Settings.Items.SideBarWidth = DotNetBarManager1.Bars("sideBar").Width
            Catch ex As Exception
            End Try
            Settings.Items.SideBarIndex = DotNetBarManager1.Bars("sideBar").SelectedDockTab
            autoHide = DotNetBarManager1.Bars("sideBar").AutoHide
            Settings.Items.SideBarAutoHide = autoHide
            Settings.Items.WindowState = CInt(Me.WindowState)
            ' A minimized window is stored as maximized, so the next start does not open
            ' minimized.
            If Me.WindowState = FormWindowState.Minimized Then
                Settings.Items.WindowState = FormWindowState.Maximized
            End If
            Settings.Items.FormLeft = Me.Location.X
            Settings.Items.FormTop = Me.Location.Y
            ' Size is saved only in the normal state, so the stored bounds stay those of the
            ' restored window.
            If Me.WindowState = FormWindowState.Normal Then
                Settings.Items.FormWidth = Me.Size.Width
                Settings.Items.FormHeight = Me.Size.Height
            End If
            ' The current page's printer, paper, margins and orientation become the defaults saved
            ' for the next session.
            With SelectedPage.PageProps
                Settings.Items.defPrinterName = .PrinterName
                Settings.Items.defPaperName = .PaperName
                Settings.Items.defPageWidth = .PageWidth
                Settings.Items.defPageHeight = .PageHeight
                Settings.Items.defMarginTop = .MarginTop
                Settings.Items.defMarginBottom = .MarginBottom
                Settings.Items.defMarginRight = .MarginRight
                Settings.Items.defMarginLeft = .MarginLeft
                Settings.Items.defPageOrientation = CInt(.PageOrientation)
                Settings.Items.defIsCustomPaperSize = .IsCustomPaperSize
            End With
            Settings.SaveSettings()
            ' Temporary geometry and view files are kept for projects under a "Print Editor
            ' Projects\" folder and in debug mode. Each delete has its own Try, so one locked file
            ' does not stop the others.
            If Not ProjectDirectory.Contains("Print Editor Projects\") Then
                Try
                    Progress.UpdateStatus("Removing temp files...")
                    If Not m_DebugMode Then
                        For Each geoFile As String In IO.Directory.GetFiles(ProjectDirectory & "resource\", "*.geo")
                            Try
                                IO.File.Delete(geoFile)
                            Catch ex As Exception
                            End Try
                        Next
                        For Each viewFile As String In IO.Directory.GetFiles(ProjectDirectory & "views\")
                            Try
                                IO.File.Delete(viewFile)
                            Catch ex As Exception
                            End Try
                        Next
                    End If
                Catch ex As Exception
                End Try
            End If
            ' Window redrawing is suspended while the pages are torn down and resumed by passing 0
            ' afterwards.
            LockWindowUpdate(CLng(Me.Handle))
            Try
                Progress.UpdateStatus("Releasing UI...")
                ' Each page's object list is emptied before its data set is disposed.
                For Each page As frmLayout.Page In PageForm.Pages
                    page.DS.Objects.Clear()
                    page.DS.Dispose()
                Next
            Catch ex As Exception
            End Try
            PageForm.Dispose()
            LockWindowUpdate(0)
        Catch ex As Exception
        End Try
        ' Application.Exit raises FormClosing again, which calls this a second time; that call must
        ' not exit again (Mono's Application.Exit, unlike .NET's, is not guarded against it).
        If Not isExiting Then isExiting = True : Application.Exit()
        ' Returned to the caller even after Application.Exit has been requested.
        Return True
    End Function
    Private isExiting As Boolean
End Class
