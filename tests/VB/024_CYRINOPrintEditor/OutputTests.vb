Imports System.Drawing.Printing
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports CYRINO.PrintEditor

''' <summary>
''' The Print Editor's output jobs on the shipped data: print, export, the file exchange with
''' the host program and the product data. Printing needs a CUPS printer (Mono prints through CUPS only).
''' </summary>
Public Class OutputTests

    ''' <summary>Answers the next modal dialog from a timer on this thread: answer runs on each tick until it
    ''' returns True (closes it after 60 s).</summary>
    Private Shared Sub OnDialog(answer As Func(Of Form, Boolean))
        Dim t As New System.Windows.Forms.Timer With {.Interval = 200}, until As Date = Date.Now.AddSeconds(60)
        AddHandler t.Tick, Sub()
                               Dim f = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(x) Not x.InvokeRequired AndAlso x.Modal AndAlso x.Visible)
                               If Date.Now < until AndAlso (f Is Nothing OrElse Not answer(f)) Then Return
                               t.Stop() : t.Dispose()
                               If Date.Now >= until Then f?.Close()
                           End Sub
        t.Start()
    End Sub

    ''' <summary>A click on a button of the backstage, which the test's window does not show.</summary>
    Private Shared Sub Click(button As Control)
        GetType(Control).GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(button, {EventArgs.Empty})
    End Sub

    Private Shared Function Texts(c As Control) As String
        Return c.Text & " " & String.Join(" ", c.Controls.Cast(Of Control).Select(Function(k) Texts(k)))
    End Function

    <Fact>
    Public Sub PrintStageListsPagesPreviewsAndPrintsCopies()
        Dim defaultPrinter As String = New PrinterSettings().PrinterName
        Assert.False(String.IsNullOrEmpty(defaultPrinter), "printing needs a CUPS printer (see .ci/run)")
        Dim work As String = Nothing, main = StartOnShippedData(work)
        Member(main, "ButtonFile").Expanded = True ' the File button
        Dim list As ListView = Member(main, "listPrintPages")
        Assert.Equal({"Page 1 - " & defaultPrinter, "Page 2 - ", "Select All"}, list.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
        Assert.True(list.Items(0).Checked)
        Assert.NotNull(main.pnlPrintPreview.Style.BackgroundImage)
        Assert.StartsWith("Printer: " & defaultPrinter, main.lblPrintInfo.Text)
        main.ExecuteCommand("printsetup", False)
        Assert.True(main.btnPrintSetup.Expanded)
        Dim setupView As ToolStripDropDownItem = GetType(DevComponents.DotNetBar.BaseItem).GetField("View", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(main.btnPrintSetup)
        Assert.True(setupView.DropDown.Visible) ' its printer panel, there again when it opens again
        main.btnPrintSetup.Expanded = False : main.ExecuteCommand("printsetup", False)
        Assert.Same(setupView.DropDown, CType(Member(main, "pnlPrint"), Control).Parent)
        Assert.Equal(defaultPrinter, CType(Member(main, "cmbPrintersSelect"), ComboBox).Text)
        ' clsPrintAPI asks CUPS here instead of winspool.
        Assert.True(New clsPrintAPI().IsConnected(defaultPrinter))
        Assert.False(New clsPrintAPI().IsConnected("no such printer"))

        ' Two copies of page 1 to a file (PrintToFile): one job each, on landscape paper like the page.
        Dim doc As PrintDocument = main.PrintBackStageClass.PrintDoc, jobs As Integer = 0
        AddHandler doc.EndPrint, Sub() jobs += 1
        doc.PrinterSettings.PrintToFile = True
        doc.PrinterSettings.PrintFileName = Path.Combine(work, "page1.ps")
        Member(main, "numPrintCopies").Value = 2
        Click(Member(main, "btnPrintNow"))
        Assert.Equal(2, jobs)
        Dim ps As String() = File.ReadAllLines(doc.PrinterSettings.PrintFileName)
        Assert.StartsWith("%!PS-Adobe", ps(0))
        Dim media As String() = ps.First(Function(l) l.StartsWith("%%DocumentMedia:")).Split(" "c)
        Assert.True(CInt(media(2)) > CInt(media(3)), String.Join(" ", media))

        ' printpdf opens frmPrint ("Export To PDF") with the pages and a preview; its Export button closes it.
        Dim seen As String = Nothing
        OnDialog(Function(f)
                     seen = f.Text & "|" & CType(Member(f, "ListViewEx1"), ListView).Items.Count & "|" & (CType(Member(f, "PictureBox1"), PictureBox).Image IsNot Nothing)
                     CType(Member(f, "bOK"), Button).PerformClick()
                     Return True
                 End Function)
        main.ExecuteCommand("printpdf", False, Path.Combine(work, "out.pdf"))
        Assert.Equal("Export To PDF|2|True", seen)
        main.Dispose()
    End Sub

    <Fact>
    Public Sub PrintCountsTheCheckedPagesWithoutSelectAll()
        Dim work As String = Nothing, main = StartOnShippedData(work)
        Member(main, "ButtonFile").Expanded = True
        Dim doc As PrintDocument = main.PrintBackStageClass.PrintDoc
        doc.PrinterSettings.PrintToFile = True
        doc.PrinterSettings.PrintFileName = Path.Combine(work, "page1.ps")
        Click(Member(main, "btnPrintNow")) ' page 1 is checked, Select All is not
        Assert.Equal("Printing 1 of 1", main.ProgressBarX1.Text)
        Assert.Equal(2, main.ProgressBarX1.Maximum)
        main.Dispose()
    End Sub

    <Fact>
    Public Sub ExportWritesThePageAsImagesCadAndTheTableAsXls()
        Environment.SetEnvironmentVariable("REALDWG_CONVERTER", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "RealDWGConverter.exe"))
        Dim work As String = Nothing, main = StartOnShippedData(work)
        main.ExecuteCommand("print", True) ' opens the backstage, which fills its export page too
        main.chkOpenExportFile.Checked = False
        Dim heads As New Dictionary(Of String, String)
        ' Combo positions of the formats: AutoCAD 2008 DWG, 2000 DXF, JPG, PNG, BMP (the last).
        Assert.Equal(8, main.cmbExportType.Items.Count)
        For Each kind In {0, 3, 5, 6, 7}
            main.cmbExportType.SelectedIndex = kind
            Dim name As String = Path.Combine(work, "page" & Path.GetExtension(CStr(Member(main, "txtExportFileName").Text)))
            Member(main, "txtExportFileName").Text = name
            Click(main.btnExportNow)
            heads(Path.GetExtension(name)) = String.Concat(File.ReadAllBytes(name).Take(4).Select(Function(b) If(b >= 32 AndAlso b < 127, ChrW(b), "."c)))
        Next
        ' The converter's stand-in writes DXF text for both.
        Assert.Equal({"0.SE", "0.SE", "..", ".PNG", "BM"},
                     {heads(".dwg"), heads(".dxf"), heads(".jpg").Substring(0, 2), heads(".png"), heads(".bmp").Substring(0, 2)})
        ' The drawing view's polygons (on its background layer) and its label.
        Dim dxf As String = File.ReadAllText(Path.Combine(work, "page.dxf"))
        Assert.Matches("POLYLINE\s+8\s+VSL-Illustration-BackGround\s", dxf)
        Assert.Matches("\s1\s+Plan View\s", dxf)

        ' A table on the page exports as Excel HTML.
        main.ToolBox.InsertNEWToolItem("PowerStatistics", False, "")
        Dim xls As String = Path.Combine(work, "table.xls")
        OnDialog(Function(f)
                     f.Controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = xls
                     CType(f.AcceptButton, Button).PerformClick()
                     Return True
                 End Function)
        main.ExecuteCommand("exporttable", True)
        Dim html As String = File.ReadAllText(xls)
        Assert.StartsWith("<html xmlns:o='urn:schemas-microsoft-com:office:office'", html)
        Dim table As CYRINO.GraphicObjects.TableGraphic = main.SelectedPage.DS.SelectedObject
        Assert.Contains("<x:Name>" & table.Name & "</x:Name>", html)
        Assert.Contains("</head><table><tr><td", html)
        Assert.Contains(table.Columns(0).HeaderText & "</td>", html)

        ' The save dialogs, on a PNG already there (a second timer confirms the overwrite question
        ' that the dialog's OK asks).
        Dim png As String = Path.Combine(work, "wizard.png")
        Dim saveAs = Sub() OnDialog(Function(f)
                                        OnDialog(Function(g)
                                                     Dim ask = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(x) Not x.InvokeRequired AndAlso x.Modal AndAlso x.Visible AndAlso x IsNot f)
                                                     CType(ask?.AcceptButton, Button)?.PerformClick()
                                                     Return ask IsNot Nothing
                                                 End Function)
                                        f.Controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = png
                                        CType(f.AcceptButton, Button).PerformClick()
                                        Return True
                                    End Function)
        ' The backstage's file button only picks the name: the file stays until Export replaces it.
        File.WriteAllText(png, "old")
        main.cmbExportType.SelectedIndex = 6
        saveAs()
        Click(main.btnExportFileName)
        Assert.Equal("old", File.ReadAllText(png))
        Click(main.btnExportNow)
        Assert.Equal("PNG", Text.Encoding.ASCII.GetString(File.ReadAllBytes(png), 1, 3))
        ' The export command's dialog: the page replaces the file.
        File.WriteAllText(png, "old")
        main.Settings.Items.LastExportFormat = 7
        saveAs()
        main.ExecuteCommand("export", True)
        Assert.True(File.Exists(png))
        Assert.Equal("PNG", Text.Encoding.ASCII.GetString(File.ReadAllBytes(png), 1, 3))
        main.Dispose()
    End Sub

    <Fact>
    Public Sub ZipOfAFolderNamesItsFilesInside()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "pe024-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(dir)
        File.WriteAllText(Path.Combine(dir, "Project.xml"), "<project/>")
        OnDialog(Function(f)
                     CType(f.AcceptButton, Button)?.PerformClick() ' "Operation complete"
                     Return True
                 End Function)
        Call New clsFileCompression().ZipDirectory(dir, dir & ".zip")
        Using zip As New ICSharpCode.SharpZipLib.Zip.ZipFile(dir & ".zip")
            Assert.Equal("Project.xml", zip(0).Name)
        End Using
    End Sub

    <Fact>
    Public Sub HostCommandsInTheProjectFolderAreCarriedOut()
        Dim work As String = Nothing, main = StartOnShippedData(work)
        Dim folder As String = main.ProjectDirectory, toHost As String = Path.Combine(folder, "cmdfromprinteditor.txt")
        Dim host = Sub(cmd As String)
                       File.WriteAllText(Path.Combine(folder, "cmdfromvisual.txt"), cmd & vbCrLf)
                       WaitFor(Function() Not File.Exists(Path.Combine(folder, "cmdfromvisual.txt")), 20)
                   End Sub
        Dim bSave As Object = Member(main, "bSave")

        ' While the host's lock file is there, no line of the command file runs and the file stays.
        File.WriteAllText(Path.Combine(folder, "visual.lck"), "")
        File.WriteAllText(Path.Combine(folder, "cmdfromvisual.txt"), "notbusy" & vbCrLf & "projectchanged" & vbCrLf)
        WaitFor(Function() False, 3)
        Assert.False(main.WarningBox1.Visible)
        Assert.True(File.Exists(Path.Combine(folder, "cmdfromvisual.txt")))
        File.Delete(Path.Combine(folder, "visual.lck"))
        WaitFor(Function() Not File.Exists(Path.Combine(folder, "cmdfromvisual.txt")), 20)
        Assert.True(main.WarningBox1.Visible)
        host("projectchanged")
        Assert.True(main.WarningBox1.Visible)
        main.ExecuteCommand("refreshgeo", False) ' "Update Project": asks the host to update
        Assert.Equal("updateproject", File.ReadAllText(toHost).Trim())
        host("updatecomplete")
        Assert.False(main.WarningBox1.Visible)

        host("calculating")
        Assert.False(bSave.Enabled)
        host("notbusy")
        Assert.True(bSave.Enabled)

        ' The lock file is looked for when the save writes "Project Saved" to the status bar.
        Dim lockSeen As Boolean = False, lck As String = Path.Combine(folder, "printeditor.lck")
        Dim status As ToolStripItem = GetType(DevComponents.DotNetBar.BaseItem).GetField("View", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(Member(main, "sPanel1"))
        AddHandler status.TextChanged, Sub() lockSeen = lockSeen OrElse File.Exists(lck)
        File.SetLastWriteTime(Path.Combine(folder, "Project.xml"), Date.Now.AddDays(-1))
        host("save")
        Assert.True(lockSeen)
        Assert.False(File.Exists(Path.Combine(folder, "printeditor.lck")))
        Assert.True(File.GetLastWriteTime(Path.Combine(folder, "Project.xml")) > Date.Now.AddHours(-1))
        Assert.Equal("savecomplete", File.ReadAllText(toHost).Trim())
        Assert.False(bSave.Enabled) ' until the host has saved too
        host("savecomplete")
        Assert.True(bSave.Enabled)

        main.IsDirty = True
        Assert.Equal("projectchanged", File.ReadAllText(toHost).Trim())
        host("close")
        Assert.True(main.IsDisposed)
        Assert.Equal("close", File.ReadAllText(toHost).Trim())
        ' The command tick re-arms its timer after the close; the ended program's process would stop it.
        main.tmrExternalCommands.Enabled = False
    End Sub

    <Fact>
    Public Sub ProductDataStopsAtThePhotometryLicence()
        Dim work As String = Nothing, main = StartOnShippedData(work)
        File.WriteAllText(Path.Combine(main.ProjectDirectory, "Luminaire Schedule.xml"),
                          "<dataset><row id='1'><filename>Lamp A.ies</filename><manufacturer>Lithonia Lighting</manufacturer></row></dataset>")
        PhotometryTELDENO.modGlobal.IsValidated = True ' the test's own call; the program's placeholder key revokes it
        Dim report As String = Nothing
        OnDialog(Function(f)
                     report = Texts(f)
                     f.Close()
                     Return True
                 End Function)
        main.ExecuteCommand("refreshproj", False)
        Assert.Contains("License key not found", report)
        Assert.False(PhotometryTELDENO.modGlobal.IsValidated)
        Assert.False(Directory.Exists(Path.Combine(main.ProjectDirectory, "Products")))
        ' Opened again (the same report), the schedule's products are listed: none downloaded, so the products
        ' buttons go off, on the window's thread.
        Dim offThread As Boolean = False
        For Each b As Object In {Member(main, "btnProducts"), main.btnProducts2}
            AddHandler CType(Member(b, "View"), ToolStripItem).EnabledChanged, Sub() offThread = offThread Or main.InvokeRequired
        Next
        report = Nothing
        OnDialog(Function(f)
                     report = Texts(f)
                     f.Close()
                     Return True
                 End Function)
        main.ProjectOpen(Path.Combine(main.ProjectDirectory, "Project.xml"))
        WaitFor(Function() Not main.btnProducts2.Enabled, 10)
        Assert.Equal({False, False}, {main.btnProducts2.Enabled, offThread})
        Assert.Contains("License key not found", report)
        ' Its "Reloading Project" window stays open until a reload without the schedule gets through.
        File.Delete(Path.Combine(main.ProjectDirectory, "Luminaire Schedule.xml"))
        main.ExecuteCommand("refreshproj", False)
        Assert.DoesNotContain(Application.OpenForms.Cast(Of Form), Function(f) f.Text = "Reloading Project")
        main.Dispose()
    End Sub

    ''' <summary>
    ''' The update offer that a schedule of an uninstalled brand leads to (the test stands in for the schedule
    ''' read that the licence stops): the green bar, then 007's dialog listing the brand from a local update script
    ''' (the dialog fetches it over https only, so a file URL stands for the service).
    ''' </summary>
    <Fact>
    Public Sub ProductUpdateOfferListsTheBrandFromTheLocalScript()
        Dim work As String = Nothing, main = StartOnShippedData(work)
        main.RequireProductUpdates("Project contains luminaire product data from: <b>BrandA</b>", "BrandA")
        main.ExecuteCommand("refreshproj", False)
        Assert.True(main.WarningBox2.Visible)

        Dim script As String = Path.Combine(work, "script.xml"), oldUrl As String = CYRINO.ProductSelection.ProductDataBase.ProductInfoURL
        File.WriteAllText(script, "<brands><brand name=""BrandA"" acronym=""BA"" url=""http://127.0.0.1:9/a.exe"" dlname=""a.exe"" param="""" datemodified=""2024-05-01"" /></brands>")
        CYRINO.ProductSelection.ProductDataBase.ProductInfoURL = New Uri(script).AbsoluteUri
        Dim listed As String = Nothing
        OnDialog(Function(f)
                     Dim lv As ListView = Member(f, "ListView1")
                     If lv.Items.Count = 0 Then Return False
                     listed = String.Join(";", lv.Items.Cast(Of ListViewItem).Select(Function(i) i.Text & "," & i.Checked & "," & i.SubItems(1).Text))
                     CType(Member(f, "bCancel"), Button).PerformClick()
                     Return True
                 End Function)
        Try
            ' Completion of the dialog's download is posted to this thread (see 007's download test).
            ProductDownloadsTests.PostingTo(main, Sub() main.ShowProductUpdates()) ' the bar's "Update"
        Finally
            CYRINO.ProductSelection.ProductDataBase.ProductInfoURL = oldUrl
        End Try
        Assert.Equal("BrandA,True,Not Installed", listed)
        main.Dispose()
    End Sub
End Class
