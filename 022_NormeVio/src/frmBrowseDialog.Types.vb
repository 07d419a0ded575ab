' Declares the record and item shapes used by the browse dialog, the enums that pick lookup
' source, list style, navigation level and view, and the cloud product search. The search locks
' the search box, clears the thumbnail panel and shows progress, then awaits a web page search.
' Matches fill the gallery with brand headers and product items. With no matches it hands off to
' the photometry listing instead. Items still lacking an image after the gallery is first shown
' get it fetched one at a time, so results appear before all images have loaded.
Imports LT.Geolocation
Imports Microsoft.InteropFormTools
Imports LT.Controls
Imports CYRINO.Imaging
Imports Microsoft.Win32
imports System.Xml.Serialization
imports System.IO
Imports LT.CHelpers.MiscFunctions
imports LT.CHelpers
imports DevComponents.DotNetBar.Layout
Imports DevComponents.DotNetBar

Partial Public Class frmBrowseDialog
  Inherits System.Windows.Forms.Form

  ''' <summary>
  ''' fileSource records which FileSources origin the record came from: local database, local file
  ''' or cloud service.
  ''' </summary>
  Public Structure PhotometricItem
    Dim PhotometryID As Integer
    Dim LumCat As String
    Dim Luminaire As String
    Dim Lamp As String
    Dim LampLumens As Single
    Dim Distribution As String
    Dim FileNameOnly As String
    Dim File As String
    Dim GUID As String
    Dim FamilyName As String
    Dim FamilyID As Integer
    Dim BrandAcronym As String
    Dim Manufac As String
    Dim fileSource As FileSources
    Dim BrowseListID As String
    Dim SpecSheet As String
  End Structure

  Public Enum LookupTypes
    DB
    FileSystem
  End Enum

  Public Enum BrowseListStyles
    File
    DBFile
    ThumbNail
    Brands
    Umbrella
  End Enum

  Public Structure Col
    Public key As String
    Public width As Integer
  End Structure


  Public Enum FileSources
    localDB
    localFile
    cloudService
  End Enum


  Public Enum StartUpView
    ABLContent
    LocalFolder
  End Enum

  Public Enum NavLevels
    Brand
    ProductType
    Category
    Files
  End Enum

  Public Enum Views
    Browse
    Search
    Recent
    Brands
    Thumbnails
  End Enum

  Public Structure folderDBUmbrella
    Dim Path As String

  End Structure

  Public Structure folderDBBrandItem
    Dim BrandName As String
    Dim Path As String
    Dim BrandPath As String
  End Structure

  Public Structure folderDBItem
    Dim Path As String
    Dim BrandName As String
    Dim BrandPath As String
  End Structure

  Public Structure UmbrellaItem
    Public Acronym As String
    Public URL As String
    Public LatestDate As Date

  End Structure
  Public Structure LocalBrandItem
    Public isTopLevel As Boolean
    Public Name As String
    Public Acronym As String
    Public URL As String
    Public Image As Image
    Public isInstalled As Boolean
    Public LatestDate As Date
    Public PreviewURL As String
  End Structure
  Public Structure LocalFamilyItem

    Public ID As Integer
    Public Name As String
    Public BrandAcronym As String
    Public Brand As String


    Public FamImage As Image
    Public Thumbnail As Image

  End Structure

  Public Structure LocalImageItem
    Public brandAcronym As String
    Public SeriesID As Integer
    Public Image As Image
  End Structure


#Region "Cloud"



  ''' <summary>
  ''' Async Sub, so callers cannot await it or catch its errors. Only the web page search call is
  ''' guarded, and that path resets the caption and progress and re-enables the box before leaving.
  ''' </summary>
  Public Async Sub SearchProducts_Cloud(search As String)

    ' Blocks a second search while this one awaits. Every exit path below turns the box back on.
    txtCloudSearch.Enabled = False
    otManager.ShowAll(False)
    ClearPreview()
    SwitchViewTab(Views.Thumbnails)
    itPnlThumbnails.Items.Clear()
    itPnlThumbnails.EndUpdate()
    itPnlThumbnails.HorizontalItemAlignment = eHorizontalItemsAlignment.Left
    itPnlThumbnails.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Horizontal
    UISetBrowseCaption("Searching...", "")
    UICaptionProgress(True)


    ' The task is held and awaited inside Try so a failed request is reported through connManager
    ' rather than escaping the Async Sub.
    Dim searchTask = GetSearchWebpagesAsync(search)
    Try
      Await searchTask
    Catch ex As Exception
      UICaptionProgress(False)
      UISetBrowseCaption("", "")
      connManager.SetConnectionError("search results", "", ex)
      txtCloudSearch.Enabled = True
      Exit Sub
    End Try
    ' Reading Result cannot block here because the await above has already completed the task.
    Dim iwebpageList = searchTask.Result



    ' Any matching page builds the gallery; with none the photometry search runs instead.
    If iwebpageList.Count > 0 Then

      Dim prevBrand As String = ""
      For Each page In iwebpageList.ToArray
        ' A header is added whenever the brand differs from the previous page. For brands A, A, B,
        ' A this gives headers A, B, A, so grouping depends on the order the search returns.
        If page.BrandName <> prevBrand Then
          itPnlThumbnails.Items.Add(CreateHeaderItem(page.BrandName))
        End If
        Dim img = GetProductImage(page.WebpageID, page.BrandAcronym)
        itPnlThumbnails.Items.Add(CreateGalleryItem(page.WebpageName, img, page))
        prevBrand = page.BrandName
      Next

      UISetBrowseCaption(GetSearchResultsTitle(search, iwebpageList.Count.ToString), "")
      txtCloudSearch.Enabled = True

      ' Shows the text results first. Missing images are filled in afterwards by the loop below.
      RefreshGallery()
      UICaptionProgress(False)

      ' Walks a copy of Items. The elements come back as Object, so Image and tag are resolved
      ' late-bound.
      For Each item In New System.Collections.ArrayList(itPnlThumbnails.Items)
        If IsNothing(item.Image) AndAlso Not IsNothing(item.tag) Then
          Dim webPage As IXRARIX.CloudServices.VisualPublicProdData.webPageItem = item.tag
          Try
            ' Each missing image is awaited in turn. If a download fails, that item gets the
            ' empty64 placeholder and the loop moves on.
            item.Image = IXRARIX.CloudServices.Common.Imaging.ToImage(Await GetWebpageImageAsync(webPage.WebpageID))
          Catch ex As Exception
            item.Image = My.Resources.empty64
          End Try
        End If
      Next

    Else
      'no webpages show ltlite photometric search result
      UISetBrowseCaption("Searching photometry...", "")
      UICaptionProgress(True)
     ' Only the search text is passed, with the other arguments left empty, zero or Nothing.
     ShowPhotometryListing_Cloud("", "", 0, search, Nothing, "")
    End If

    ' Runs on both branches, so images set in the loop above are redrawn.
    RefreshGallery()

    txtCloudSearch.Enabled = True
  End Sub

#End Region '/Cloud


End Class
