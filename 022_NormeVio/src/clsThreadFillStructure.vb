' Builds a product tree for one brand from its local SQL Server Compact database, and fetches
' brand logos from a URL with a disk and memory cache. GetDBConnection opens the brand's database
' and keeps it in the shared m_Conn field; each call first closes the connection it opened before.
' FillProductStructure_Local obtains that connection, asks BrandStructLevel how many folder levels
' the brand uses, then walks one sorted query and appends folder and family nodes under the given
' parent. GetBrandLogosFromCloud remembers each logo it loads in cloudBrandImages, so a later call
' with the same acronym returns the stored image.
Imports System.Data.SqlServerCe
Imports System.Drawing.Image
Imports Microsoft.InteropFormTools

Public Class clsThreadFillStructure
    Protected mainForm As frmBrowseDialog
    Dim isFirstUse As Boolean = True
    Dim m_Conn As SqlCeConnection
    ''' <summary>
    ''' Filled only by GetBrandLogosFromCloud and searched there by acronym; the first entry with a
    ''' matching acronym wins.
    ''' </summary>
    Public cloudBrandImages As New List(Of frmBrowseDialog.LocalBrandItem)


    ''' <summary>
    ''' The form supplies the connection string source, the status label and error display used
    ''' below.
    ''' </summary>
    Public Sub New(ByVal myMainForm As frmBrowseDialog)
        mainForm = myMainForm
    End Sub

    Public Function GetDBConnection(ByVal companyName As String, ByVal path As String) As SqlCeConnection
        Try
            ' A caller still holding the previously returned connection finds it closed after
            ' this. Errors while closing are ignored so a new connection can still be opened.
            If Not m_Conn Is Nothing Then
                If m_Conn.State <> ConnectionState.Closed Then
                    Try
                        m_Conn.Close()
                    Catch ex As Exception
                    End Try
                End If
            End If

            Dim conStr As String = mainForm.cDataBase.GetDBConnectionString(companyName.Trim)


            Try
                m_Conn = New SqlCeConnection(conStr)
                m_Conn.Open()
            Catch ex As Exception
                ' An open that fails with a message mentioning "upgrade" triggers an in-place
                ' upgrade of the database file, followed by one more open attempt. Any other error
                ' is rethrown and wrapped below with the company name.
                If ex.Message.Contains("upgrade") Then
                    mainForm.Label3.Text = "Initializiing first time product use..."
                    mainForm.UpdateStatusMessage("Initializiing first time product use...")

                    Using oSqlEngine As SqlCeEngine = New SqlCeEngine(conStr)
                        oSqlEngine.Upgrade()
                    End Using
                    ' Processes pending window messages so the status text set above can repaint
                    ' before the retry.
                    Application.DoEvents()
                    m_Conn = New SqlCeConnection(conStr)
                    m_Conn.Open()

                Else
                    Throw ex
                End If
            End Try
            Return m_Conn
        Catch ex As Exception
            Throw New Exception("Error loading " & companyName & " data. " & ex.Message)
        End Try
    End Function

    Public Function FillProductStructure_Local(ByVal ParentNode As DevComponents.AdvTree.Node, ByVal brand As NormeVio.frmBrowseDialog.LocalBrandItem, ByVal lastFamName As String, DataDirectory As String) As DevComponents.AdvTree.Node
        ' Get a list of the Product Types being used from the DB

        Dim db As New CYRINO.ProductSelection.ProductDataBase(DataDirectory)
        Dim con As SqlCeConnection
        ' On failure the error is shown on the form and Nothing is returned, which the caller
        ' cannot tell apart from a run where no family matched lastFamName.
        Try
            con = GetDBConnection(brand.Name, DataDirectory)
        Catch ex As Exception
            mainForm.ShowError("Cannot create product structure. " & ex.Message)
            Return Nothing
        End Try
        If con Is Nothing Then Return Nothing

        ' Get structure levels
        Dim lvl As Integer = Me.BrandStructLevel(brand.Acronym, con)
        Dim sql As String
        ' Only Case Else exists, so every level runs the same query; lvl instead decides where
        ' nodes are attached inside the loop.
        Select Case lvl
            Case Else
                sql = "SELECT Files.FileBlob, Structure.ProductType, Structure.Category, Structure.SubCategory, Structure.FamilyID, Structure.Family FROM Files INNER JOIN Structure ON Structure.ThumbnailID = Files.FileID Order By ProductType, Category, SubCategory"
        End Select

        ' The inner join drops structure rows whose ThumbnailID has no matching file.
        Dim cmd = New SqlCeCommand(sql, con)
        Dim reader As SqlCeDataReader = cmd.ExecuteReader()

        Dim lastProdType As String = ""
        Dim lastFamily As String = ""
        Dim lastCat As String = ""
        Dim lastSubCat As String = ""
        Dim ProdTypeNode As DevComponents.AdvTree.Node = Nothing
        Dim catNode As DevComponents.AdvTree.Node = Nothing
        Dim subCatNode As DevComponents.AdvTree.Node = Nothing
        Dim familyNode As DevComponents.AdvTree.Node = Nothing
        Dim PTNode As DevComponents.AdvTree.Node = Nothing
        Dim thisNode As DevComponents.AdvTree.Node = Nothing

        Dim productType As String = ""
        Dim Fam As String = ""
        Dim cat As String = ""
        Dim subCat As String = ""
        Dim famID As Integer = 0
        Dim subTypeExists As Boolean = False

        Try
        While reader.Read()
            productType = reader("ProductType").ToString().Trim()
            cat = reader("Category").ToString.Trim
            Fam = reader("Family").ToString()

            ' A database null gives an empty string here, not the fallback; the fallback applies
            ' only when reading the column throws.
            Try
                subCat = reader("SubCategory").ToString.Trim
            Catch ex As Exception
                subCat = "Sub Category"
            End Try


            If lvl = 4 Then
                ' Lets get our Product Type's categories
                If productType <> lastProdType Then ' Level 1
                    ' Create the product type parent node
                    PTNode = New DevComponents.AdvTree.Node(productType)
                    PTNode.Image = My.Resources.folder_horizontal
                    PTNode.ImageExpanded = My.Resources.folder_horizontal_open
                    PTNode.Tag = "prodtype"
                    ParentNode.Nodes.Add(PTNode)
                    lastProdType = productType

                End If
            End If

            ' A new folder node is made whenever a value differs from the previous row's, so
            ' grouping depends on rows with equal values arriving together; the query orders by
            ' ProductType, Category and SubCategory.
            If cat <> lastCat Then ' Level 2
                catNode = New DevComponents.AdvTree.Node(cat)
                catNode.Image = My.Resources.folder_horizontal
                catNode.ImageExpanded = My.Resources.folder_horizontal_open
                catNode.Tag = "cat"

                ' Level 3 puts categories directly under ParentNode. Level 2 builds category nodes
                ' but never attaches them, because subcategories take the top slot below. Other
                ' levels hang categories under the current product-type node, when one exists.
                If lvl = 3 Or lvl = 2 Then
                    If lvl = 3 Then
                        PTNode = catNode
                        ParentNode.Nodes.Add(PTNode)
                    End If
                Else
                    If Not IsNothing(PTNode) Then
                        PTNode.Nodes.Add(catNode)
                    End If
                End If
                lastCat = cat
                ' Clearing this forces a fresh subcategory node under every new category. Rows (A,
                ' X, S) then (A, Y, S) give S under X and another S under Y.
                lastSubCat = ""
            End If

            If subCat <> lastSubCat Then 'level 3
                subCatNode = New DevComponents.AdvTree.Node(subCat)
                subCatNode.Image = My.Resources.folder_horizontal
                subCatNode.ImageExpanded = My.Resources.folder_horizontal_open
                subCatNode.Tag = "prodtype"

                If lvl = 2 Then
                    PTNode = subCatNode
                    ParentNode.Nodes.Add(PTNode)
                Else
                    catNode.Nodes.Add(subCatNode)
                End If

                ' Family nodes go under subCatNode at every level, so it is the direct parent of
                ' each family.
                If lvl = 1 Then
                    ParentNode.Nodes.Add(subCatNode)
                End If

                lastSubCat = subCat

            End If

            familyNode = New DevComponents.AdvTree.Node(Fam)
            familyNode.Image = My.Resources.folder_horizontal
            familyNode.ImageExpanded = My.Resources.folder_horizontal_open
            Dim fi As New NormeVio.frmBrowseDialog.LocalFamilyItem
            fi.ID = CInt(reader("FamilyID").ToString())
            fi.Name = Fam
            fi.BrandAcronym = brand.Acronym
            fi.Brand = brand.Name

            Dim arr() As Byte
            arr = reader("FileBlob")
            Dim ms As IO.MemoryStream = New IO.MemoryStream(arr, 0, arr.Length)
            ms.Write(arr, 0, arr.Length)

            ' The stream is left open after loading. The image is kept in the family item.
            Dim fullImage = System.Drawing.Image.FromStream(ms, True)
            If Not fullImage Is Nothing Then
                ' A 24×24 copy becomes the node icon for both collapsed and expanded states, while
                ' the full image stays on the family item.
                Dim thumb As Image = fullImage.GetThumbnailImage(24, 24, Nothing, IntPtr.Zero)

                fi.FamImage = fullImage
                fi.Thumbnail = thumb
                familyNode.Image = fi.Thumbnail
                familyNode.ImageExpanded = fi.Thumbnail
            End If

            ' Family nodes carry the item object in Tag. Folder nodes carry the strings "prodtype"
            ' or "cat", and subcategory folders also use "prodtype".
            familyNode.Tag = fi
            subCatNode.Nodes.Add(familyNode)

            lastFamily = LCase(Fam)
            ' The match against lastFamName is exact and case-sensitive. If several rows match,
            ' the last one becomes the returned node and all their ancestors end up expanded.
            If fi.Name = lastFamName Then
                Try
                    If Not PTNode Is Nothing Then PTNode.Expand()
                    If Not ProdTypeNode Is Nothing Then ProdTypeNode.Expand()
                    If Not catNode Is Nothing Then catNode.Expand()
                    subCatNode.Expand()
                    familyNode.ExpandAll()
                    thisNode = familyNode
                Catch ex As Exception

                End Try
            End If

        End While

        ' The loop only appends nodes, so index 0 is the child that was first before this call
        ' whenever the parent already had children.
        ParentNode.Nodes.RemoveAt(0)
        ParentNode.Expand()

        Finally
        reader.Close()
        con.Close()
        End Try
        con = Nothing
        db = Nothing


        Return thisNode
    End Function

    Private Function BrandStructLevel(Acronym As String, Conn As SqlCeConnection) As Integer
        Dim sql As String = "SELECT StructureLevel FROM Brands Where Acronym = @acronym"
        Dim cmd As New SqlCeCommand(sql, Conn)
        cmd.Parameters.AddWithValue("@acronym", If(Acronym, String.Empty))
        Dim reader As SqlCeDataReader = cmd.ExecuteReader()

        ' Only the first matching row is used. With no row for the acronym, reading the column
        ' throws.
        reader.Read()
        Dim lvl As Integer = CInt(reader("StructureLevel"))

        reader.Close()
        reader = Nothing

        Return lvl

    End Function

    Public Function GetBrandLogosFromCloud(ByVal brandName As String, ByVal acronym As String, url As String, ByVal tempDir As String) As Image
        ' lazy create of a brand logo image if it has not yet been loaded

        'Get image if loaded previously
        Dim thisImage As Image = Nothing
        For Each li As NormeVio.frmBrowseDialog.LocalBrandItem In cloudBrandImages
            If li.Acronym = acronym Then Return li.Image
        Next

        ' tempDir is concatenated directly, so it must end with a path separator.
        Dim fn As String = tempDir & "downloads\" & acronym & ".jpg"
        If IO.File.Exists(fn) Then
            Dim dt As Date = IO.File.GetLastWriteTime(fn)
            ' Age is counted in whole days. A file written 2 days 23 hours ago gives 2 and is
            ' reused; one written 3 days ago is deleted and downloaded again.
            Dim d As Integer = (Date.Now - dt).Days
            If d <= 2 Then
                thisImage = Image.FromFile(fn)
            Else
                IO.File.Delete(fn)
            End If
        End If
        ' Checked again so that both a never-downloaded file and a file just deleted for age
        ' trigger the download.
        If Not IO.File.Exists(fn) Then
            If clsThreadFileDownload.DownloadFileFromUrl(url, fn) Then
                thisImage = Image.FromFile(fn)
            End If
        End If
        ' Caching happens only when a file exists. After a failed download nothing is stored,
        ' Nothing is returned and the next call tries again.
        If IO.File.Exists(fn) Then
            Dim item As New NormeVio.frmBrowseDialog.LocalBrandItem
            item.Acronym = acronym
            item.Image = thisImage
            cloudBrandImages.Add(item)
        End If
        Return thisImage
    End Function

End Class
