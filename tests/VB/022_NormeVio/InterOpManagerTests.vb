Imports System.Drawing
Imports ICSharpCode.SharpZipLib.Zip

' The jobs of the COM wrapper TelsaTra.Interop.InterOpManager, called as its host calls them, on small files made here,
' the sample brand database (022_NormeVio/data) and servers on 127.0.0.1.
Public Class InterOpManagerTests
    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test writes into its own folder under the
    ''' temp path, named by a fresh GUID.
    ''' </summary>
    Private ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "iom" & Guid.NewGuid.ToString("N"))
    Private ReadOnly Iom As New TelsaTra.Interop.InterOpManager

    Public Sub New()
        Directory.CreateDirectory(Dir)
    End Sub

    ''' <summary>
    ''' Writes a blank w x h bitmap as a PNG into the test folder and returns its path. The sizes
    ''' are what the assertions compare against.
    ''' </summary>
    Private Function Png(name As String, w As Integer, h As Integer) As String
        Dim p = Path.Combine(Dir, name)
        Using b As New Bitmap(w, h)
            b.Save(p, Drawing.Imaging.ImageFormat.Png)
        End Using
        Return p
    End Function

    ''' <summary>
    ''' Opens the picture only to read its size. Disposing the bitmap at once releases the file,
    ''' which GDI+ keeps locked while a bitmap made from it is alive.
    ''' </summary>
    Private Function SizeOf(file As String) As Size
        Using b As New Bitmap(file)
            Return b.Size
        End Using
    End Function

    <Fact>
    Public Sub ConvertsImagesAndMakesThumbnails()
        Dim src = Png("a.png", 80, 40)
        Assert.True(Iom.ConvertImagetoJPG(src, Path.Combine(Dir, "a.jpg")))
        Assert.True(Iom.ConvertImagetoPNG(Path.Combine(Dir, "a.jpg"), Path.Combine(Dir, "b.png")))
        ' Expected below: the JPG-to-PNG round trip keeps 80 x 40, this call gives 40 x 20, the
        ' next gives exactly 10 x 12 whatever the source ratio, and the BMP save keeps 80 x 40.
        Assert.True(Iom.CreateThumbnailImage(src, Path.Combine(Dir, "t.png"), 20))
        Assert.True(Iom.CreateThumbnailImageByWidthAndHeight(src, Path.Combine(Dir, "t.bmp"), 10, 12))
        ' The out folder is not made here, so the call must create it for the size check to find
        ' the file.
        Assert.True(Iom.SaveAsBMPImageFile(src, 96, Path.Combine(Dir, "out", "s.bmp"), 1))
        Assert.Equal({New Size(80, 40), New Size(40, 20), New Size(10, 12), New Size(80, 40)},
                     {SizeOf(Path.Combine(Dir, "b.png")), SizeOf(Path.Combine(Dir, "t.png")), SizeOf(Path.Combine(Dir, "t.bmp")), SizeOf(Path.Combine(Dir, "out", "s.bmp"))})
        ' The ratio is kept: width 30 of an 80 x 40 source gives height 30 * 40 / 80 = 15.
        Assert.Equal(New Size(30, 15), Iom.CreateThumbnailImageByWidth(src, 30).Size)
        Assert.True(Iom.GetWindowsDPI() > 0)
    End Sub

    <Fact>
    Public Sub PacksPreviewIntoModelXmlAndReadsModelImages()
        Dim xml = Path.Combine(Dir, "m.xml")
        File.WriteAllText(xml, "<Models><Model><Name>M</Name></Model></Models>")
        Assert.True(Iom.PackImageToXMLFile(xml, Png("p.png", 60, 30), 20))
        ' The preview is read back from m.mod beside m.xml, not from m.xml. It comes back 20 x 10
        ' from the 60 x 30 source, so packing both wrote that file and scaled the picture.
        Assert.True(Iom.GetImageFileFromModelFile(Path.Combine(Dir, "m.mod"), Path.Combine(Dir, "back.png")))
        Assert.Equal(New Size(20, 10), SizeOf(Path.Combine(Dir, "back.png")))

        ' A model file's header (read by 007's ModelFile) carries its preview picture.
        Dim vm = Path.Combine(Dir, "m.vmf"), pic = File.ReadAllBytes(Png("h.png", 40, 20))
        ' Header as written: 8 magic chars, fifteen zero Int32s, the picture length, two zero
        ' Int32s, then the PNG bytes. BinaryWriter writes each Integer as 4 little-endian bytes,
        ' so the picture starts at byte 80.
        Using w As New BinaryWriter(File.Create(vm))
            w.Write("VMODEL01".ToCharArray())
            For i = 1 To 15 : w.Write(0) : Next
            w.Write(pic.Length) : w.Write(0) : w.Write(0) : w.Write(pic)
        End Using
        Assert.True(Iom.CreateModelImage(vm, Path.Combine(Dir, "model.jpg"), 20))
        Assert.Equal(New Size(20, 10), SizeOf(Path.Combine(Dir, "model.jpg")))
    End Sub

    <Fact>
    Public Sub UnpacksProductFilesByGuidListsAndDeletesThem()
        ' A fresh copy of the sample data, so unpacking and deleting never touch the shared
        ' folder.
        Dim data = SampleDataCopy(), proj = Path.Combine(Dir, "proj")
        Dim outDir = Iom.GetProductFilesByGUIDWithProdDir(SampleGuid, "Northlight", proj, data)
        Dim prod = Path.Combine(proj, "PrintEditor", "Products", "NL-DL6")
        ' The returned folder ends in a separator. GetFullPath on both sides makes the slash
        ' styles and the trailing separator compare equal.
        Assert.Equal(Path.GetFullPath(prod & "/"), Path.GetFullPath(outDir))
        Assert.Equal({"image.png", "model.vmf", "specsheet.pdf", "thumbnail.png"}, Directory.GetFiles(prod).Select(AddressOf Path.GetFileName).OrderBy(Function(n) n))
        Assert.Equal("PrintEditor\Products\NL-DL6\thumbnail.jpg", Iom.GetLuminaireThumbnailRef("x\NL-DL6.ies"))

        ' With True the listed files are also deleted. Three names, and of the four unpacked files
        ' only model.vmf is left.
        Dim listed = Iom.GetFilesToDelete(Path.Combine(proj, "PrintEditor"), True).Split(","c)
        Assert.Equal(3, listed.Length)
        Assert.Equal({"model.vmf"}, Directory.GetFiles(prod).Select(AddressOf Path.GetFileName))
        Dim err As String = Nothing
        Assert.True(Iom.DeleteFolder(proj, True, err))
        Assert.False(Directory.Exists(proj))
    End Sub

    <Fact>
    Public Sub DownloadsRevitModelZipAndSkipsEntriesLeavingTheFolder()
        ' ZipOutputStream closes the MemoryStream on dispose. ToArray still returns its bytes
        ' after that.
        Dim zip As New MemoryStream()
        Using z As New ZipOutputStream(zip)
            z.PutNextEntry(New ZipEntry("fam/")) ' a directory entry, as ordinary zips hold
            For Each name In {"fam/lum.rfa", "../outside.rfa"}
                z.PutNextEntry(New ZipEntry(name))
                z.Write({1, 2, 3}, 0, 3)
            Next
        End Using
        Dim srv = ServeOnce("application/zip", zip.ToArray())
        ' A shared setting, pointed at this test's one-shot server.
        CYRINO.ProductSelection.ProductDataBase.ProductInfoURL = srv.Url & "Tools/ProductInfo.aspx"
        Dim dest = Path.Combine(Dir, "dl"), rfa As String = ""
        Assert.True(Iom.DowloadRevitModel(SampleGuid, dest, rfa))
        Assert.Contains("get=rfa&photomguid=" & SampleGuid, srv.Request.Result)
        Assert.Equal(Path.Combine(dest, "fam/lum.rfa"), rfa)
        Assert.Equal({1, 2, 3}, File.ReadAllBytes(rfa))
        ' ../outside.rfa would resolve to the parent of dest, so its absence there shows the entry
        ' was skipped.
        Assert.False(File.Exists(Path.Combine(Dir, "outside.rfa")))
    End Sub

    <Fact>
    Public Sub PolarPlotAndKeywordCallsStayBehindThePhotometryLicence()
        Dim ies = Path.Combine(Dir, "l.ies")
        File.WriteAllText(ies, "IESNA:LM-63-2002" & vbCrLf & "TILT=NONE" & vbCrLf)
        ' Set beforehand so the check below shows that the plot call itself clears it.
        PhotometryTELDENO.modGlobal.IsValidated = True
        ' The wrapper validates with its own placeholder key, which the library refuses.
        Dim ex = Assert.Throws(Of Exception)(Function() Iom.CreatePolarPlotImage(ies, Path.Combine(Dir, "p.jpg"), 100))
        Assert.Contains("License key not found", ex.Message)
        Assert.False(PhotometryTELDENO.modGlobal.IsValidated)
        ' With the licence refused, both keyword calls give an empty string.
        Assert.Equal("", Iom.GetDistributionFromKeyword(ies))
        Assert.Equal("", Iom.GetEfficiencyFromKeyword(ies))
    End Sub

    <Fact>
    Public Sub UploadsPhotometryToTheWSVisualService()
        ' A SOAP reply whose result, 7, is what UploadCloudFile must return.
        Dim reply = "<?xml version=""1.0""?><soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/""><soap:Body>" &
            "<UploadUserPhotometricFileResponse xmlns=""http://tempuri.org/""><UploadUserPhotometricFileResult>7</UploadUserPhotometricFileResult>" &
            "</UploadUserPhotometricFileResponse></soap:Body></soap:Envelope>"
        Dim srv = ServeOnce("text/xml; charset=utf-8", System.Text.Encoding.UTF8.GetBytes(reply))
        TelsaTra.My.MySettings.Default("LT_InteropFileDialog_WSVisual_Service") = srv.Url & "account/services/service.asmx"
        Dim f = Path.Combine(Dir, "u.ies")
        File.WriteAllText(f, "IESNA")
        Assert.Equal(7, Iom.UploadCloudFile(f))
        ' The request carries the file's bytes base64-encoded inside fileBlob.
        Assert.Contains("<fileBlob>" & Convert.ToBase64String(System.Text.Encoding.ASCII.GetBytes("IESNA")) & "</fileBlob>", srv.Request.Result)
    End Sub
End Class
