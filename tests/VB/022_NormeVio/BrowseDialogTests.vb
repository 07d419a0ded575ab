Imports System.Windows.Forms
Imports DevComponents.AdvTree

' The product browse dialog on the sample brand database (local data): the tree is filled from the brand XML and the
' database, a family lists its products, and OK writes the chosen product's files into the project. Timers that tick
' inside the dialog's message loop play the user's part.
Public Class BrowseDialogTests

    Private Shared Function Find(nodes As IEnumerable, match As Func(Of Node, Boolean)) As Node
        For Each n As Node In nodes
            If match(n) Then Return n
            Dim inner = Find(n.Nodes, match)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub ChoosingAProductFromTheLocalDatabaseWritesItsFiles()
        Dim data = SampleDataCopy(), proj = Path.Combine(data, "proj")
        ' The dialog's settings file: local data, the switch-to-cloud prompt not due.
        Dim ini As New CYRINO.CHelpers.clsINIFile(CYRINO.ProductSelection.ProductDataBase.AppDataINIFile())
        ini.WriteString("productselection", "UseCloudData", "False")
        ini.WriteString("productselection", "LastUpdateNagDate", Date.Now.AddDays(30).ToString())
        ini.WriteString("productselection", "LastBrand", "")

        ' The host preloads the dialog first: a hidden first-load pass on a worker thread, which sets fMain and ends with
        ' that form closed and disposed, leaving none open. It is waited for, as the host opens the dialog later (two
        ' dialogs built at once upset Mono's drawing).
        Dim fMain = GetType(TelsaTra.frmBrowseDialog).Assembly.GetType("TelsaTra.modMain").GetField("fMain")
        fMain.SetValue(Nothing, Nothing)
        Assert.True(New TelsaTra.Interop.InterOpManager().InitializeDialogs())
        For i = 1 To 200
            If fMain.GetValue(Nothing) IsNot Nothing AndAlso CType(fMain.GetValue(Nothing), Form).IsDisposed Then Exit For
            Threading.Thread.Sleep(50)
        Next
        Assert.Empty(Application.OpenForms.OfType(Of TelsaTra.frmBrowseDialog))
        Dim listed As New List(Of String), steps = 0
        Using dlg As New TelsaTra.frmBrowseDialog With {.AppDataPath = data, .ProjectDirectory = proj & "\"}
            ' Activation builds the HTML report writer, whose constructor validates the photometry licence with the
            ' caller's placeholder key and fails. The test begins behind that check: it activates the dialog itself with
            ' a writer made without that constructor (the licensed HTML preview is not part of this test).
            AddHandler dlg.Load,
                Sub()
                    dlg.tmrActivate.Enabled = False
                    dlg.cDataBase = New CYRINO.ProductSelection.ProductDataBase(data)
                    dlg.ReportWriter = CType(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(TelsaTra.HTMLReportWriter)), TelsaTra.HTMLReportWriter)
                    For Each f In {("tempDir", CObj(Path.Combine(data, "temp") & "/")), ("frm", CObj(dlg)), ("m_FormFont", CObj(dlg.Font))}
                        GetType(TelsaTra.HTMLReportWriter).GetField(f.Item1, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(dlg.ReportWriter, f.Item2)
                    Next
                    dlg.cRecent = New TelsaTra.clsRecentFiles(dlg.BrowseList, Path.Combine(data, "recent") & "/")
                    dlg.cLogging = New TelsaTra.clsLog(data)
                    dlg.InitNavigation(TelsaTra.frmBrowseDialog.Views.Browse)
                End Sub
            Dim t As New Timer With {.Interval = 300}
            AddHandler t.Tick,
                Sub()
                    steps += 1
                    If steps > 60 Then t.Stop() : dlg.Close() : Return
                    Dim brand = Find(dlg.AdvTree1.Nodes, Function(n) n.Text = "Northlight")
                    Dim family = Find(dlg.AdvTree1.Nodes, Function(n) TypeOf n.Tag Is TelsaTra.frmBrowseDialog.LocalFamilyItem)
                    If family Is Nothing Then
                        If brand IsNot Nothing Then dlg.AdvTree1.SelectedNode = brand
                    ElseIf dlg.BrowseList.Items.Count = 0 Then
                        dlg.AdvTree1.SelectedNode = family
                    Else
                        t.Stop()
                        listed.AddRange(dlg.BrowseList.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
                        dlg.BrowseList.Items(0).Focused = True
                        dlg.BrowseList.Items(0).Selected = True
                        dlg.btnOK.PerformClick()
                    End If
                End Sub
            t.Start()
            dlg.ShowDialog()

            Assert.Equal({"NL-DL6"}, listed)
            Dim prod = Path.Combine(proj, "products", "NL-DL6")
            Assert.Equal(Path.Combine(prod, "NL-DL6.ies"), dlg.ReturnedFiles.TrimEnd(";"c).Replace("\", "/"))
        End Using
        Dim files = Directory.GetFiles(Path.Combine(proj, "products", "NL-DL6")).Select(AddressOf Path.GetFileName).OrderBy(Function(n) n, StringComparer.Ordinal)
        Assert.Equal({"NL-DL6.ies", "image.png", "model.vmf", "specsheet.pdf", "thumbnail.png"}, files)
        Assert.StartsWith("IESNA:LM-63-2002", File.ReadAllText(Path.Combine(proj, "products", "NL-DL6", "NL-DL6.ies")))
        Assert.Contains("<filename>NL-DL6.ies</filename>", File.ReadAllText(Path.Combine(data, "ProductData", "recent", "Recent.xml")))
    End Sub

    <Fact>
    Public Sub BrandGalleryMarksOnlyMissingBrandsAndReadsTheXmlDatesMonthFirst()
        Dim data = SampleDataCopy(), culture = Threading.Thread.CurrentThread.CurrentCulture
        ' Northlight's database was made 2024-01-10, the XML's 01/10/2024 (month first); Southbeam has no database.
        Dim logo As New IO.MemoryStream
        Using bmp As New Drawing.Bitmap(8, 8)
            bmp.Save(logo, Drawing.Imaging.ImageFormat.Png)
        End Using
        Dim img = "<image>" & Convert.ToBase64String(logo.ToArray()) & "</image>"
        File.WriteAllText(Path.Combine(data, "ProductData", "Brightwave Fixtures.xml"), "<brands><brand name=""Northlight"" acronym=""NL"" datemodified=""01/10/2024"" url="""">" & img &
                          "</brand><brand name=""Southbeam"" acronym=""SB"" datemodified=""01/10/2024"" url="""">" & img & "</brand></brands>")
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-GB")
        Try
            Using dlg As New TelsaTra.frmBrowseDialog With {.AppDataPath = data, .cDataBase = New CYRINO.ProductSelection.ProductDataBase(data), .cLogging = New TelsaTra.clsLog(data),
                .cloudClient = New IXRARIX.CloudServices.ProductDataClient(IXRARIX.CloudServices.ProductDataClient.dataModes.local) With {.CurrentDataMode = IXRARIX.CloudServices.ProductDataClient.dataModes.local},
                .ReportWriter = CType(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(TelsaTra.HTMLReportWriter)), TelsaTra.HTMLReportWriter)}
                dlg.cRecent = New TelsaTra.clsRecentFiles(dlg.BrowseList, Path.Combine(data, "recent") & "/")
                dlg.SetUmbrellaContent()
                Assert.DoesNotContain("available", dlg.lnkShowUpdateSettings.Text)
                dlg.ShowABLNode(dlg.AdvTree1.Nodes(0))
                Assert.Equal({"Northlight", "Southbeam [NOT INSTALLED]"}, dlg.itPnlThumbnails.Items.Cast(Of DevComponents.DotNetBar.BaseItem).Select(Function(i) i.Tooltip))
            End Using
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub AFailedCloudSearchGivesTheSearchBoxBack()
        ' The product data service's default address (.example) never resolves, so the search request fails.
        Using dlg As New TelsaTra.frmBrowseDialog With {.cloudClient = New IXRARIX.CloudServices.ProductDataClient(IXRARIX.CloudServices.ProductDataClient.dataModes.cloud)}
            ' The search's completion is posted to this thread, not to the thread of the process's first control (see
            ' 007's download test).
            Using here As New Control
                here.CreateControl()
                ProductDownloadsTests.PostingTo(here, Sub()
                                                          dlg.SearchProducts_Cloud("downlight")
                                                          For i = 1 To 400
                                                              If dlg.txtCloudSearch.Enabled Then Exit For
                                                              Application.DoEvents() : Threading.Thread.Sleep(50)
                                                          Next
                                                      End Sub)
            End Using
            Assert.True(dlg.txtCloudSearch.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub ACloudSearchWithOneMatchShowsThatPage()
        Dim l As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        l.Start() : Dim port = CType(l.LocalEndpoint, Net.IPEndPoint).Port : l.Stop()
        ' The stand-in is started and stopped on a thread of its own: it leaves an ambient transaction on its thread (see CloudCallTests).
        Dim host As New CloudServer.CloudHost(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CloudServerData"), Path.Combine(Path.GetTempPath(), "s022" & Guid.NewGuid.ToString("N")))
        Dim th As New Threading.Thread(Sub() host.Start(port))
        th.Start() : th.Join()
        Dim page As DevComponents.DotNetBar.LabelItem = Nothing
        Using dlg As New TelsaTra.frmBrowseDialog With {.cloudClient = New IXRARIX.CloudServices.ProductDataClient(IXRARIX.CloudServices.ProductDataClient.dataModes.cloud)}
            ' The client is pointed at the stand-in, whose catalogue has one page named DL4.
            GetType(IXRARIX.CloudServices.ProductDataClient).GetField("_client", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(dlg.cloudClient,
                New IXRARIX.CloudServices.VisualPublicProdData.VisualProductDataServiceSoapClient(New ServiceModel.BasicHttpBinding(), New ServiceModel.EndpointAddress(host.ProductDataURL)))
            Using here As New Control
                here.CreateControl()
                ProductDownloadsTests.PostingTo(here, Sub()
                                                          dlg.SearchProducts_Cloud("DL4")
                                                          For i = 1 To 400
                                                              page = dlg.itPnlThumbnails.Items.OfType(Of DevComponents.DotNetBar.LabelItem).FirstOrDefault(Function(it) it.Text = "DL4")
                                                              If page IsNot Nothing AndAlso page.Image IsNot Nothing Then Exit For
                                                              Application.DoEvents() : Threading.Thread.Sleep(50)
                                                          Next
                                                      End Sub)
            End Using
        End Using
        th = New Threading.Thread(Sub() host.Dispose())
        th.Start() : th.Join()
        Assert.NotNull(page?.Image)
    End Sub

    <Fact>
    Public Sub SavingADatabaseProductKeepsTheFileBytes()
        Dim data = SampleDataCopy(), proj = Path.Combine(data, "proj")
        Dim blob = Text.Encoding.GetEncoding("iso-8859-1").GetBytes("IESNA:LM-63-2002" & vbLf & "[LUMINAIRE] Encastr" & ChrW(233) & vbLf)
        Using con As New Data.SQLite.SQLiteConnection("Data Source=" & Path.Combine(data, "ProductData", "Northlight_sqlite.db") & ";Version=3;"), cmd As New Data.SQLite.SQLiteCommand("UPDATE Photometry SET FileBlob = @b", con)
            con.Open()
            cmd.Parameters.AddWithValue("@b", blob)
            cmd.ExecuteNonQuery()
        End Using
        Using dlg As New TelsaTra.frmBrowseDialog With {.AppDataPath = data & "/", .cDataBase = New CYRINO.ProductSelection.ProductDataBase(data)}
            dlg.SelectedItems.Add(New TelsaTra.frmBrowseDialog.PhotometricItem With {.GUID = SampleGuid, .Manufac = "Northlight", .LumCat = "NL-DL6", .fileSource = TelsaTra.frmBrowseDialog.FileSources.localDB})
            Call New TelsaTra.clsMangeFiles(proj & "/").CreateResultsFile(dlg, Nothing)
        End Using
        Assert.Equal(blob, File.ReadAllBytes(Path.Combine(proj, "products", "NL-DL6", "NL-DL6.ies")))
    End Sub

    <Fact>
    Public Sub SortsBrowseListTextsByTheirNumbers()
        ' A list sorted "descending" compares x with y, so smaller values come first.
        Dim lv As New ListView With {.Sorting = SortOrder.Descending}
        lv.Items.AddRange({New ListViewItem("A1"), New ListViewItem("A10"), New ListViewItem("12a"), New ListViewItem("12b")})
        Dim cmp As New TelsaTra.ListViewItemComparer(0, lv)
        Assert.True(cmp.Compare(lv.Items(0), lv.Items(1)) < 0)
        Assert.True(cmp.Compare(lv.Items(2), lv.Items(3)) < 0)
        Dim ids As New ListView With {.Sorting = SortOrder.Descending}
        ids.Items.AddRange({New ListViewItem("123456789"), New ListViewItem("123456790")})
        Assert.True(New TelsaTra.ListViewItemComparer(0, ids).Compare(ids.Items(0), ids.Items(1)) < 0)
    End Sub
End Class
