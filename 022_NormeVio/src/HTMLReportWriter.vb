Imports System.Text
Imports System.Xml
Imports PhotometryTELDENO.Enums
Imports System.Data.SqlServerCe
Imports System.IO
Imports System.Drawing.Imaging
Imports IXRARIX.CloudServices
Public Class HTMLReportWriter
    Private frm As frmBrowseDialog
    Private cc As PhotometryTELDENO.PhotomTeldeno
    Private m_FormFont As Font = SystemFonts.MenuFont
    Private tempDir As String
    ''' <summary>
    ''' The temp directory is joined straight onto file names later (tempDir &amp; "Thumbnail_…png",
    ''' tempDir &amp; guid &amp; "_img1.png"), with no separator added, so the value passed here
    ''' must already end with a backslash. The browse form supplies the font used in the generated
    ''' CSS and the database, cloud and link controls the writers use. The license check and image
    ''' styling run once, before any report can parse or draw.
    ''' </summary>
    Public Sub New(ByVal tempDirectory As String, ByVal fBrowser As frmBrowseDialog)
        tempDir = tempDirectory
        frm = fBrowser
        ' This replaces the MenuFont default, so the page's font-family in WriteInlineStyles
        ' follows the browse form's font.
        m_FormFont = frm.Font
        ' One parser instance serves every report from this writer. Each ParseFile or
        ' ParseFileFromString call replaces what cc.DataClass holds, so a report must parse before
        ' it reads DataClass or draws plots.
        cc = New PhotometryTELDENO.PhotomTeldeno
        cc.ValidateLicenseGUID("{LICENSE-GUID-PLACEHOLDER}")
        SetImageStyles(cc)
    End Sub
    Public Enum ReportTypes
        Indoor
        Outdoor
        Flood
    End Enum
    ''' <summary>
    ''' Builds the HTML preview for one photometric item. A local file is parsed first. Then the
    ''' item's GUID selects database data, or its PhotometryID selects cloud data. Failing both, the
    ''' folder is checked for info.xml. Whichever source supplies data fills the shared cc parser,
    ''' and the keyword table, plots and product image are all drawn from it. Errors in a required
    ''' step return a standalone error page instead of the report.
    ''' </summary>
    Public Function WritePhotometryReport(ByVal photom As frmBrowseDialog.PhotometricItem) As String
        If Not (IsNothing(photom.BrandAcronym)) Then
            'do not write preview report for VL files
            If photom.BrandAcronym.StartsWith("VL_") Then Return ""
        End If

        Dim info As New StringBuilder
        Dim rType As ReportTypes = ReportTypes.Outdoor
        Dim imageFile As String
        Dim bGotCloudInfo As Boolean = False
        Dim bLocalFileFound As Boolean = False
        Dim guid As String = ""
        Dim bEnableCloudLinks As Boolean = False
        Dim thumbPath As String = ""
        Dim webpage As String = ""
        Dim website As String = ""
        Dim specID As Integer = -1
        Dim modelID As Integer = -1
        Dim cat As String = ""
        Dim cloudUtil As Boolean = False

        Try
            info.AppendLine(WriteInlineStyles)

            'Try to read a local file
            Try
                ' Parsing a local file marks bLocalFileFound. The database branch below then only
                ' supplies images and links and does not re-parse. The random GUID gives the temp
                ' plot images a name even when no record GUID exists.
                If System.IO.File.Exists(photom.File) Then
                    cc.ParseFile(photom.File, True, True)
                    guid = System.Guid.NewGuid.ToString
                    bLocalFileFound = True
                End If

            Catch ex As Exception
                'local parsing failed.  Catch for possible sen file or whatever file gets stored in sytem.
                If photom.File.ToLower.EndsWith(".sen") OrElse photom.File.ToLower.EndsWith(".sky") Then
                    ' Only .sen and .sky files get this fallback card. It reads LUMCAT, INFOLINK
                    ' and LUMINAIRE from whatever cc.DataClass holds after the failed parse. Any
                    ' other extension returns the error page below.
                    Dim sName = cc.DataClass.KeyWords.LUMCAT
                    Dim infolink = cc.DataClass.KeyWords.INFOLINK
                    info.AppendLine("<table border='0' width='100%' cellpadding=4><tr>")
                    ' webpage is still its initial empty value at this point, so the lookup for
                    ' image.jpg, then image.png, beside the file always runs.
                    If webpage = "" Then
                        Dim dir = System.IO.Path.GetDirectoryName(photom.File)
                        webpage = dir & "\image.jpg"
                        If Not IO.File.Exists(webpage) Then webpage = dir & "\image.png"
                        If IO.File.Exists(webpage) Then
                            info.AppendLine("<td width=100 valign=top align=left>")
                            info.AppendLine("<img class=image width=96 src='" & System.Net.WebUtility.HtmlEncode(webpage) & "'>")
                            info.AppendLine("</td>")
                        End If
                    End If
                    info.AppendLine("<td align='top'><b>" & System.Net.WebUtility.HtmlEncode(sName) & "</b><br><br>")
                    info.AppendLine(System.Net.WebUtility.HtmlEncode(cc.DataClass.KeyWords.LUMINAIRE) & "<br>")
                    If infolink <> "" Then
                        Dim txt = "Spec Sheet"
                        info.AppendLine("<br>For complete product information, see the <a target='_self' href='" & System.Net.WebUtility.HtmlEncode(infolink) & "'>specification sheet</a>.")
                    End If
                    info.AppendLine("</td></tr></table>")
                    Return info.ToString
                Else
                    Return WriteHTMLError("Preview: Cannot parse photometric file '" & photom.File & "'.", ex.Message)
                End If

            End Try

            If photom.GUID <> "" Then
                Dim noDBConnection = True
                Dim conDB As SqlCeConnection = Nothing
                Dim objDR As SqlCeDataReader = Nothing
                Try
                    'FILTERING: Use photom's brand acronym and photom GUID
                    conDB = frm.cDataBase.GetDBConnection(photom.Manufac)
                    ' This flag turns false only after a connection is obtained. The catch below
                    ' uses it to tell a missing database runtime apart from a query or parse
                    ' failure.
                    noDBConnection = False
                    Dim sql = "SELECT Photometry.FileBlob, Photometry.FamilyID, Photometry.ImageSmallID, Photometry.BrandAcronym, Photometry.SpecSheetID, Photometry.ModelID, Photometry.ReportType, Photometry.ApplicationType, Brands.BrandImage, Structure.Family, Structure.ThumbnailID, Structure.Website, Files.FileBlob as ImageFileBlob, Files.FileID " &
               "FROM Photometry " &
               "LEFT JOIN Brands ON Photometry.BrandAcronym = Brands.Acronym " &
               "LEFT JOIN Structure ON Photometry.FamilyID = Structure.FamilyID " &
               "LEFT JOIN Files ON Photometry.ImageSmallID = Files.FileID " &
               "WHERE Photometry.GUID = @guid"
                    Dim cmd As New SqlCeCommand(sql, conDB)
                    cmd.Parameters.AddWithValue("@guid", photom.GUID)
                    objDR = cmd.ExecuteReader
                    ' The result of Read is not checked. If no row matches the GUID, the column
                    ' reads below throw, and control lands in the catch.
                    objDR.Read()
                    thumbPath = tempDir & objDR("BrandAcronym").ToString.Trim & ".png"
                    ' The product image is cached in the temp folder under the family and
                    ' thumbnail IDs. For example, FamilyID 12 with ThumbnailID 40 gives tempDir &
                    ' "Thumbnail_12_40.png". Later previews of the same family reuse the file
                    ' instead of decoding the blob again.
                    webpage = tempDir & "Thumbnail_" & photom.FamilyID & "_" & objDR("ThumbnailID").ToString & ".png"
                    ' A null SpecSheetID or ModelID becomes "" through ToString, and CInt("")
                    ' throws. That sends the whole database step to the catch.
                    specID = CInt(objDR("SpecSheetID").ToString)
                    modelID = CInt(objDR("ModelID").ToString)
                    website = objDR("Website").ToString
                    cat = objDR("Family").ToString

                    ' The image blob is decoded and written as PNG only when no cached file
                    ' exists. A missing or undecodable blob clears webpage rather than failing the
                    ' report.
                    If Not (File.Exists(webpage)) Then
                        Try
                            Dim imgbytes() As Byte = DirectCast(objDR("ImageFileBlob"), Byte())
                            Dim memstream = New MemoryStream(imgbytes, 0, imgbytes.Length)
                            memstream.Write(imgbytes, 0, imgbytes.Length)
                            ' The stream is rewound so Image.FromStream decodes from the first
                            ' byte.
                            memstream.Position = 0
                            Dim img As Image = Image.FromStream(memstream, True)
                            img.Save(webpage, ImageFormat.Png)
                        Catch ex As Exception
                            webpage = ""
                        End Try

                    End If
                    'check for db image
                    If Not (File.Exists(webpage)) Then webpage = ""

                    'Get photomtric information
                    If bLocalFileFound = False Then
                        'Load db photometric information
                        Dim fileContent As String
                        ' The stored photometry blob is decoded as ASCII text and then parsed
                        ' exactly as a file would be.
                        Try
                            Dim asciiData As New System.Text.ASCIIEncoding
                            fileContent = asciiData.GetString(DirectCast(objDR("FileBlob"), Byte()))
                        Catch ex As Exception
                            Return WriteHTMLError("Preview: Cannot load database file.", "File content for '" & photom.LumCat & "' is empty.")
                        End Try

                        Try
                            cc.ParseFileFromString(fileContent, True, True)

                        Catch ex As Exception
                            Return WriteHTMLError("Preview: Cannot parse database file.", "File content for '" & photom.LumCat & "' is empty.")
                        End Try
                    End If

                    ' From here on, temp plot names use the record GUID instead of the random one,
                    ' and bGotCloudInfo enables the link bar.
                    guid = photom.GUID
                    bGotCloudInfo = True
                    conDB.Close()
                    objDR.Close()
                Catch ex As Exception
                    ' When a local file was already parsed, a database failure is tolerated. The
                    ' report continues with local data and no link bar. Without a local file, the
                    ' error page is returned.
                    bGotCloudInfo = False
                    'check for database
                    If bLocalFileFound = False Then
                        If noDBConnection Then
                            Return WriteHTMLError("Preview: Cannot find database runtime.", ex.Message)
                        Else
                            Return WriteHTMLError("Preview: Cannot parse photometric file from database: '" & photom.LumCat & "'.", ex.Message)
                        End If
                    End If
                Finally
                    ' The Finally closes the reader and connection again on every path, including
                    ' early returns and exceptions.
                    If objDR IsNot Nothing Then objDR.Close()
                    If conDB IsNot Nothing Then conDB.Close()
                End Try

            ElseIf photom.PhotometryID > 0 Then
                ' VL_UVC items get only a four-row text table from the item's own fields. No
                ' parsing, plots or links are produced for them.
                If (photom.BrandAcronym.StartsWith("VL_UVC")) Then
                    'basic information report
                    info.AppendLine("<table border='0'><tr><td valign='top'>")
                    If Not (String.IsNullOrEmpty(photom.Manufac)) Then info.AppendLine("<tr><td class='bName'>Manufacturer: </td><td class='bValue'>" & System.Net.WebUtility.HtmlEncode(photom.Manufac) & "</td></tr>")
                    info.AppendLine("<tr><td class='bName'>Catalog: </td><td class='bValue'>" & System.Net.WebUtility.HtmlEncode(photom.LumCat) & "</td></tr>")
                    info.AppendLine("<tr><td class='bName'>Description: </td><td class='bValue'>" & ToMultiLine(System.Net.WebUtility.HtmlEncode(photom.Luminaire)) & "</td></tr>")
                    info.AppendLine("<tr><td class='bName'>Distribution: </td><td class='bValue'>" & System.Net.WebUtility.HtmlEncode(photom.Distribution) & "</td></tr>")
                    info.AppendLine("</table>")
                    Return info.ToString
                End If

                ' Cloud path: fetches the photometry record by ID. A Nothing result returns an
                ' "not available" error page.
                Dim pData = frm.cloudClient.GetPhotometryFileByID(photom.PhotometryID, photom.BrandAcronym, "")
                If Not (IsNothing(pData)) Then
                    'load photometry
                    Dim fileContent As String
                    Try
                        Dim asciiData As New System.Text.ASCIIEncoding

                        fileContent = asciiData.GetString(pData.FileBlob)

                    Catch ex As Exception
                        Return WriteHTMLError("Preview: Cannot load database file.", "File content for '" & photom.LumCat & "' is empty.")
                    End Try

                    Try
                        cc.ParseFileFromString(fileContent, True, True)
                    Catch ex As Exception
                        Return WriteHTMLError("Preview: Cannot parse database file.", "File content for '" & photom.LumCat & "' is empty.")
                    End Try

                    ' Cloud data fills the same variables the database path uses. However,
                    ' ImageURL becomes the image source directly, and cloudUtil switches the link
                    ' bar to cloud-style links.
                    thumbPath = tempDir & pData.BrandAcronym & ".png"
                    modelID = pData.CADModelID
                    webpage = pData.ImageURL
                    website = pData.WebsiteURL
                    cat = pData.Webpage

                    bGotCloudInfo = True
                    cloudUtil = True
                    ' The photometry ID doubles as the temp image name prefix. For example, ID 315
                    ' gives "315_img1.png".
                    guid = CStr(photom.PhotometryID)
                Else
                    Return WriteHTMLError("Preview: Photometry for " & photom.LumCat & " not available.", "")
                End If
            Else
                ' Neither a GUID nor an ID is available, so only the folder's info.xml is
                ' consulted. That call just resets the product link label on the form.
                CheckForSmartFolder(IO.Path.GetDirectoryName(photom.File))

            End If

            ' When no source provided an image, image.jpg and then image.png beside the
            ' photometric file are tried. If neither exists, webpage ends empty, and no image
            ' column is written.
            If webpage = "" Then
                If Not (String.IsNullOrEmpty(photom.File)) Then
                    Dim dir = System.IO.Path.GetDirectoryName(photom.File)
                    webpage = dir & "\image.jpg"
                    If Not File.Exists(webpage) Then webpage = dir & "\image.png"
                End If
                If Not (IO.File.Exists(webpage)) Then webpage = ""
            End If

            'Verify if the temporary directory for storing files is available
            Try
                ' The temp folder is created on demand. A failure is appended as an error block
                ' and the report carries on, though the image writes below will then fail
                ' individually.
                If Not IO.Directory.Exists(tempDir) Then
                    IO.Directory.CreateDirectory(tempDir)
                End If
            Catch ex As Exception
                info.AppendLine(WriteHTMLError("Cannot access directory to write temp files." & vbCrLf & tempDir, ex.Message))
            End Try

            Dim sContent As String = ""
            Dim cData As PhotometryTELDENO.DataClass = cc.DataClass
            ' The report type is chosen from the DISTRIBUTION keyword. Anything containing "SC" is
            ' Indoor. Otherwise a value containing "X" that is at most 6 characters long, such as
            ' "6X5", is Flood. All other values, and an empty keyword, are Outdoor.
            If Not (String.IsNullOrEmpty(cData.KeyWords.DISTRIBUTION)) Then
                If cData.KeyWords.DISTRIBUTION.Contains("SC") Then
                    rType = ReportTypes.Indoor
                ElseIf cData.KeyWords.DISTRIBUTION.Contains("X") AndAlso cData.KeyWords.DISTRIBUTION.Length <= 6 Then
                    rType = ReportTypes.Flood
                Else
                    rType = ReportTypes.Outdoor
                End If
            Else
                rType = ReportTypes.Outdoor
            End If

            info.AppendLine("<table border='0' width='100%' cellpadding='0'><tr><td valign='top'>")

            'INFORMATION SECTION
            Dim images = "     "
            ' The link bar is built only when database or cloud data was found. Each link after
            ' the first is prefixed with " | ".
            If bGotCloudInfo = True Then
                Dim linkCat = ""
                Dim linkTitle As String = ""
                Dim prodReportURL = "http://www.product-info.example/Tools/ProductInfo.aspx?get=report&ID=" & photom.PhotometryID
                Dim sTargetCloudLinks = "style='text-decoration: none' target='_self' " & vbCrLf
                ' prodReportURL is never empty, so the Photometric Report link is always the first
                ' entry.
                If prodReportURL <> "" Then
                    linkTitle = "Photometric Report"
                    images = images & "<a " & sTargetCloudLinks & " href='" & prodReportURL & "'>" & linkTitle & "</a>"
                End If

                ' The spec sheet link appears only on the database path. Its href is a
                ' comma-separated token rather than a URL. For example, specID 57, manufacturer
                ' "M" and family "F" give "specsheet, 57, M, F".
                If specID > 0 And cloudUtil = False Then
                    Dim linkSpec As String = "specsheet, " & specID & ", " & photom.Manufac & ", " & cat
                    linkTitle = "Specsheet"
                    images = images & " | <a " & sTargetCloudLinks & " href='" & System.Net.WebUtility.HtmlEncode(linkSpec) & "'>" & linkTitle & "</a>"
                End If
                ' On the database path the model link is a token like the spec sheet one. On the
                ' cloud path the token is replaced by a URL carrying the CAD model ID.
                If modelID > 0 Then
                    Dim mLink As String = "model, " & modelID & ", " & photom.Manufac & ", " & cat
                    linkTitle = "Model"
                    If cloudUtil = True Then mLink = "http://www.product-info.example/Tools/ProductInfo.aspx?get=dwg&id=" & modelID
                    images = images & " | <a " & sTargetCloudLinks & " href='" & System.Net.WebUtility.HtmlEncode(mLink) & "'>" & linkTitle & "</a>"
                End If
                If website <> "" Then
                    linkTitle = "Website"
                    images = images & " | <a " & sTargetCloudLinks & " href='" & System.Net.WebUtility.HtmlEncode(website) & "'>" & linkTitle & "</a>"
                End If
            End If

            info.AppendLine("<table border='0' width='100%'><tr><td valign='top'>")

            ' Every keyword value is HTML-encoded before insertion. Multi-line fields then pass
            ' through ToMultiLine so their line breaks become <br>.
            If Not (String.IsNullOrEmpty(cData.KeyWords.MANUFAC)) Then info.AppendLine("<tr><td class='bName'>Manufacturer: </td><td class='bValue'>" & System.Net.WebUtility.HtmlEncode(cData.KeyWords.MANUFAC) & "</td></tr>")
            info.AppendLine("<tr><td class='bName'>Catalog: </td><td class='bValue'>" & System.Net.WebUtility.HtmlEncode(cData.KeyWords.LUMCAT) & "</td></tr>")
            info.AppendLine("<tr><td class='bName'>Description: </td><td class='bValue'>" & ToMultiLine(System.Net.WebUtility.HtmlEncode(cData.KeyWords.LUMINAIRE)) & "</td></tr>")
            If Not cData.KeyWords.LAMPCAT = "" Then info.AppendLine("<tr><td class='bName'>Lamp Cat: </td><td class='bValue'>" & ToMultiLine(System.Net.WebUtility.HtmlEncode(cData.KeyWords.LAMPCAT)) & "</td></tr>")
            If Not cData.KeyWords.LAMP = "" Then info.AppendLine("<tr><td class='bName'>Lamp: </td><td class='bValue'>" & ToMultiLine(System.Net.WebUtility.HtmlEncode(cData.KeyWords.LAMP)) & "</td></tr>")
            info.AppendLine("<tr><td class='bName'>Lamp Output: </td><td class='bValue'>" & System.Net.WebUtility.HtmlEncode(cData.LampOutputString) & "</td></tr>")
            If Not cData.KeyWords.BALLAST = "" Then info.AppendLine("<tr><td class='bName'>Ballast: </td><td class='bValue'>" & System.Net.WebUtility.HtmlEncode(cData.KeyWords.BALLAST) & "</td></tr>")
            ' The wattage is numeric, so it is inserted without encoding.
            info.AppendLine("<tr><td class='bName' NOWRAP>Input Wattage: </td><td class='bValue'>" & cData.InputWattage & "</td></tr>")
            ' Efficiency is shown only for relative photometry, rounded to a whole percent. For
            ' example, 82.6 is written as 83%.
            If cData.IsAbsolutePhotometry = False Then info.AppendLine("<tr><td class='bName'>Efficiency: </td><td class='bValue'>" & CInt(cData.EfficiencyFromOriginal) & "%</td></tr>")
            If Not cData.KeyWords.DISTRIBUTION = "" Then info.AppendLine("<tr><td class='bName'>Distribution: </td><td class='bValue'>" & System.Net.WebUtility.HtmlEncode(cData.KeyWords.DISTRIBUTION) & "</td></tr>")

            info.AppendLine("</tr></table>")
            info.AppendLine("</td><td valign='top' align='right'>")
            info.AppendLine("<table border='0'>")
            info.AppendLine("<tr><td colspan='3' align='right'>" & images & "</td></tr>")
            info.AppendLine("<tr>")
            Try
                ' Each plot sits in its own Try. If one image fails, an error block takes its
                ' cell, and the other plot and the product image still render.
                imageFile = tempDir & guid & "_img1.png"

                ' The polar plot is rendered to an image and saved as a PNG in the temp folder.
                ' The page then references that file by its local path.
                Dim polarPlotImage = cc.MakeSimplePolarPlotToImage(LegendStyle.Vertical, Color.White, True, True, True, 145, True, True, 290, True)
                If Not (polarPlotImage Is Nothing) Then
                    cc.ImageToFile(polarPlotImage, imageFile)
                    info.AppendLine("<td><img src='" & System.Net.WebUtility.HtmlEncode(imageFile) & "'></td>")
                End If
            Catch ex As Exception
                info.AppendLine(WriteHTMLError("Cannot create plot 1.", ex.Message))
            End Try


            Try
                imageFile = tempDir & guid & "_img2.png"
                Dim lcsGraphImage = cc.MakeSimpleLCSGraphToImage("", True, False, 150, True)
                If Not (lcsGraphImage Is Nothing) Then
                    cc.ImageToFile(lcsGraphImage, imageFile)
                    info.AppendLine("<td><img src='" & System.Net.WebUtility.HtmlEncode(imageFile) & "'></td>")
                End If
            Catch ex As Exception
                info.AppendLine(WriteHTMLError("Cannot create plot 2.", ex.Message))
            End Try

            ' The product image column is added only when one of the earlier sources left a
            ' non-empty image path or URL.
            If Not (String.IsNullOrEmpty(webpage)) Then
                info.AppendLine("<td valign='top' align='left'>")
                info.AppendLine("<br><img class='image' width=96 src='" & System.Net.WebUtility.HtmlEncode(webpage) & "' alt='Product Image'></td>")
            End If
            info.AppendLine("</tr></table></td></tr></table>")

            cData = Nothing

            ' These tags close the html and body opened by WriteInlineStyles at the top of the
            ' report.
            info.AppendLine("</body></html>")

        Catch ex As Exception
            ' Any unexpected failure is appended to the partial HTML built so far. A truncated
            ' report with the message is therefore returned instead of an exception.
            info.AppendLine("Error creating preview report.<br><br>" & System.Net.WebUtility.HtmlEncode(ex.Message))
        End Try

        Return info.ToString
    End Function

    ''' <summary>
    ''' Reads the brand list XML from the database directory and takes the first child of /brands
    ''' whose acronym attribute equals brandAcronym exactly. Only that brand's description and
    ''' website reach the output. Nothing here catches XML load or attribute errors, so they reach
    ''' the caller. An unmatched acronym yields an empty description and an empty link.
    ''' </summary>
    Public Function WriteBrandContent(ByVal brandName As String, ByVal brandAcronym As String) As String
        'get the image from local database
        Dim info As New StringBuilder
        info.AppendLine(WriteInlineStyles)
        Dim ImagePath As String = ""
        Dim logoURL As String = ""
        Dim website As String = ""
        Dim description As String = ""

        Dim dbInfoPath As String = frm.cDataBase.DBDirectory & frm.cDataBase.DBXMlScriptFileName
        If IO.File.Exists(dbInfoPath) Then
            Dim xmlDoc As New XmlDocument
            xmlDoc.Load(dbInfoPath)

            Dim aNode As XmlNode

            'Load up the manufacturers in the dompayload
            aNode = xmlDoc.SelectSingleNode("/brands")
            For Each node As XmlNode In aNode
                Dim acronym As String = node.Attributes("acronym").Value
                If acronym = brandAcronym Then
                    'create temp image of brand thumbnail
                    ImagePath = tempDir & brandAcronym & ".png"
                    website = GetElementValue("website", node)
                    description = GetElementValue("description", node)
                    If website.Contains("http://") = False Then website = "http://" & website
                    Dim IMGImage As Image = Nothing
                    IMGImage = GetImageFromXMLString(GetElementValue("image", node))
                    Exit For
                End If
            Next
        End If

        info.AppendLine("<table border=0 width=100% cellpadding=4><tr><td><br>" & ToMultiLine(description) & "<br><br><a target='_self' href='" & System.Net.WebUtility.HtmlEncode(website) & "'>Visit our website</a></td></tr></table>")

        Return info.ToString
    End Function


    ''' <summary>
    ''' Builds a brand card from cloud data. The name is HTML-encoded, but the description only goes
    ''' through ToMultiLine, so markup in it renders. The logo column, and the website link inside
    ''' it, appear only when LogoURL is set.
    ''' </summary>
    Public Function WriteCloudBrandContent(ByVal brand As VisualPublicProdData.brandItem) As String
        'get the image from local database
        Dim info As New StringBuilder
        info.AppendLine(WriteInlineStyles)
        info.AppendLine("<table border=0 width=100% cellpadding=4><tr><td><b>" & System.Net.WebUtility.HtmlEncode(brand.BrandName) & "</b><br><br>" & ToMultiLine(brand.Description) & "</td>")

        If Not String.IsNullOrEmpty(brand.LogoURL) Then
            info.AppendLine("<td valign='top' align='center' width='200'><img width='200' alt='" & System.Net.WebUtility.HtmlEncode(brand.BrandName) & "' src='" & System.Net.WebUtility.HtmlEncode(brand.LogoURL) & "'><br><br>")
            If Not (String.IsNullOrEmpty(brand.WebSite)) Then
                info.AppendLine("<a target='_self' href='" & System.Net.WebUtility.HtmlEncode(brand.WebSite) & "'>Product website</a>")
            End If
            info.AppendLine("</td>")
        End If
        info.AppendLine("</tr></table>")
        Return info.ToString
    End Function


    ''' <summary>
    ''' Builds a series card from cloud data. Series with no brand acronym, or with a VL_ acronym,
    ''' produce an empty string instead of a page.
    ''' </summary>
    Public Function WriteCloudWebpageContent(ByVal wp As VisualPublicProdData.seriesDetails) As String
        'get the image from local database
        If String.IsNullOrEmpty(wp.BrandAcronym) Then Return ""
        If wp.BrandAcronym.StartsWith("VL_") Then Return ""

        Dim info As New StringBuilder
        info.AppendLine(WriteInlineStyles)
        info.AppendLine("<table border=0 width=100% cellpadding=4><tr>")
        info.AppendLine("<td valign='top'><b>" & System.Net.WebUtility.HtmlEncode(wp.SeriesName) & "</b><br><br>")

        'if blank description, set to shortdescription. If both blank don't add this to info.

        Dim sDescriptionAdded As Boolean = False
        ' The full description is used unless it is empty or mentions "Specification Sheets" or
        ' "discontinued". In that case the short description stands in. For example, a description
        ' reading "See Specification Sheets" falls back to the short description. If both are
        ' empty, no text is written.
        Dim sDescription As String = ToMultiLine(wp.Description)
        If Not (String.IsNullOrEmpty(sDescription)) AndAlso Not (wp.Description.Contains("Specification Sheets")) AndAlso
           Not (wp.Description.Contains("discontinued")) Then
            sDescriptionAdded = True
            info.AppendLine(sDescription & "<br><br>")
        End If
        sDescription = ToMultiLine(wp.ShortDescription)
        If sDescriptionAdded = False AndAlso Not (String.IsNullOrEmpty(sDescription)) Then info.AppendLine(sDescription & "<br><br>")
        ' Features are appended after the description when present, unencoded, like the
        ' description.
        If Not (String.IsNullOrEmpty(wp.Features)) Then info.AppendLine(ToMultiLine(wp.Features) & "<br><br>")
        info.AppendLine("</td>")
        info.AppendLine("<td valign='top' align='center' width='150'>")
        If Not (String.IsNullOrEmpty(wp.Website)) Then
            info.AppendLine("<a target='_self' href='" & System.Net.WebUtility.HtmlEncode(wp.Website) & "'>Product website</a><br><br>")
        End If
        If Not (String.IsNullOrEmpty(wp.ImageURL)) Then
            info.AppendLine("<img width='120' alt='" & System.Net.WebUtility.HtmlEncode(wp.SeriesName) & "' src='" & System.Net.WebUtility.HtmlEncode(wp.ImageURL) & "' alt='Product Image'>")

        End If
        info.AppendLine("</td>")
        info.AppendLine("</tr></table>")

        Return info.ToString
    End Function

    ''' <summary>
    ''' Builds a brand card from a folder layout. info.xml is taken from the given folder or,
    ''' failing that, from brandPath. Its website and pdf entries also drive the form's product link
    ''' label. The brand image is searched for up the folder tree and shown on frm.DalleNia.
    ''' </summary>
    Public Function WriteBrandContentFromDBFolder(ByVal thisPath As String, ByVal brandName As String, ByVal brandPath As String) As String
        'get the image from local database
        thisPath = AddBackSlash(thisPath)
        Dim info As New StringBuilder
        info.AppendLine(WriteInlineStyles)
        Dim ImagePath As String = ""
        Dim website As String = ""
        Dim specsheet As String = ""
        Dim description As String = ""
        Dim barcode As String = ""

        'write the data from the xml file
        Dim infoFile As String = thisPath & "info.xml"
        ' brandPath is concatenated directly with "info.xml", so it must already end with a
        ' backslash.
        If IO.File.Exists(infoFile) = False Then infoFile = brandPath & "info.xml"
        If IO.File.Exists(infoFile) Then


            Try


                Dim xmlDoc As New XmlDocument
                xmlDoc.Load(infoFile)
                Dim node As XmlNode = xmlDoc.SelectSingleNode("/info")

                barcode = GetElementValue("name", node)
                website = GetElementValue("website", node)
                specsheet = GetElementValue("pdf", node)
                description = GetElementValue("description", node)

                Dim infoText As String = ""
                Dim lnk = frm.lnkProdLinks
                ' A missing website element leaves website as Nothing, and Contains then throws.
                ' The empty catch below skips the rest of the link setup, and the card is still
                ' written, without a website.
                If website.Contains("http://") = False Then website = "http://" & website
                If Not (IsNothing(specsheet)) Then
                    If specsheet <> "" AndAlso specsheet.Contains("http://") = False AndAlso specsheet.Contains("https://") = False Then specsheet = "http://" & specsheet
                    ' After the prefix step, website is never empty. The "Visit our website" link
                    ' therefore always covers the first characters of the label.
                    Dim linkString = website
                    lnk.Visible = True
                    lnk.Links.Clear()
                    lnk.Text = ""
                    If Not (String.IsNullOrEmpty(linkString)) Then
                        lnk.Text = "Visit our website"
                        lnk.Links.Add(0, lnk.Text.Length, linkString)
                        lnk.Visible = True
                    End If
                    If specsheet <> "" Then
                        infoText = "View PDF"
                        linkString = specsheet
                        lnk.Text &= " | "
                        ' Link ranges are character offsets into the label text. For example,
                        ' "Visit our website" is 17 characters, and appending " | " makes it 20.
                        ' The PDF link then starts at 20 and spans the 8 characters of "View PDF".
                        lnk.Links.Add(Me.frm.lnkProdLinks.Text.Length, infoText.Length, specsheet)
                        lnk.Text &= infoText
                    End If

                End If
                lnk = Nothing

                node = Nothing
                xmlDoc = Nothing
            Catch ex As Exception

            End Try
        End If

        Dim brandImageURL As String = ""
        Dim searchFolder = thisPath
        Dim bImageExists As Boolean = False
        ' Checks for brand.jpg, then brand.png. The search covers the given folder and up to ten
        ' parent folders, 11 in all, and stops at the first hit.
        For X As Integer = 0 To 10
            brandImageURL = searchFolder & "brand.jpg"
            If IO.File.Exists(brandImageURL) Then
                bImageExists = True
                Exit For
            End If
            brandImageURL = searchFolder & "brand.png"
            If IO.File.Exists(brandImageURL) Then
                bImageExists = True
                Exit For
            End If

            searchFolder = frm.cDataBase.GetOneRemovedDirectoryLevel(searchFolder)
            searchFolder = AddBackSlash(searchFolder)
        Next X

        frm.DalleNia.Visible = bImageExists
        If bImageExists Then
            searchFolder = brandImageURL
            ' The image is loaded from a copy of the file's bytes, so the file on disk is not held
            ' open by the Image.
            frm.DalleNia.Image = Image.FromStream(New MemoryStream(File.ReadAllBytes(brandImageURL)))
        End If

        info.AppendLine("<table border=0 width=100% cellpadding=4><tr>")

        ' ImagePath is always empty here, so the image.jpg or image.png lookup in the folder
        ' always runs.
        If ImagePath = "" Then
            Dim dir = thisPath
            ImagePath = dir & "\image.jpg"
            If Not IO.File.Exists(ImagePath) Then ImagePath = dir & "\image.png"

            If IO.File.Exists(ImagePath) Then
                info.AppendLine("<td width=100 valign=top align=left>")
                info.AppendLine("<img class=image width=120 src='" & System.Net.WebUtility.HtmlEncode(ImagePath) & "'>")
                info.AppendLine("</td>")
            End If
        End If
        ' The name, description and website cell is written only when website is non-empty. The
        ' "name" element fills the bold heading.
        If Not String.IsNullOrEmpty(website) Then info.AppendLine("<td valign=top align=left><b>" & System.Net.WebUtility.HtmlEncode(barcode) & "</b><br>" & ToMultiLine(description) & "<br><br><a target='_self' href='" & System.Net.WebUtility.HtmlEncode(website) & "'>Visit our website</a></td>")

        info.AppendLine("</tr></table>")
        Return info.ToString
    End Function

    ''' <summary>
    ''' Its visible effect is to reset frm.lnkProdLinks to visible, empty and link-free. This
    ''' happens only when info.xml exists in the folder and parses. The website and pdf values it
    ''' reads are not applied to the label.
    ''' </summary>
    Public Sub CheckForSmartFolder(ByVal thisPath As String)
        'get the image from local database
        thisPath = AddBackSlash(thisPath)
        Dim specsheet As String = ""
        Dim website As String = ""

        'write the data from the xml file
        Dim infoFile As String = thisPath & "info.xml"

        If IO.File.Exists(infoFile) Then

            Try

                Dim xmlDoc As New XmlDocument
                xmlDoc.Load(infoFile)
                Dim node As XmlNode = xmlDoc.SelectSingleNode("/info")

                website = GetElementValue("website", node)
                specsheet = GetElementValue("pdf", node)

                Dim infoText As String = ""
                Dim lnk = frm.lnkProdLinks
                If website.Contains("http://") = False Then website = "http://" & website

                Dim linkString = website
                lnk.Visible = True
                lnk.Links.Clear()
                lnk.Text = ""
                lnk = Nothing

                node = Nothing
                xmlDoc = Nothing
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Looks up one family row by FamilyID and shows the brand image on frm.DalleNia. It caches the
    ''' family thumbnail in the temp folder, then writes the name, description and the optional
    ''' Features, Intended Use and Listings sections. A failure anywhere in the lookup appends an
    ''' error block to the styles header.
    ''' </summary>
    Public Function WriteFamilyContent(ByVal brandName As String, ByVal brandAcronym As String, ByVal FamilyID As Integer) As String
        'get the image from local database
        Dim info As New StringBuilder
        info.AppendLine(WriteInlineStyles)
        Dim imagePath As String = ""
        Dim thumbPath As String = ""
        Dim conDB As SqlCeConnection = Nothing
        Dim objDR As SqlCeDataReader = Nothing
        Try

            'use DB to get large image
            conDB = frm.cDataBase.GetDBConnection(brandName)
            ' FamilyID is an Integer, so concatenating it into the SQL yields a plain numeric
            ' literal.
            Dim strSQL As String = "SELECT Structure.Family, Structure.ThumbnailID, Structure.Features,Structure.FamilyDescription, Structure.Website, Structure.IntendedUse, Structure.Listings, Brands.BrandImage, Brands.Acronym, Structure.FamilyID, Files.FileBlob FROM Structure INNER JOIN Brands ON Structure.BrandAcronym = Brands.Acronym LEFT JOIN Files ON Structure.ThumbnailID = Files.FileID WHERE Structure.FamilyID = " & FamilyID
            Dim cmd As New SqlCeCommand(strSQL, conDB)
            objDR = cmd.ExecuteReader
            objDR.Read()
            imagePath = tempDir & objDR("Acronym").ToString.Trim & ".png"
            'create temp image of brand thumbnail
            thumbPath = tempDir & "Thumbnail_" & brandAcronym & "_" & objDR("ThumbnailID").ToString & ".png"
            Try
                Dim imgbytes() As Byte = DirectCast(objDR("BrandImage"), Byte())
                Dim memstream = New MemoryStream(imgbytes, 0, imgbytes.Length)
                memstream.Write(imgbytes, 0, imgbytes.Length)
                memstream.Position = 0
                Dim img As Image = Image.FromStream(memstream, True)

                frm.DalleNia.Image = img
                frm.DalleNia.Visible = True
            Catch ex As Exception
                ' If the brand image cannot be decoded, frm.DalleNia keeps whatever image it
                ' showed before.
                imagePath = ""
            End Try
            'Load up the Family image
            If Not (File.Exists(thumbPath)) Then
                Try
                    Dim imgbytes() As Byte = DirectCast(objDR("FileBlob"), Byte())
                    Dim memstream = New MemoryStream(imgbytes, 0, imgbytes.Length)
                    memstream.Write(imgbytes, 0, imgbytes.Length)
                    memstream.Position = 0
                    Dim img As Image = Image.FromStream(memstream, True)
                    img.Save(thumbPath, ImageFormat.Png)
                Catch ex As Exception
                    thumbPath = ""
                End Try

            End If

            ' Lets the form process pending messages, such as repainting the brand image, before
            ' the rest of the HTML is built.
            System.Windows.Forms.Application.DoEvents()


            info.AppendLine("<table border=0 width=100%><tr><td>")
            info.AppendLine("<b>" & System.Net.WebUtility.HtmlEncode(objDR("Family").ToString.ToUpper) & "</b><br>")
            Dim text As String = objDR("FamilyDescription").ToString
            If text <> "" Then info.AppendLine(ToMultiLine(text))

            text = objDR("Features").ToString
            ' A section is skipped when its text is empty or contains an <img tag. Only plain text
            ' sections are shown.
            If String.IsNullOrEmpty(text) OrElse (text.ToLower.Contains("<img")) Then ' some brands put image markup here
            Else
                info.AppendLine("<div class=bName2><u>Features:</u></div>")
                info.AppendLine("<div class=bValue>" & ToMultiLine(text) & "</div>")
            End If

            text = objDR("IntendedUse").ToString
            If String.IsNullOrEmpty(text) OrElse (text.ToLower.Contains("<img")) Then
            Else
                info.AppendLine("<br><div class=bName2><u>Intended Use:</u></div>")
                info.AppendLine("<div class=bValue>" & ToMultiLine(text) & "</div>")
            End If

            text = objDR("Listings").ToString
            If String.IsNullOrEmpty(text) OrElse (text.ToLower.Contains("<img")) Then
            Else
                info.AppendLine("<br><div class=bName2><u>Listings:</u></div>")
                info.AppendLine("<div class=bValue>" & ToMultiLine(text) & "</div>")
            End If

            ' The thumbnail column is written only when a cached file exists. A failed decode
            ' cleared thumbPath above.
            If Not String.IsNullOrEmpty(thumbPath) AndAlso IO.File.Exists(thumbPath) Then
                info.AppendLine("</td><td valign=top align=right width=110>")
                info.AppendLine("<CENTER><img class=image src='" & System.Net.WebUtility.HtmlEncode(thumbPath) & "' width=120></CENTER>")
            End If

            info.AppendLine("</td></tr>")
            info.AppendLine("</table>")


        Catch ex As Exception
            info.AppendLine(WriteHTMLError("Cannot load family information.", ex.Message))
        End Try
        ' Closing runs in its own Try, with failures ignored. This covers the case where the
        ' connection or reader was never created.
        Try
            conDB.Close()
            objDR.Close()
        Catch ex As Exception

        End Try
        Return info.ToString

    End Function

    ''' <summary>
    ''' Converts stored text into HTML line breaks and symbols. CRLF and the token "~13;~10;" become
    ''' &lt;br&gt;, "~174;" becomes ®, and "~8220;" becomes a straight double quote. For example,
    ''' "A~13;~10;B" becomes "A&lt;br&gt;B". Null, empty and "&lt;P&gt;&lt;/P&gt;" all return "".
    ''' The text is not HTML-encoded here, so callers that need encoding do it first.
    ''' </summary>
    Public Function ToMultiLine(ByVal text As String) As String

        If String.IsNullOrEmpty(text) OrElse text = "<P></P>" Then Return ""
        Dim sReturn As String = Replace(text, vbCrLf, "<br>")
        Try
            sReturn = sReturn.Replace("~13;~10;", "<br>")
            sReturn = sReturn.Replace("~174;", "®")
            sReturn = sReturn.Replace("~8220;", """")

        Catch ex As Exception

        End Try

        Return sReturn
    End Function

    ''' <summary>
    ''' Sets the chart colors the parser uses for later plots, so it must run before any plot is
    ''' drawn. The constructor calls it once. Color_Border is assigned twice, and the later White
    ''' value is the one that stays.
    ''' </summary>
    Public Sub SetImageStyles(ByRef PhotomTELDENO As PhotometryTELDENO.PhotomTeldeno)
        PhotomTELDENO.SessionSettings.Color_Border = Color.LightGray
        PhotomTELDENO.SessionSettings.Color_BottomGradient = Color.White
        PhotomTELDENO.SessionSettings.Color_TopGradient = Color.White
        PhotomTELDENO.SessionSettings.Color_TextData = Color.Black
        PhotomTELDENO.SessionSettings.Color_TextTitle = Color.Black
        PhotomTELDENO.SessionSettings.Color_TextLegend = Color.DarkBlue
        PhotomTELDENO.SessionSettings.Color_BottomGradientGrid = Color.White
        PhotomTELDENO.SessionSettings.Color_TopGradientGrid = Color.White
        PhotomTELDENO.SessionSettings.Color_Gridline = Color.LightGray
        PhotomTELDENO.SessionSettings.Color_Border = Color.White

    End Sub

    ''' <summary>
    ''' Opens every generated page with html, head, CSS and an open body tag. The font family comes
    ''' from m_FormFont. Only the photometry report appends the closing body and html tags.
    ''' </summary>
    Public Function WriteInlineStyles() As String
        Dim info As New StringBuilder
        info.AppendLine("<html>")
        info.AppendLine("<head>")
        info.AppendLine("<meta http-equiv=""X-UA-Compatible"" content=""IE=edge, chrome = 1"" />")
        info.AppendLine("<meta http-equiv=""Content-Type"" content=""text/html; charset=utf-8"" />")
        info.AppendLine("<style>")
        info.AppendLine("body {margin: 5px; background-color: White;FONT-SIZE: 0.7em; overflow: hidden;")
        info.AppendLine("font-family: " & m_FormFont.FontFamily.Name & ";}")
        info.AppendLine("td")
        info.AppendLine("{margin: 0; background-color: White;FONT-SIZE: 11px;")
        info.AppendLine("font-family: " & m_FormFont.FontFamily.Name & ";}")
        info.AppendLine(".image {" & vbTab & "BORDER: none;}")
        info.AppendLine(".bName {color: #425D8C; vertical-align:text-top; text-transform: uppercase;}")
        info.AppendLine(".bValue {color: black; text-transform: uppercase;}")
        info.AppendLine("</style>")
        info.AppendLine("</head>")
        info.AppendLine("<body>")
        Return info.ToString
    End Function
    ''' <summary>
    ''' Returns a full small page, styles included, with the title and message HTML-encoded in dark
    ''' red. It serves both as a page returned on its own and as a block appended inside a report.
    ''' </summary>
    Private Function WriteHTMLError(ByVal title As String, ByVal msg As String) As String
        Dim info As New StringBuilder
        info.AppendLine(WriteInlineStyles)
        info.AppendLine("<font color=darkred><b>" & System.Net.WebUtility.HtmlEncode(title) & "</b></font><br><br><font color=darkred>" & System.Net.WebUtility.HtmlEncode(msg) & "</font>")

        Return info.ToString
    End Function

    ''' <summary>
    ''' Decodes base64 image data. Nothing compares equal to "" in VB, so both Nothing and empty
    ''' input return Nothing. Text that is not valid base64 throws a FormatException to the caller.
    ''' </summary>
    Public Function GetImageFromXMLString(ByVal str As String) As Image
        If str <> "" Then
            Dim memstream As System.IO.MemoryStream = New System.IO.MemoryStream(System.Convert.FromBase64String(str))
            Return Image.FromStream(memstream)
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns the inner text of the first child whose name matches PropertyName, ignoring case.
    ''' For example, "Website" matches &lt;website&gt;. If no child matches, it returns Nothing. A
    ''' Nothing node throws inside the loop, which shows a message box and also returns Nothing.
    ''' </summary>
    Public Function GetElementValue(ByVal PropertyName As String, ByVal Node As XmlNode) As String
        Dim property1 As String = PropertyName.ToLower
        Try
            For Each cNode As XmlNode In Node.ChildNodes
                If cNode.Name.ToLower = property1 Then
                    Return (cNode.InnerText)
                End If
            Next
        Catch ex As Exception
            MsgBox("Cannot load data type at element: " & PropertyName & ", from node: " & If(Node Is Nothing, "", Node.Value) & "." & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, "GetElementValue")
            Return Nothing
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Fixes the width at maxSize, derives the height from the source's height-to-width ratio, and
    ''' lets the two-size overload do the resizing.
    ''' </summary>
    Public Function CreateThumbNail(ByVal inputImage As Image, ByVal maxSize As Integer) As Image
        Dim ThumbWidth As Integer
        Dim ThumbHeight As Integer
        Dim origHeightToWidthRatio As Integer = inputImage.Height / inputImage.Width
        ThumbWidth = maxSize
        ThumbHeight = maxSize * origHeightToWidthRatio

        Return CreateThumbNail(inputImage, ThumbWidth, ThumbHeight)
    End Function

    ''' <summary>
    ''' Scales to fit the given box while keeping the aspect ratio. Landscape sources take
    ''' ThumbWidth, so 400x200 with ThumbWidth 100 gives 100x50. Portrait and square sources take
    ''' ThumbHeight, so 200x400 with ThumbHeight 100 gives 50x100. In the equal-size branches the
    ''' ratio is 1, and the other side is unchanged.
    ''' </summary>
    Public Function CreateThumbNail(ByVal inputImage As Image, ByVal ThumbWidth As Integer, ByVal ThumbHeight As Integer) As Image
        Dim sourceImage As Image = inputImage
        Dim newHeight As Integer
        Dim newWidth As Integer
        If sourceImage.Width > sourceImage.Height Then
            newWidth = ThumbWidth
            If sourceImage.Width > newWidth Then
                newHeight = sourceImage.Height * (newWidth / sourceImage.Width)
            ElseIf sourceImage.Width < ThumbWidth Then
                newHeight = sourceImage.Height * (newWidth / sourceImage.Width)
            Else
                'equal size
                newHeight = sourceImage.Height * (sourceImage.Width / newWidth)
            End If
        Else
            newHeight = ThumbHeight
            If sourceImage.Height > ThumbHeight Then
                newWidth = sourceImage.Width * (newHeight / sourceImage.Height)
            ElseIf sourceImage.Height < ThumbHeight Then
                newWidth = sourceImage.Width * (newHeight / sourceImage.Height)
            Else
                newWidth = sourceImage.Width * (sourceImage.Height / newHeight)
            End If
        End If

        ' A zero-sized source is returned unchanged. Otherwise the source must be a Bitmap, since
        ' DirectCast throws InvalidCastException for other Image types, and it is redrawn with
        ' high-quality bicubic interpolation into a new bitmap.
        If sourceImage.Height > 0 And sourceImage.Width > 0 Then


            Dim oBMPImage As Drawing.Bitmap = DirectCast(sourceImage, Drawing.Bitmap)
            Dim NewBMPImage As New Drawing.Bitmap(newWidth, newHeight)
            Using NewGraphic As System.Drawing.Graphics = Drawing.Graphics.FromImage(NewBMPImage)
                NewGraphic.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.HighQuality
                NewGraphic.CompositingQuality = System.Drawing.Drawing2D.CompositingQuality.HighQuality
                NewGraphic.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic
                NewGraphic.DrawImage(oBMPImage, New System.Drawing.Rectangle(0, 0, NewBMPImage.Width - 1, NewBMPImage.Height - 1))
            End Using
            oBMPImage = Nothing
            Return NewBMPImage
        Else
            sourceImage = inputImage
            Return sourceImage
        End If


    End Function
    ''' <summary>
    ''' Changing this redirects all later temp files. As in the constructor, the value must end with
    ''' a backslash because names are appended directly.
    ''' </summary>
    Public Property TempDirectory() As String
        Get
            Return tempDir
        End Get
        Set(ByVal Value As String)
            tempDir = Value
        End Set
    End Property
End Class
