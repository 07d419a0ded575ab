' Finds per-brand SQLite product databases under a ProductData folder of the directory passed to
' the constructor, opens connections to them, and writes files stored in them (thumbnails, images,
' spec sheets, models) to disk. GetDBConnection is the hub: it closes the connection this instance
' last opened, opens a new one for the brand, and reads the brand's Compatibility value, deleting
' the database file when it is below the required level. Brand-name overloads open a connection
' through GetDBConnection and close it themselves, while connection overloads leave the caller's
' connection open. UnPackFileAndCache tries a cached download first, then the stored blob, then a
' web download through the product-info service.
Imports System.Data.SQLite
Imports System.Net
Imports System.IO

Public Class ProductDataBase
    ''' <summary>
    ''' Suffix put between the brand name and ".db", e.g. brand "Brand1" gives "Brand1_sqlite.db";
    ''' being a public field, changing it changes every database and script file name built
    ''' afterwards.
    ''' </summary>
    Public dbFileTypeTag As String = "_sqlite"
    Const m_ext As String = ".db"
    ''' <summary>
    ''' Minimum Compatibility value a brand's Brands row must hold: 2 or more is compatible, so a
    ''' value of 1 makes GetDBConnection delete the database file.
    ''' </summary>
    Const m_comp As Integer = 2
#Region "Global Declarations Code"
    Public Enum BrandStatusTypes As Integer
        Ready = 0 'Good to go, connect to database
        NotInstalled = 1 'Database not installed
        NeedsUpdate = 2 'Database needs to be updated
    End Enum

    ''' <summary>
    ''' Filled by GetDBProperties; when the Brands row is missing or unreadable the fields keep
    ''' their defaults, so isCompatible stays False.
    ''' </summary>
    Public Structure BrandProps
        Public DateCreated As Date
        Public DateModified As Date
        Public Compatibility As Integer
        Public isCompatible As Boolean
    End Structure
#End Region

#Region "Global Functions Cod"
    ''' <summary>
    ''' Returns an empty string when no file exists for the brand, because GetDBFileName already
    ''' returns "" in that case.
    ''' </summary>
    Public Function GetDBConnectionString(ByVal companyName As String) As String
        Dim dbFilename As String = GetDBFileName(companyName)
        Dim tmpConnStr As String = "Data Source=" & dbFilename & ";Version=3;"
        If Not System.IO.File.Exists(dbFilename) Then Return ""
        Return tmpConnStr
    End Function
    ''' <summary>
    ''' Turns text into a folder or URL segment: slashes, backslashes, spaces, dots, colons and
    ''' semicolons become underscores, apostrophes and at-signs become hyphens, and double quotes,
    ''' asterisks and tabs are removed. Example: " Area Lights/Pole.Top " is trimmed, the slash and
    ''' space become underscores and the dot too, giving "Area_Lights_Pole_Top".
    ''' </summary>
    Public Function RemoveInvalidURLChars(ByVal someText As String, ByVal allowBlankSpace As Boolean) As String
        Dim retStr As String = someText.Trim.Replace("/", "_")
        retStr = retStr.Replace("\", "_")
        retStr = retStr.Replace(" ", "_")
        retStr = retStr.Replace("""", "")
        retStr = retStr.Replace("*", "")
        retStr = retStr.Replace(vbTab, "")
        ' One pass only, before the later replacements, so "___" becomes "__" and underscores made
        ' by later steps are not merged.
        retStr = retStr.Replace("__", "_") 'avoid have double double underscores
        retStr = retStr.Replace("\", "_")
        retStr = retStr.Replace("/", "_")
        retStr = retStr.Replace(".", "_")
        retStr = retStr.Replace("'", "-")
        retStr = retStr.Replace("""", "-")
        retStr = retStr.Replace("@", "-")
        retStr = retStr.Replace(":", "_")
        retStr = retStr.Replace(";", "_")
        If Not allowBlankSpace Then
            retStr = retStr.Replace(" ", "_")
        End If
        Return retStr.Trim
    End Function
    Public Function DBExists(ByVal companyName As String) As Boolean
        Return System.IO.File.Exists(GetDBFileName(companyName))
    End Function
    ''' <summary>
    ''' Builds sPath + name + DBFileType + ".db" and returns "" when that file is absent; DBExists
    ''' then gets False because File.Exists returns False for an empty path.
    ''' </summary>
    Public Function GetDBFileName(ByVal companyName As String) As String
        Dim filename As String = sPath & companyName & DBFileType & m_ext
        If Not System.IO.File.Exists(filename) Then Return ""
        Return filename
    End Function
    ''' <summary>
    ''' Checks a fixed file name directly under sPath, without the DBFileType suffix.
    ''' </summary>
    Public Function GetDBFileName() As String
        Dim filename As String = sPath & "Jalrotra Brands Lighting" & m_ext
        If Not System.IO.File.Exists(filename) Then Return ""
        Return filename
    End Function
    ''' <summary>
    ''' True only when brandName matches one of the thirteen fixed names exactly; surrounding spaces
    ''' or other text give False.
    ''' </summary>
    Public Function isABLBrand(ByVal brandName As String) As Boolean
        Dim ret As Boolean = False
        Select Case brandName
            Case "American Electric Lighting"
                ret = True
            Case "Antique Street Lamps"
                ret = True
            Case "Consumer Product Groups"
                ret = True
            Case "Gotham Architectural Lighting"
                ret = True
            Case "Holophane"
                ret = True
            Case "Holophane UK"
                ret = True
            Case "Hydrel"
                ret = True
            Case "Lithonia Lighting"
                ret = True
            Case "Mark Architectural Lighting"
                ret = True
            Case "Metaloptics"
                ret = True
            Case "Peerless Lighting"
                ret = True
            Case "SpecLight"
                ret = True
            Case "Tersen Lighting"
                ret = True
        End Select

        Return ret
    End Function
    ''' <summary>
    ''' False when no file exists or File.Delete throws; True once the delete returns.
    ''' </summary>
    Public Function DBDelete(ByVal companyName As String) As Boolean
        DBDelete = False
        If Not DBExists(companyName) Then Exit Function
        Try
            IO.File.Delete(GetDBFileName(companyName))
            DBDelete = True
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Downloads synchronously with the current user's network credentials and sets TLS 1.2 on
    ''' ServicePointManager, which affects the whole process; download errors surface as exceptions
    ''' rather than a False result.
    ''' </summary>
    Public Function DownloadFileFromUrl(ByVal url As String, ByVal localFile As String) As Boolean
        If Not IO.Directory.Exists(localFile) Then
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(localFile))
        End If
        Dim client As New WebClient()
        client.Credentials = CredentialCache.DefaultNetworkCredentials
        Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
        client.DownloadFile(url, localFile)
        Return True
    End Function

#End Region

#Region "Dababase Root Directory And File Names"
    ''' <summary>
    ''' Set by Init to "&lt;ProductDirectory&gt;\ProductData\"; every path here is appended to it
    ''' directly, so a value given through DBDirectory must end with a backslash.
    ''' </summary>
    Private sPath As String
    Public Property DBDirectory As String
        Get
            Return sPath
        End Get
        Set(ByVal value As String)
            sPath = value
        End Set
    End Property
    ''' <summary>
    ''' The fixed base name followed by DBRegionTag and DBFileType, e.g. "_sqlite.xml" with the
    ''' default tag.
    ''' </summary>
    Public ReadOnly Property DBXMlScriptFileName() As String
        Get
            Return "Jalrotra Brands Lighting" & DBRegionTag & DBFileType + ".xml"
        End Get
    End Property
    Public ReadOnly Property DBRegionTag() As String
        Get
            Dim regionTag As String = ""
            If Globalization.CultureInfo.CurrentCulture.ToString.Contains("GB") Then
            End If
            Return regionTag
        End Get
    End Property
    Public ReadOnly Property DBFileType() As String
        Get
            Return dbFileTypeTag
        End Get
    End Property

#End Region

#Region "Global Database connection Declarations"
    ''' <summary>
    ''' The one connection this instance owns: each GetDBConnection call closes and replaces it, so
    ''' a connection returned earlier is closed by the next call, and callers must be done with one
    ''' before asking for another.
    ''' </summary>
    Private m_Conn As SQLiteConnection
    Private lstBrand As String = ""
    ''' <summary>
    ''' Set by GetDBConnection on an incompatible or unopenable database and read through
    ''' HasDbConnError.
    ''' </summary>
    Private hasConnError As Boolean = False

#End Region

    ''' <summary>
    ''' Example: key "abc" gives ProductInfoURL &amp; "?get=file&amp;name=abc"; the key is appended
    ''' as is.
    ''' </summary>
    Public Function CreateDownloadURL(ByVal fileKey As String) As String
        Return ProductInfoURL & "?get=file&name=" & fileKey
    End Function
    ''' <summary>
    ''' Address of the product-info service (update script, brand downloads, spec sheets): the
    ''' appSettings key "ProductInfoURL" of the program's .config file, else this machine.
    ''' </summary>
    Public Shared Property ProductInfoURL As String = If(System.Configuration.ConfigurationManager.AppSettings("ProductInfoURL"), "http://127.0.0.1:8080/Tools/ProductInfo.aspx")

    ''' <summary>
    ''' Returns an open connection, or Nothing when the brand's Compatibility is below m_comp, in
    ''' which case the file is deleted and HasDbConnError becomes True. A missing file gives an
    ''' empty connection string, and any exception while opening is rethrown with the brand name in
    ''' the message, so callers must handle both Nothing and exceptions.
    ''' </summary>
    Public Function GetDBConnection(ByVal companyName As String) As SQLiteConnection
        hasConnError = False
        Try
            ' Errors while closing the old connection are ignored so they cannot stop the new one
            ' from opening.
            If Not m_Conn Is Nothing AndAlso Not m_Conn.State = ConnectionState.Closed Then
                Try
                    m_Conn.Close()
                Catch ex As Exception
                End Try
            End If
            Dim cnn As String = GetDBConnectionString(companyName.Trim)
            m_Conn = New SQLiteConnection(cnn)
            m_Conn.Open()

            ' The brand lookup and the delete use the trimmed name, the same one as the file.
            If Not GetDBProperties(companyName.Trim, m_Conn).isCompatible Then
                ' Closed before DBDelete so this instance no longer holds the file it is about to
                ' delete.
                m_Conn.Close()
                m_Conn = Nothing
                DBDelete(companyName.Trim)
                hasConnError = True
            End If
            GetDBConnection = m_Conn
        Catch ex As Exception
            hasConnError = True
            Throw New Exception("Error loading " & companyName & " data. " & ex.Message)
        End Try
    End Function
    Public ReadOnly Property HasDbConnError() As Boolean
        Get
            Return hasConnError
        End Get
    End Property

#Region "For Installed Brands - Properties and Status Codes"
    ''' <summary>
    ''' Goes through GetDBConnection, so an incompatible database is deleted as a side effect; that
    ''' case and a missing database both end in a default BrandProps with isCompatible False,
    ''' because every error is swallowed.
    ''' </summary>
    Public Function GetDBProperties(BrandName As String) As BrandProps
        GetDBProperties = New BrandProps
        Try
            Dim cnn As SQLiteConnection = GetDBConnection(BrandName)
            GetDBProperties = GetDBProperties(BrandName, cnn)
            cnn.Close()
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Reads the first Brands row for the name and leaves conn open. A missing row makes Read
    ''' return False, the column access throws, and the fields keep their defaults; if only
    ''' Compatibility fails to convert, the dates are set but isCompatible stays False.
    ''' </summary>
    Public Function GetDBProperties(BrandName As String, conn As SQLiteConnection) As BrandProps
        Dim dbVersion As New BrandProps
        Dim strSQL As String = "SELECT Created, Modified, Compatibility FROM Brands WHERE Name = @name"
        Dim cmdListToAdd As SQLiteCommand = New SQLiteCommand(strSQL, conn)
        cmdListToAdd.Parameters.AddWithValue("@name", BrandName)
        Dim drProd As SQLiteDataReader = Nothing
        Try
            drProd = cmdListToAdd.ExecuteReader
            drProd.Read()
            dbVersion.DateCreated = (drProd("Created")).ToString
            dbVersion.DateModified = (drProd("Modified")).ToString
            dbVersion.Compatibility = (drProd("Compatibility")).ToString
            ' Example: Compatibility 3 gives True and 1 gives False, against m_comp = 2.
            dbVersion.isCompatible = dbVersion.Compatibility >= m_comp
        Catch ex As Exception
        End Try
        Try
            drProd.Close()
        Catch ex As Exception
        End Try
        GetDBProperties = dbVersion
    End Function
    ''' <summary>
    ''' Returns -1 when no row matches or reading fails; an exception from GetDBConnection (e.g.
    ''' database not installed) is not caught here and reaches the caller.
    ''' </summary>
    Public Function GetPhotomIDByGUID(ByVal BrandName As String, ByVal GUID As String) As Integer
        Dim PhotID As Integer = -1
        Dim conn As SQLiteConnection = GetDBConnection(BrandName)
        Dim strSQL As String = "SELECT PhotometryID FROM Photometry WHERE PhotometryGUID = @guid"
        Dim cmdListToAdd As SQLiteCommand = New SQLiteCommand(strSQL, conn)
        cmdListToAdd.Parameters.AddWithValue("@guid", GUID)
        Dim drProd As SQLiteDataReader = Nothing
        Try
            drProd = cmdListToAdd.ExecuteReader
            drProd.Read()
            PhotID = (drProd("PhotometryID")).ToString
        Catch ex As Exception
        End Try
        Try
            drProd.Close()
        Catch ex As Exception
        End Try
        If Not conn Is Nothing Then conn.Close()
        Return PhotID
    End Function
    ''' <summary>
    ''' Same as the GUID lookup but by LumCat; when several rows share a LumCat, the first row
    ''' returned is used.
    ''' </summary>
    Public Function GetPhotomIDByLumCat(ByVal BrandName As String, ByVal LumCat As String) As Integer
        Dim PhotID As Integer = -1
        Dim conn As SQLiteConnection = GetDBConnection(BrandName)
        Dim strSQL As String = "SELECT PhotometryID FROM Photometry WHERE LumCat = @lumcat"
        Dim cmdListToAdd As SQLiteCommand = New SQLiteCommand(strSQL, conn)
        cmdListToAdd.Parameters.AddWithValue("@lumcat", LumCat)
        Dim drProd As SQLiteDataReader = Nothing
        Try
            drProd = cmdListToAdd.ExecuteReader
            drProd.Read()
            PhotID = (drProd("PhotometryID")).ToString
        Catch ex As Exception
        End Try
        Try
            drProd.Close()
        Catch ex As Exception
        End Try
        If Not conn Is Nothing Then conn.Close()
        Return PhotID
    End Function

    ''' <summary>
    ''' Example: "C:\a\b\" becomes "C:\a\b", the last backslash is at index 4, and "C:\a\" is
    ''' returned; with no backslash LastIndexOf gives -1 and the result is "".
    ''' </summary>
    Public Function GetOneRemovedDirectoryLevel(ByVal dir As String) As String
        Dim tmpDir As String = Me.RemoveBackSlash(dir)
        Dim startInd As Integer = tmpDir.LastIndexOf("\")
        Return tmpDir.Substring(0, startInd + 1)
    End Function
    ''' <summary>
    ''' Example: "C:\a\b\" gives "b"; a string with no backslash is returned whole.
    ''' </summary>
    Public Function GetLastDirectoryLevel(ByVal dir As String) As String
        Dim tmpDir As String = Me.RemoveBackSlash(dir)

        Dim startInd As Integer = tmpDir.LastIndexOf("\")
        Return tmpDir.Remove(0, startInd + 1)
    End Function
    ''' <summary>
    ''' Removes every trailing backslash, e.g. "C:\a\\" gives "C:\a"; otherwise only surrounding
    ''' spaces are trimmed.
    ''' </summary>
    Public Function RemoveBackSlash(ByVal cPath As String) As String
        If cPath.Trim.EndsWith("\") Then
            Return cPath.TrimEnd("\")
        End If
        Return cPath.Trim
    End Function
    ''' <summary>
    ''' Finds the product row, optionally extends the target folder, then writes its thumbnail,
    ''' image, spec sheet and model there. It returns the folder used, or "" when the product row
    ''' cannot be read, and throws a message for the user when the connection or query cannot be set
    ''' up.
    ''' </summary>
    Public Function UnPackExtraFiles(ByVal BrandName As String, ByVal prodDirectory As String, ByVal productGUID As String, ByVal appendDir As Boolean) As String
        Dim retDir As String = "" 'the directory where the files were unpacked
        Dim mfr As String = ""
        Dim fam As String = ""
        Dim strSQL As String = ""
        Dim cnn As SQLiteConnection
        Dim cmdListToAdd As SQLiteCommand
        Dim drProd As SQLiteDataReader = Nothing
        Try
            cnn = GetDBConnection(BrandName)
            If cnn Is Nothing OrElse Not cnn.State = ConnectionState.Open Then Throw New Exception("Cannot retrieve product data from '" & BrandName & "'. Database is not not installed. Open product selection dialog and get latest product data.")
            strSQL = "SELECT Photometry.PhotometryID, Photometry.LumCat, Photometry.Manufac, Structure.Family, Photometry.ImageLargeID, Photometry.ImageSmallID, Photometry.ModelID, Photometry.SpecSheetID FROM Photometry INNER JOIN Structure on Photometry.FamilyID=Structure.FamilyID WHERE Photometry.PhotometryGUID = @id"
            ' Short ids are taken as a numeric PhotometryID rather than a GUID, e.g. "1234"
            ' (length 4) matches PhotometryID.
            If productGUID.Length < 7 Then
                strSQL = "SELECT Photometry.PhotometryID, Photometry.LumCat, Photometry.Manufac, Structure.Family, Photometry.ImageLargeID, Photometry.ImageSmallID, Photometry.ModelID, Photometry.SpecSheetID FROM Photometry INNER JOIN Structure on Photometry.FamilyID=Structure.FamilyID WHERE Photometry.PhotometryID = @id"
            End If
            cmdListToAdd = New SQLiteCommand(strSQL, cnn)
            cmdListToAdd.Parameters.AddWithValue("@id", productGUID.Trim)
        Catch ex As Exception
            Throw New Exception("Product data not found for '" & BrandName & "'. Open product selection and download the latest product data." & Environment.NewLine & Environment.NewLine & "Details: Product id:" & productGUID & ". " & ex.Message)
        End Try
        Try
            ' When no row matches, Read returns False, the first column access throws, and the
            ' outer Catch sets retDir to "".
            drProd = cmdListToAdd.ExecuteReader
            drProd.Read()
            mfr = (drProd("Manufac")).ToString
            fam = (drProd("Family")).ToString
            Dim thumb As Integer, img As Integer, spec As Integer, model As Integer, photid As Integer
            ' Appending "" turns a DBNull into "", and converting that to Integer throws, leaving
            ' 0; photid and thumb share one Try, so a failed photid also leaves thumb at 0.
            Try
                photid = (drProd("PhotometryID") & "")
                thumb = (drProd("ImageSmallID") & "")
            Catch ex As Exception
            End Try
            Try
                img = (drProd("ImageLargeID") & "")
            Catch ex As Exception
            End Try
            Try
                spec = (drProd("SpecSheetID") & "")
            Catch ex As Exception
            End Try
            Try
                model = (drProd("ModelID") & "")
            Catch ex As Exception
            End Try
            If appendDir Then
                ' Example: prodDirectory "C:\Out" and LumCat "AB 12.X" give
                ' "C:\Out\PrintEditor\Products\AB_12_X\".
                prodDirectory = AddBackSlash(prodDirectory) & "PrintEditor\Products\" & Me.RemoveInvalidURLChars(drProd("LumCat"), True) & "\"
            End If
            retDir = prodDirectory
            ' Closed before the file queries below run on the same connection.
            drProd.Close()
            ' Each file has its own Try, so a missing thumbnail does not stop the image, spec
            ' sheet or model.
            Try
                Me.UnpackFile(thumb, "thumbnail", prodDirectory, cnn, False)
            Catch ex As Exception
            End Try
            Try
                Me.UnpackFile(img, "image", prodDirectory, cnn, False)
            Catch ex As Exception
            End Try
            Try
                ' The manufacturer is passed as BrandName, so it names the cache folder, and
                ' AddTrackUrl True sends a spec-sheet download through the product-info service.
                Me.UnPackFileAndCache(spec, "specsheet", prodDirectory, cnn, mfr, fam, photid, True)
            Catch ex As Exception
            End Try
            Try
                Me.UnpackFile(model, "model", prodDirectory, cnn, True)
            Catch ex As Exception
            End Try

        Catch ex As Exception
            retDir = ""
        End Try
        Try
            drProd.Close()
            cnn.Close()
        Catch ex As Exception
        End Try
        Return retDir
    End Function
    ''' <summary>
    ''' Opens its own connection through GetDBConnection, which also closes any connection this
    ''' instance handed out before.
    ''' </summary>
    Public Function UnpackFile(ByVal FileID As Integer, ByVal JustAName As String, ByVal ToDirectory As String, ByVal BrandName As String, ByVal AttemptToDownload As Boolean) As String
        Dim conn As SQLiteConnection = GetDBConnection(BrandName)
        Dim retFile = UnpackFile(FileID, JustAName, ToDirectory, conn, AttemptToDownload)
        conn.Close()
        Return retFile
    End Function
    ''' <summary>
    ''' Writes the Files row's blob to ToDirectory &amp; JustAName &amp; "." &amp; extension, so
    ''' ToDirectory must end with a backslash. Example: "C:\P\", "image" and Extension ".JPG" give
    ''' "C:\P\image.JPG". A failed write returns "", while a failed query or missing row throws with
    ''' a wrapped message.
    ''' </summary>
    Public Function UnpackFile(ByVal FileID As Integer, ByVal JustAName As String, ByVal ToDirectory As String, ByVal conn As SQLiteConnection, ByVal AttemptToDownload As Boolean) As String
        Dim retFileFullName As String = ""
        Try
            Dim strFileSQL As String = "SELECT FileBlob, Extension FROM Files WHERE FileID = '" & FileID & "'"
            Dim fileToAdd As SQLiteCommand = New SQLiteCommand(strFileSQL, conn)
            Dim fileReader As SQLiteDataReader = fileToAdd.ExecuteReader
            fileReader.Read()
            Dim ext As String = fileReader("Extension") & ""
            ext = ext.Replace(".", "")
            retFileFullName = ToDirectory & JustAName & "." & ext 'The full path name of the unpacked file
            Dim FileToDownload As String = Me.DBDirectory & "downloads\"
            Try
                If Not IO.Directory.Exists(ToDirectory) Then
                    IO.Directory.CreateDirectory(ToDirectory)
                End If
                ' A DBNull blob cannot be cast to Byte(), so this throws and the method returns
                ' "".
                Dim image As Byte() = fileReader("FileBlob")
                Dim memStream As New System.IO.FileStream(retFileFullName, IO.FileMode.Create)
                memStream.Write(image, 0, image.Length)
                Dim file As Byte() = New Byte(memStream.Length - 1) {}
                memStream.Read(file, 0, System.Convert.ToInt32(memStream.Length))
                memStream.Flush()
                memStream.Close()
            Catch ex As Exception
                retFileFullName = ""
            End Try
            fileReader.Close()
        Catch ex As Exception
            Throw New Exception("Cannot uppack file from database. " & ex.Message)
        End Try
        Return retFileFullName
    End Function
    Public Function UnPackFileAndCache(ByVal FileID As Integer, ByVal JustAName As String, ByVal ToDirectory As String, ByVal BrandName As String, ByVal Family As String, ByVal PhotomID As Integer, ByVal AddTrackUrl As Boolean) As String
        Dim conn As SQLiteConnection = GetDBConnection(BrandName)
        Dim retFile = UnPackFileAndCache(FileID, JustAName, ToDirectory, conn, BrandName, Family, PhotomID, AddTrackUrl)
        If Not conn Is Nothing Then conn.Close()
        Return retFile
    End Function
    ''' <summary>
    ''' Order of sources: a cached copy under downloads\&lt;brand&gt;\&lt;family&gt;\ named after
    ''' the file name in the row's URL, then the stored blob, then a web download. A successful
    ''' download is also copied into the cache, so later calls take the first branch. Any exception,
    ''' including one from the download, returns "".
    ''' </summary>
    Public Function UnPackFileAndCache(ByVal FileID As Integer, ByVal JustAName As String, ByVal ToDirectory As String, ByVal conn As SQLiteConnection, ByVal BrandName As String, ByVal Family As String, ByVal PhotomID As Integer, ByVal AddTrackUrl As Boolean) As String
        Dim retFileFullName As String = ""
        Try
            Dim strFileSQL As String = "SELECT FileBlob, Extension, URL FROM Files WHERE FileID = " & FileID
            Dim fileToAdd As SQLiteCommand = New SQLiteCommand(strFileSQL, conn)
            Dim fileReader As SQLiteDataReader = fileToAdd.ExecuteReader
            fileReader.Read()
            Dim ext As String = (fileReader("Extension")).ToString & ""
            ext = ext.Replace(".", "")
            retFileFullName = ToDirectory & JustAName & "." & ext 'The full path name of the unpacked file
            If Not IO.Directory.Exists(ToDirectory) Then IO.Directory.CreateDirectory(ToDirectory)

            ' Example: DBDirectory "C:\D\ProductData\", brand "Brand1 " and family "Wall Packs"
            ' give "C:\D\ProductData\downloads\Brand1\Wall_Packs\".
            Dim cacheDir As String = DBDirectory & "downloads\" & BrandName.Trim & "\" & RemoveInvalidURLChars(Family.Trim, False) & "\"
            ' Only the last path segment of the URL is kept, e.g. a URL ending in "/docs/s1.pdf"
            ' gives "s1.pdf".
            Dim oURL As String = System.IO.Path.GetFileName(fileReader("URL").ToString)
            Dim attemptDownload As Boolean = True
            If System.IO.File.Exists(cacheDir & oURL) Then
                System.IO.File.Copy(cacheDir & oURL, retFileFullName, True)
                attemptDownload = False
            End If
            If attemptDownload Then
                Try
                    Dim image As Byte() = fileReader("FileBlob")
                    Dim memStream As New System.IO.FileStream(retFileFullName, IO.FileMode.Create)
                    memStream.Write(image, 0, image.Length)
                    Dim file As Byte() = New Byte(memStream.Length - 1) {}
                    memStream.Read(file, 0, System.Convert.ToInt32(memStream.Length))
                    memStream.Flush()
                    memStream.Close()
                Catch ex As Exception
                    ' Downloads go to temp\ first and are copied to the cache and target folders
                    ' only when the download reports success.
                    Dim cacheDownloads As String = DBDirectory & "temp\"
                    If Not System.IO.Directory.Exists(cacheDownloads) Then System.IO.Directory.CreateDirectory(cacheDownloads)
                    Dim threadFileDownload As New clsThreadFileDownload(Nothing)
                    Dim prgVer As String = ""
                    Try
                        ' The path is relative, so it is resolved against the current working
                        ' directory; prgVer stays "" when the file cannot be read.
                        prgVer = FileVersionInfo.GetVersionInfo("../VisualMain.exe").ProductVersion
                    Catch ex2 As Exception
                    End Try
                    Dim gotURL As String = ""
                    ' The tracking address is used only when the name contains "specsheet"
                    ' (case-insensitive) and AddTrackUrl is True; the URL, brand, family and
                    ' version are appended without encoding, with the family cleaned by
                    ' RemoveInvalidURLChars.
                    If JustAName.ToLower.Contains("specsheet") And AddTrackUrl Then
                        Family = RemoveInvalidURLChars(Family, False)
                        gotURL = ProductInfoURL & "?get=specsheet&url=" & fileReader("URL").ToString & "&source=4&brand=" & BrandName & "&family=" & Family & "&version=" & prgVer
                    Else
                        gotURL = fileReader("URL").ToString
                    End If
                    If threadFileDownload.DownloadFileFromUrl(gotURL, cacheDownloads & oURL) Then
                        If Not System.IO.Directory.Exists(cacheDir) Then System.IO.Directory.CreateDirectory(cacheDir)
                        System.IO.File.Copy(cacheDownloads & oURL, cacheDir & oURL, True)
                        System.IO.File.Copy(cacheDownloads & oURL, retFileFullName, True)
                        ' The temp copy is removed once the cache and target hold the file.
                        System.IO.File.Delete(cacheDownloads & oURL)
                    End If
                End Try
            End If
            fileReader.Close()
        Catch ex As Exception
            retFileFullName = ""
        End Try

        Return retFileFullName
    End Function

    Public Sub New(ByVal ProductDirectory As String)
        Init(ProductDirectory)
    End Sub
    ''' <summary>
    ''' Example: "C:\App" gives sPath "C:\App\ProductData\".
    ''' </summary>
    Protected Sub Init(ByVal ProductDirectory As String)
        sPath = AddBackSlash(ProductDirectory) & "ProductData\"
    End Sub

    ''' <summary>
    ''' Trims spaces and makes sure there is one trailing backslash, e.g. " C:\App " gives
    ''' "C:\App\".
    ''' </summary>
    Public Shared Function AddBackSlash(ByVal cPath As String) As String
        If cPath.Trim.EndsWith("\") Then
            Return cPath.Trim
        Else
            Return cPath.Trim & "\"
        End If
    End Function
    Public Shared Function AppPath() As String
        Return ProductDataBase.AddBackSlash(Application.StartupPath)
    End Function
    Public Shared Function AppDataPath_PE() As String
        Return CHelpers.VisualPaths.GetUserDataPath & "Print Editor\"
    End Function
    Public Shared Function AppDataINIFile() As String
        Return CHelpers.VisualPaths.GetUserDataPath & "Settings.NET.ini"
    End Function
    ''' <summary>
    ''' Strips this assembly's DLL file name from its full location, leaving the folder with its
    ''' trailing separator.
    ''' </summary>
    Public Shared Function GetAppPath() As String
        Return Reflection.Assembly.GetExecutingAssembly.Location.Replace("CYRINO.ProductSelection.dll", "")
    End Function

#End Region
End Class
