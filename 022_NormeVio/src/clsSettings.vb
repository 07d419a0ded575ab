' Loads and saves the product-selection dialog's preferences in an INI file located by
' ProductDataBase.AppDataINIFile. The values live in the public Items structure: LoadSettings
' fills it from the productselection section, using a default for each missing key, and
' SaveSettings writes it back. Column width and sort keys sit in a separate
' productselection_columns section and are read into, and saved from, fields of the browse dialog.
' Each method opens its own clsINIFile, so no file state is shared between calls.
Imports CYRINO.ProductSelection

Public Class clsSettings

    ''' <summary>
    ''' A structure held in a field, so callers such as Settings.Items.UseCloudData = True change
    ''' these stored values directly. A copy taken into a local variable would not.
    ''' </summary>
    Public Items As SettingValues


    Public Sub New()
        Me.Items = New SettingValues()
    End Sub

    ''' <summary>
    ''' A key that is present but not a valid boolean or integer makes CBool or CInt throw out of
    ''' this method; only ChkProductUpdatesIncrement is guarded. The form is required because the
    ''' sort strings are written into its lstSort and lstSort2.
    ''' </summary>
    Public Sub LoadSettings(ByVal f As frmBrowseDialog)
        Dim sect = "productselection"
        Dim iniFile As New clsINIFile(ProductDataBase.AppDataINIFile())
        With Me.Items
            .LastBrowsePath = iniFile.GetString(sect, "LastBrowsePath", "")
            .LastBrand = iniFile.GetString(sect, "LastBrand", "")
            .LastWebpage = iniFile.GetString(sect, "LastWebpage", "")
            .LastPhotomGUID = iniFile.GetString(sect, "LastPhotomGUID", "0")
            .SelectedOTs = iniFile.GetString(sect, "SelectedOTs", "")
            .ContentAutoDownload = iniFile.GetString(sect, "ContentAutoDownload", "")
            ' Booleans and integers are stored as text, so each default is converted with CStr and
            ' the stored text is converted back with CBool or CInt.
            .IsFirstOpen = CBool(iniFile.GetString(sect, "IsFirstOpen", CStr(True)))
            .ShowPreview = CBool(iniFile.GetString(sect, "ShowPreview", CStr(True)))
            .DownloadSpecsheets = CBool(iniFile.GetString(sect, "DownloadSpecsheets", CStr(True)))
            .DownloadImages = CBool(iniFile.GetString(sect, "DownloadImages", CStr(True)))
            .SaveLibraryContent = CBool(iniFile.GetString(sect, "SaveLibraryContent", CStr(False)))
            .PreviewPaneIndex = CInt(iniFile.GetString(sect, "PreviewPaneIndex", CStr(0)))
            .SelectedView = CInt(iniFile.GetString(sect, "SelectedView", CStr(1)))
            .PaneWidth_FileFolders = CInt(iniFile.GetString(sect, "PaneWidth_FileFolders", CStr(210)))
            .PaneWidth_WebFolders = CInt(iniFile.GetString(sect, "PaneWidth_WebFolders", CStr(210)))
            .DialogTop = CInt(iniFile.GetString(sect, "DialogTop", CStr(80)))
            .DialogLeft = CInt(iniFile.GetString(sect, "DialogLeft", CStr(50)))
            .DialogWidth = CInt(iniFile.GetString(sect, "DialogWidth", CStr(1007)))
            .DialogHeight = CInt(iniFile.GetString(sect, "DialogHeight", CStr(640)))

            .LastUpdateNagDate = iniFile.GetString(sect, "LastUpdateNagDate", "")
            .UseCloudData = CBool(iniFile.GetString(sect, "UseCloudData", CStr(True)))
            ' Values above 1 fall back to 0, which is the only clamp applied to the loaded values.
            If .PreviewPaneIndex > 1 Then
                .PreviewPaneIndex = 0
            End If

            ' Taken from ProductDataBase on every load and never written by SaveSettings.
            .AppDataPath = ProductDataBase.AppDataPath_PE()
            Try
                ' The empty default makes CInt throw, so a missing or non-numeric key yields 7.
                Dim chkProductUpdatesValue = CInt(iniFile.GetString(sect, "ChkProductUpdatesIncrement", ""))
                Items.ChkProductUpdatesIncrement = chkProductUpdatesValue
            Catch ex As Exception
                Items.ChkProductUpdatesIncrement = 7
            End Try
        End With

        'column sort
        sect = "productselection_columns"
        f.lstSort = iniFile.GetString(sect, "colDB_Sort", "")
        f.lstSort2 = iniFile.GetString(sect, "colFile_Sort", "")
    End Sub

    ''' <summary>
    ''' Appending "" turns a Nothing string into empty text before writing. Any exception is
    ''' swallowed, so keys already written stay and later ones are skipped without notice.
    ''' </summary>
    Public Sub SaveSettings()
        Dim sect As String
        Dim iniFile As New clsINIFile(ProductDataBase.AppDataINIFile())
        'settings
        sect = "productselection"
        Try
            With Me.Items
                iniFile.WriteString(sect, "LastBrand", .LastBrand & "")
                iniFile.WriteString(sect, "LastWebpage", .LastWebpage & "")
                iniFile.WriteString(sect, "LastBrowsePath", .LastBrowsePath & "")
                iniFile.WriteString(sect, "LastPhotomGUID", .LastPhotomGUID & "")
                iniFile.WriteString(sect, "SelectedOTs", .SelectedOTs & "")
                iniFile.WriteString(sect, "ContentAutoDownload", .ContentAutoDownload & "")
                iniFile.WriteString(sect, "IsFirstOpen", CStr(.IsFirstOpen))
                iniFile.WriteString(sect, "ShowPreview", CStr(.ShowPreview))
                iniFile.WriteString(sect, "DownloadSpecsheets", CStr(.DownloadSpecsheets))
                iniFile.WriteString(sect, "DownloadImages", CStr(.DownloadImages))
                iniFile.WriteString(sect, "SaveLibraryContent", CStr(.SaveLibraryContent))
                iniFile.WriteString(sect, "PreviewPaneIndex", CStr(.PreviewPaneIndex))
                iniFile.WriteString(sect, "SelectedView", CStr(.SelectedView))
                iniFile.WriteString(sect, "PaneWidth_FileFolders", CStr(.PaneWidth_FileFolders))
                iniFile.WriteString(sect, "PaneWidth_WebFolders", CStr(.PaneWidth_WebFolders))
                iniFile.WriteString(sect, "DialogTop", CStr(.DialogTop))
                iniFile.WriteString(sect, "DialogLeft", CStr(.DialogLeft))
                iniFile.WriteString(sect, "DialogWidth", CStr(.DialogWidth))
                iniFile.WriteString(sect, "DialogHeight", CStr(.DialogHeight))

                iniFile.WriteString(sect, "ChkProductUpdatesIncrement", CStr(.ChkProductUpdatesIncrement) & "")

                iniFile.WriteString(sect, "LastUpdateNagDate", .LastUpdateNagDate & "")
                iniFile.WriteString(sect, "UseCloudData", CStr(.UseCloudData))
            End With
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Looks up colDB_Width_ plus the key for DBFile lists and colFile_Width_ plus the key
    ''' otherwise; -1 means no width is stored. Example: key Brand in a DBFile list reads
    ''' colDB_Width_Brand.
    ''' </summary>
    Public Function GetColumnWidthSetting(ByVal keyName As String, ByVal style As frmBrowseDialog.BrowseListStyles) As Integer
        Dim ret As Integer = -1
        Dim iniFile As New clsINIFile(ProductDataBase.AppDataINIFile())
        Dim sect = "productselection_columns"
        If style = frmBrowseDialog.BrowseListStyles.DBFile Then
            ret = CInt(iniFile.GetString(sect, "colDB_Width_" & keyName, CStr(-1)))
        Else
            ret = CInt(iniFile.GetString(sect, "colFile_Width_" & keyName, CStr(-1)))
        End If
        iniFile = Nothing
        Return ret
    End Function

    ''' <summary>
    ''' Writes the keys that GetColumnWidthSetting and LoadSettings read: widths from ColList1 under
    ''' colDB_ and from ColList2 under colFile_, then both sort strings.
    ''' </summary>
    Public Sub SaveListViewSettings(f As frmBrowseDialog)
        Dim iniFile As New clsINIFile(ProductDataBase.AppDataINIFile())
        Dim sect = "productselection_columns"
        With Me.Items
            'widths
            For Each col In f.ColList1
                iniFile.WriteString(sect, "colDB_Width_" & col.key, CStr(col.width))
            Next
            For Each col In f.ColList2
                iniFile.WriteString(sect, "colFile_Width_" & col.key, CStr(col.width))
            Next
            'sort
            iniFile.WriteString(sect, "colDB_Sort", f.lstSort)
            iniFile.WriteString(sect, "colFile_Sort", f.lstSort2)


        End With
        iniFile = Nothing
    End Sub

    ''' <summary>
    ''' A plain value type with no defaults of its own. Until LoadSettings runs, its strings are
    ''' Nothing and its numbers are 0.
    ''' </summary>
    Public Structure SettingValues
        Public AppDataPath As String
        Public LastBrowsePath As String
        Public ContentAutoDownload As String
        Public SaveLibraryContent As Boolean
        Public DownloadSpecsheets As Boolean
        Public DownloadImages As Boolean
        Public IsFirstOpen As Boolean
        Public ShowPreview As Boolean
        Public PreviewPaneIndex As Integer
        Public SelectedView As Integer
        Public PaneWidth_FileFolders As Integer
        Public PaneWidth_WebFolders As Integer
        Public DialogLeft As Integer
        Public DialogTop As Integer
        Public DialogWidth As Integer
        Public DialogHeight As Integer
        Public ChkProductUpdatesIncrement As Integer
        Public LastUpdateNagDate As String
        Public UseCloudData As Boolean
        Public LastBrand As String
        Public LastWebpage As String
        Public LastPhotomGUID As String
        Public SelectedOTs As String

    End Structure

End Class
