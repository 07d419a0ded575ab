' Builds a tree of product folders and family nodes for one brand from that brand's SQLite
' database, and fetches brand logos from memory, from disk or from a URL.
' FillProductStructure_Local gets a connection from GetDBConnection and reads the brand's
' structure level through BrandStructLevel. It then reads the joined Structure and Files rows and
' nests folders according to that level. The class keeps a single connection in m_Conn, and each
' GetDBConnection call closes and replaces it. GetBrandLogosFromCloud checks the cloudBrandImages
' list first, then a file on disk younger than three days, then a download.
Imports System.Data.SQLite
Imports DevComponents.AdvTree
Imports System.IO
Imports CYRINO.ProductSelection

Public Class clsThreadFillStructure

    Protected mainForm As frmBrowseDialog
    Private isFirstUse As Boolean = True
    Private m_Conn As SQLiteConnection
    ''' <summary>
    ''' Holds logos already loaded, matched by acronym. An entry is added only when the logo file
    ''' exists, so later calls for that acronym return the stored image without touching the disk.
    ''' </summary>
    Public cloudBrandImages As New List(Of frmBrowseDialog.LocalBrandItem)

    Sub New(ByVal myMainForm As frmBrowseDialog)
        Me.mainForm = myMainForm
    End Sub
    Public Function GetDBConnection(ByVal companyName As String, ByVal path As String) As SQLiteConnection
        Try
            Dim connectionString As String
            ' State is a ConnectionState enum used as a Boolean, so only Closed (zero) counts as
            ' false. Errors from closing are swallowed, so a fresh connection is still opened.
            If Not m_Conn Is Nothing AndAlso m_Conn.State Then
                Try
                    m_Conn.Close()
                Catch ex As Exception
                End Try
            End If
            connectionString = mainForm.cDataBase.GetDBConnectionString(companyName.Trim)
            m_Conn = New SQLiteConnection(connectionString)
            m_Conn.Open()
            Return m_Conn
        Catch ex As Exception
            ' The brand name is added to the message; FillProductStructure_Local shows it and
            ' returns Nothing.
            Throw New Exception("Error loading " & companyName & " data. " & ex.Message)
        End Try
    End Function
    Public Function FillProductStructure_Local(ByVal ParentNode As Node, ByVal brand As frmBrowseDialog.LocalBrandItem, ByVal lastFamName As String, ByVal DataDirectory As String) As Node
        Dim pdb As New ProductDataBase(DataDirectory)
        Dim Conn As SQLiteConnection

        Try
            Conn = GetDBConnection(brand.Name, DataDirectory)
        Catch ex As Exception
            mainForm.ShowError("Cannot create product structure. " & ex.Message, Nothing, "")
            Return Nothing
        End Try
        If Conn Is Nothing Then Return Nothing

        ' The level decides where folders hang. At 4 the nesting is product type, then category,
        ' then subcategory. At 3 categories sit at the root with subcategories under them. At 2
        ' only subcategories are added to the root. At 1 each subcategory is added to the category
        ' node and then to ParentNode.
        Dim StructureLevel As Integer = BrandStructLevel(brand.Acronym, Conn)

        ' A folder is started whenever a value differs from the previous row's, so only adjacent
        ' rows share a folder; rows are ordered by ProductType, Category and SubCategory. The inner
        ' join leaves out families whose ThumbnailID has no matching file.
        Dim SQL As String = "SELECT Files.FileBlob, Structure.ProductType, Structure.Category, Structure.SubCategory, Structure.FamilyID, Structure.Family FROM Files INNER JOIN Structure ON Structure.ThumbnailID = Files.FileID Order By ProductType, Category, SubCategory"
        Dim Command As New SQLiteCommand(SQL, Conn)
        Dim oReader As SQLiteDataReader = Command.ExecuteReader()

        Dim ProdType As String
        Dim fam As String
        Dim Cat As String
        Dim subCat As String
        Dim lastProdType As String = ""
        Dim lastFam As String = ""
        Dim CatName As String = ""
        Dim SubCatName As String = ""
        Dim subFamNode As Node = Nothing
        Dim prodNode As Node = Nothing
        Dim catNode As Node = Nothing
        Dim subcatNode As Node = Nothing
        Dim famNode As Node = Nothing
        Dim prodTypeNode As Node = Nothing

        Try
        Do While oReader.Read
            ProdType = oReader("ProductType").ToString.Trim
            Cat = oReader("Category").ToString.Trim
            fam = oReader("Family").ToString
            Try
                ' If reading SubCategory throws, the fixed label "Sub Category" is used.
                subCat = oReader("SubCategory").ToString.Trim
            Catch ex As Exception
                subCat = "Sub Category"
            End Try

            If StructureLevel = 4 Then
                If ProdType <> lastProdType Then
                    prodTypeNode = New Node(ProdType)
                    prodTypeNode.Image = My.Resources.folder_horizontal
                    prodTypeNode.ImageExpanded = My.Resources.folder_horizontal_open
                    prodTypeNode.Tag = "prodtype"
                    ParentNode.Nodes.Add(prodTypeNode)
                    lastProdType = ProdType
                End If
            End If
            ' Example rows (Lights, Indoor), (Lights, Indoor), (Lights, Outdoor) give one category
            ' node holding two subcategory folders, and the first folder gets both Indoor
            ' families.
            If Cat <> CatName Then
                catNode = New Node(Cat)
                catNode.Image = My.Resources.folder_horizontal
                catNode.ImageExpanded = My.Resources.folder_horizontal_open
                catNode.Tag = "cat"
                If StructureLevel = 3 Or StructureLevel = 2 Then
                    If StructureLevel = 3 Then
                        prodTypeNode = catNode
                        ParentNode.Nodes.Add(prodTypeNode)
                    End If
                Else
                    If IsNothing(prodTypeNode) Then
                    Else
                        prodTypeNode.Nodes.Add(catNode)
                    End If
                End If
                CatName = Cat
                ' Clearing the last subcategory forces a new subcategory folder under each new
                ' category, even when the name repeats.
                SubCatName = ""
            End If

            If subCat <> SubCatName Then
                subcatNode = New Node(subCat)
                subcatNode.Image = My.Resources.folder_horizontal
                subcatNode.ImageExpanded = My.Resources.folder_horizontal_open
                subcatNode.Tag = "prodtype"
                If StructureLevel = 2 Then
                    prodTypeNode = subcatNode
                    ParentNode.Nodes.Add(prodTypeNode)
                Else
                    catNode.Nodes.Add(subcatNode)
                End If
                If StructureLevel = 1 Then ParentNode.Nodes.Add(subcatNode)
                SubCatName = subCat
            End If

            famNode = New Node(fam)
            famNode.Image = My.Resources.folder_horizontal
            famNode.ImageExpanded = My.Resources.folder_horizontal_open

            Dim family As New frmBrowseDialog.LocalFamilyItem
            ' FamilyID goes through text before conversion, so a non-numeric value throws. The
            ' Finally block still closes the reader and the connection.
            family.ID = CInt(oReader("FamilyID").ToString)
            family.Name = fam
            family.BrandAcronym = brand.Acronym
            family.Brand = brand.Name

            Dim celData As Byte() = CType(oReader("FileBlob"), Byte())
            ' The stream wraps the blob array itself, so the Write puts identical bytes back in
            ' place.
            Dim celStream As New MemoryStream(celData, 0, celData.Length)
            celStream.Write(celData, 0, celData.Length)
            Dim img As Image = Image.FromStream(celStream, True)


            If Not (img Is Nothing) Then
                ' Only the 24x24 thumbnail is used as the node icon. The full image is kept on the
                ' family item.
                Dim tn As Image = img.GetThumbnailImage(24, 24, Nothing, IntPtr.Zero)


                family.FamImage = img
                family.Thumbnail = tn
                famNode.Image = family.Thumbnail
                famNode.ImageExpanded = family.Thumbnail
            End If

            famNode.Tag = family

            subcatNode.Nodes.Add(famNode)
            lastFam = LCase(fam)
            ' This is a case-sensitive match. Each matching family expands its ancestor folders
            ' and becomes the returned node, so the last match wins.
            If family.Name = lastFamName Then
                Try
                    If Not prodTypeNode Is Nothing Then prodTypeNode.Expand()
                    If Not prodNode Is Nothing Then prodNode.Expand()
                    If Not catNode Is Nothing Then catNode.Expand()
                    subcatNode.Expand()
                    famNode.ExpandAll()
                    subFamNode = famNode
                Catch ex As Exception

                End Try
            End If

        Loop
        ' Removes whatever node is first under ParentNode at this point. If ParentNode has no
        ' children, RemoveAt throws.
        ParentNode.Nodes.RemoveAt(0)
        ParentNode.Expand()
        Finally
        ' Runs even when building the tree fails. This also closes the connection held in m_Conn,
        ' since it is the same object.
        oReader.Close()
        Conn.Close()
        End Try
        Conn = Nothing
        pdb = Nothing
        ' Returns the node of the family named by lastFamName, or Nothing if no row matched.
        Return subFamNode

    End Function
    Private Function BrandStructLevel(ByVal Acronym As String, ByVal Conn As SQLiteConnection) As Integer
        Dim structLevel As String
        Try
            Dim SQL As String = "SELECT StructureLevel FROM Brands Where Acronym = @Acronym"
            Dim Command As New SQLiteCommand(SQL, Conn)
            Command.Parameters.AddWithValue("@Acronym", Acronym)
            Dim oReader As SQLiteDataReader = Command.ExecuteReader()

            ' The result of Read is not checked. An unknown acronym makes the column read throw,
            ' and that error is rewrapped below. A non-numeric level throws at the CInt outside
            ' the Try.
            oReader.Read()
            structLevel = CStr(oReader("StructureLevel"))
            oReader.Close()
            oReader = Nothing

        Catch ex As Exception
            Throw New Exception("Error getting brand structure level. " & ex.Message)
        End Try
        Return CInt(structLevel)
    End Function
    Public Function GetBrandLogosFromCloud(ByVal brandName As String, ByVal acronym As String, ByVal url As String, ByVal tempDir As String) As Image

        GetBrandLogosFromCloud = Nothing
        For Each br As frmBrowseDialog.LocalBrandItem In cloudBrandImages
            If br.Acronym = acronym Then
                Return br.Image
            End If
        Next

        ' tempDir must end with a path separator. The logo is saved as a .jpg named after the
        ' acronym.
        Dim saveName As String = tempDir & "downloads\" & acronym & ".jpg"
        If File.Exists(saveName) Then
            Dim dateCreated As Date = File.GetLastWriteTime(saveName)
            ' Days counts whole days only. A file written 2 days 23 hours ago gives 2 and is
            ' reused; one written 3 days ago is deleted and downloaded again.
            Dim difDays As Integer = (Date.Now - dateCreated).Days
            If difDays <= 2 Then
                ' Image.FromFile keeps the file locked for as long as the image is alive.
                GetBrandLogosFromCloud = Image.FromFile(saveName)
            Else
                File.Delete(saveName)
            End If
        End If
        If Not File.Exists(saveName) Then
            ' If the download reports failure, the function returns Nothing unless an image was
            ' already loaded above.
            If clsThreadFileDownload.DownloadFileFromUrl(url, saveName) Then
                GetBrandLogosFromCloud = Image.FromFile(saveName)
            End If
        End If
        ' The logo is stored in memory even when it came from the disk cache, so the file age is
        ' checked only once per acronym for the life of this object.
        If File.Exists(saveName) Then
            Dim localBrand As New frmBrowseDialog.LocalBrandItem
            localBrand.Acronym = acronym
            localBrand.Image = GetBrandLogosFromCloud
            cloudBrandImages.Add(localBrand)
        End If
    End Function

End Class
