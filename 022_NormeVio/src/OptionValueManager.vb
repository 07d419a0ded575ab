' Drives a row of up to nine filter combo boxes on the browse dialog from groups of option values.
' It remembers each group's chosen value across reloads and sends the current selections back to
' the dialog as a listing filter. SetOptions fills the combos in order, lays them out left to
' right and hides the unused ones. On its first call it loads saved pairs from the settings string
' "name=value, name=value". Selection changes go through SelectedFilterChanged, which rebuilds the
' filter from every visible combo, updates the saved pairs and calls ShowPhotometryListing.
' UnpackProducts fetches one photometry file by GUID, writes it and its related downloads into a
' per-catalog folder, and returns that folder.
Imports ICSharpCode
Imports ICSharpCode.SharpZipLib.Zip
Imports LT.CHelpers
Imports PhotometryTELDENO.HelperMethods
Imports System.IO.Path
Imports System.Text
Imports CYRINO.ProductSelection

Public Class OptionValueManager
    ''' <summary>
    ''' One remembered selection: the group short name, matched against a combo's watermark text,
    ''' and the chosen item text.
    ''' </summary>
    Private Structure SavedOT
        Dim name As String
        Dim value As String
    End Structure
    Private browseDialog As frmBrowseDialog
    Public HasOTs As Boolean = False
    Private isFirstLoad As Boolean = True
    ''' <summary>
    ''' Sentinel item put at index 0 of a combo once it has a selection; picking it clears filters
    ''' in SelectedFilterChanged.
    ''' </summary>
    Private clearText As String = "[CLEAR]"
    Private minCMBWidth As Integer = 55
    Public fileTotal As Integer = 0
    Private savedOTs As List(Of SavedOT)
    ''' <summary>
    ''' Text of the item last picked in any combo, used to drop repeated change events and to detect
    ''' a pick of the clear item.
    ''' </summary>
    Private lastOT As String = ""
    ''' <summary>
    ''' Number of combos GetCombo can return (OT0 to OT8); every loop over the combos relies on this
    ''' matching GetCombo.
    ''' </summary>
    Private cmbCount As Integer = 9
    Public Sub New(parent As frmBrowseDialog)
        browseDialog = parent
    End Sub
    ''' <summary>
    ''' Each group takes the next free combo, but a Series group with fewer than two values is
    ''' skipped without using one, so index counts only filled combos. Example: groups [Series with
    ''' 1 value, Color with 3] put Color in OT0 and hide OT1 to OT8.
    ''' </summary>
    Public Sub SetOptions(list As List(Of IXRARIX.CloudServices.VisualPublicProdData.optionValueGroup), frm As frmBrowseDialog)
        browseDialog = frm
        HasOTs = False
        Dim index As Integer = 0
        Dim totalSelected As Integer = 0
        ' Saved selections are read from settings only on the first call; later calls reuse the
        ' in-memory list, so choices survive a reload of the options.
        If isFirstLoad Then SetSavedOts()

        If Not IsNothing(list) Then
            For Each ot As IXRARIX.CloudServices.VisualPublicProdData.optionValueGroup In list
                Dim combo As DevComponents.DotNetBar.Controls.ComboBoxEx = GetCombo(index)
                combo.BeginUpdate()
                If Not IsNothing(combo) Then
                    Dim skipList As Boolean = False
                    If ot.GroupName = "Series" Then
                        If ot.Values.Count < 2 Then skipList = True
                    End If
                    If Not skipList Then
                        combo.Items.Clear()
                        combo.WatermarkText = ot.GroupShortName
                        ' Looks up the remembered value for this group by its short name; when an
                        ' item's text matches it, that item is selected and counted in
                        ' totalSelected.
                        Dim savedOT As SavedOT = GetSavedOT(ot.GroupShortName)
                        Dim savedIndex As Integer = 0
                        Dim hasSave As Boolean = False
                        For Each val As IXRARIX.CloudServices.VisualPublicProdData.optionValue In ot.Values
                            combo.Items.Add(val.Value)
                            If Not IsNothing(savedOT) Then
                                If savedOT.value = val.Value Then
                                    hasSave = True
                                    ' savedIndex is the position of the item just added, because
                                    ' no clear item has been inserted yet at this point.
                                    combo.SelectedIndex = savedIndex
                                    totalSelected += 1
                                End If
                            End If
                            savedIndex += 1
                        Next
                        If combo.Items.Count > 0 Then
                            combo.DropDownStyle = ComboBoxStyle.DropDownList
                            SetCMBWidth(combo)
                            frm.ToolTip1.IsBalloon = False
                            frm.ToolTip1.ToolTipIcon = ToolTipIcon.None
                            frm.ToolTip1.ToolTipTitle = ""
                            ' The tooltip carries the full group name only when it differs from
                            ' the short name shown as the watermark.
                            If ot.GroupName <> ot.GroupShortName Then
                                frm.ToolTip1.SetToolTip(combo, ot.GroupName)
                            End If
                            AddHandler combo.SelectedIndexChanged, AddressOf SelectedFilterChanged
                            ' The clear item is offered only when a saved value was restored into
                            ' this combo.
                            If hasSave Then combo.Items.Insert(0, clearText)
                            combo.EndUpdate()
                        End If
                        index += 1
                    End If
                End If
            Next
        End If

        Dim i As Integer
        ' After filling, index is the count of used combos; the ones past it are hidden.
        For i = index To cmbCount - 1
            GetCombo(i).Visible = False
        Next
        ' Filled combos are placed left to right with a 5-pixel gap; e.g. OT0 at Left 10 with
        ' Width 80 puts OT1 at Left 95.
        For i = 1 To index - 1
            GetCombo(i).Left = GetCombo(i - 1).Left + GetCombo(i - 1).Width + 5
        Next

        For i = 0 To index - 1
            GetCombo(i).Enabled = True
            GetCombo(i).Visible = True
        Next
        ' The previous loop ends with i equal to index, so GetCombo(i - 1) is the last filled
        ' combo and the clear-filters button goes 5 pixels to its right.
        If index > 0 Then
            browseDialog.btnClearFilters.Left = GetCombo(i - 1).Left + GetCombo(i - 1).Width + 5
        End If

        isFirstLoad = False
        ' fileTotal records how many items the browse list holds once options are set.
        fileTotal = frm.BrowseList.Items.Count
        HasOTs = index > 0
        frm.ShowOTPanel(index > 0)
        browseDialog.btnClearFilters.Visible = index > 0
        browseDialog.btnClearFilters.Enabled = totalSelected > 0
        ' When saved values were restored, the filter is applied once now with no sender, which
        ' leaves lastOT untouched.
        If totalSelected > 0 Then SelectedFilterChanged(Nothing, Nothing)
        If HasOTs Then
            frm.Label3.Top = 2
        Else
            frm.Label3.Top = frm.lnkClearAll.Top - 2
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the whole filter from all visible combos rather than just the sender, then hands
    ''' the list to the dialog. Calls with no sender, from SetOptions or ClearAll, skip the lastOT
    ''' bookkeeping.
    ''' </summary>
    Private Sub SelectedFilterChanged(sender As Object, e As EventArgs)
        ' ClearAll sets HasOTs to False while it resets combos, so the change events those resets
        ' raise return here.
        If Not HasOTs Then Exit Sub
        Dim clearFill As Boolean = False
        Dim senderCMB As DevComponents.DotNetBar.Controls.ComboBoxEx = CType(sender, DevComponents.DotNetBar.Controls.ComboBoxEx)
        If Not IsNothing(senderCMB) Then
            ' clearFill notes that the previous pick was the clear item, so focus is taken off the
            ' combo at the end.
            If lastOT = clearText Then clearFill = True
            ' A repeated event for the same item text is ignored.
            If lastOT = senderCMB.SelectedItem Then Exit Sub
            lastOT = CStr(senderCMB.SelectedItem)
        End If
        Dim list As New List(Of IXRARIX.CloudServices.VisualPublicProdData.optionValue)
        For i As Integer = 0 To cmbCount - 1
            Dim myCombo As DevComponents.DotNetBar.Controls.ComboBoxEx = GetCombo(i)
            If myCombo.Visible Then
                If myCombo.SelectedIndex >= 0 Then
                    If Not String.IsNullOrEmpty(CStr(myCombo.SelectedItem)) Then
                        ' A pick of the clear item removes that item from each combo that still
                        ' has a selection and forgets every saved pair whose value matches any
                        ' remaining item of that combo.
                        If lastOT = clearText Then
                            myCombo.Items.RemoveAt(0)
                            For Each ot As Object In myCombo.Items
                                RemoveSavedOTByValue(CStr(ot))
                            Next
                        Else
                            Dim selectedValue As New IXRARIX.CloudServices.VisualPublicProdData.optionValue()
                            selectedValue.Value = myCombo.SelectedItem.ToString
                            list.Add(selectedValue)
                            ' The watermark holds the group short name, so it is the key of the
                            ' saved pair.
                            AddSavedOT(myCombo.WatermarkText, selectedValue.Value)
                            ' Adds the clear item once a combo has a selection, unless it is
                            ' already at the top.
                            If myCombo.Items.Count > 0 AndAlso myCombo.Items(0).ToString <> clearText Then myCombo.Items.Insert(0, clearText)
                        End If
                    End If
                End If
            End If
        Next
        If clearFill Then browseDialog.ActiveControl = Nothing

        ' The clear-filters button is enabled only while at least one value is in the filter.
        browseDialog.btnClearFilters.Enabled = (list.Count > 0)
        browseDialog.ShowPhotometryListing(list)
    End Sub
    ''' <summary>
    ''' Sizes the combo to its watermark text plus 23 pixels, with minCMBWidth as the floor; e.g. a
    ''' 20-pixel text gives 43, which is raised to 55.
    ''' </summary>
    Private Sub SetCMBWidth(myCombo As DevComponents.DotNetBar.Controls.ComboBoxEx)
        Dim myWidth As Integer = 40
        Dim g As Graphics = myCombo.CreateGraphics
        Dim myFont As Font = myCombo.Font
        myWidth = CInt(g.MeasureString(myCombo.WatermarkText, myFont).Width)
        myCombo.Width = myWidth + 23
        If myCombo.Width < minCMBWidth Then myCombo.Width = minCMBWidth
        ' The drop-down list is kept as wide as the box.
        myCombo.DropDownWidth = myCombo.Width
    End Sub
    Private Sub EnableAll(en As Boolean)
        For i As Integer = 0 To cmbCount - 1
            GetCombo(i).Enabled = en
        Next
    End Sub
    ''' <summary>
    ''' Forgets the saved value of every combo and clears its selection, then applies the now empty
    ''' filter once, which disables the clear-filters button.
    ''' </summary>
    Public Sub ClearAll()
        HasOTs = False
        For i As Integer = 0 To cmbCount - 1
            Dim combo As DevComponents.DotNetBar.Controls.ComboBoxEx = GetCombo(i)
            RemoveSavedOT(combo.WatermarkText)
            combo.SelectedIndex = -1
        Next

        ' HasOTs is set to True here whatever the number of filled combos, so the final filter
        ' call runs on every ClearAll.
        HasOTs = True
        SelectedFilterChanged(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Shows or hides all nine combos and the clear-filters button together, then lets the dialog
    ''' reposition its status area.
    ''' </summary>
    Public Sub ShowAll(vis As Boolean)
        For i As Integer = 0 To cmbCount - 1
            GetCombo(i).Visible = vis
        Next
        browseDialog.btnClearFilters.Visible = vis
        browseDialog.UIUpdateStatusLocation()
    End Sub
    ''' <summary>
    ''' Maps 0 to 8 to the dialog's OT0 to OT8; any other index gives Nothing.
    ''' </summary>
    Private Function GetCombo(index As Integer) As DevComponents.DotNetBar.Controls.ComboBoxEx
        Select Case index
            Case 0
                Return browseDialog.OT0
            Case 1
                Return browseDialog.OT1
            Case 2
                Return browseDialog.OT2
            Case 3
                Return browseDialog.OT3
            Case 4
                Return browseDialog.OT4
            Case 5
                Return browseDialog.OT5
            Case 6
                Return browseDialog.OT6
            Case 7
                Return browseDialog.OT7
            Case 8
                Return browseDialog.OT8
            Case Else
                Return Nothing
        End Select
    End Function
    Private Function HasSavedOT(name As String) As Boolean
        For Each savedOT As SavedOT In savedOTs
            If name = savedOT.name Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Returns the first pair whose name matches, or a default structure with both fields Nothing
    ''' when none does.
    ''' </summary>
    Private Function GetSavedOT(name As String) As SavedOT
        For Each savedOT As SavedOT In savedOTs
            If name = savedOT.name Then
                Return savedOT
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Updates every pair with this name, or appends a new one; nothing is stored before
    ''' SetSavedOts has created the list. Each structure is copied out of the list, so the changed
    ''' copy is written back by index.
    ''' </summary>
    Private Sub AddSavedOT(n As String, v As String)
        If IsNothing(savedOTs) Then Exit Sub
        If HasSavedOT(n) Then
            For i As Integer = 0 To savedOTs.Count - 1
                Dim ot As SavedOT = savedOTs(i)
                If n = ot.name Then
                    ot.value = v
                    savedOTs(i) = ot
                End If
            Next
        Else
            Dim x As New SavedOT
            x.name = n
            x.value = v
            savedOTs.Add(x)
        End If
    End Sub
    Private Sub RemoveSavedOT(name As String)
        If IsNothing(savedOTs) Then Exit Sub
        ' Iterates over an array copy so removing from the list does not disturb the loop; every
        ' pair with this name is removed.
        For Each ot As SavedOT In savedOTs.ToArray
            If name = ot.name Then
                savedOTs.Remove(ot)
            End If
        Next
    End Sub
    Private Sub RemoveSavedOTByValue(value As String)
        If IsNothing(savedOTs) Then Exit Sub
        ' Removes every saved pair whose value equals the given text, whatever its group name.
        For Each ot As SavedOT In savedOTs.ToArray
            If value = ot.value Then
                savedOTs.Remove(ot)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Produces the same "name=value, name=value" form SetSavedOts parses; e.g. pairs (Color, Red)
    ''' and (Size, 4) give "Color=Red, Size=4".
    ''' </summary>
    Public Function GetSavedOTString() As String
        Dim result As String = ""
        If IsNothing(savedOTs) Then Return ""
        For Each ot As SavedOT In savedOTs
            Dim s As String = String.Format("{0}={1}", ot.name, ot.value)
            If result <> "" Then result &= ", "
            result &= s
        Next
        Return result
    End Function
    ''' <summary>
    ''' Splits on commas then on "=", trimming both sides so the ", " separator is accepted; an
    ''' entry without "=" raises an index error.
    ''' </summary>
    Private Sub SetSavedOts()
        Dim s As String = browseDialog.Settings.Items.SelectedOTs
        savedOTs = New List(Of SavedOT)
        If String.IsNullOrEmpty(s) Then
            Exit Sub
        End If
        Dim a As String() = s.Split(CChar(","))
        For Each ot As String In a
            Dim b = ot.Split(CChar("="))
            Dim savedPair As New SavedOT
            savedPair.name = b(0).Trim
            savedPair.value = b(1).Trim
            savedOTs.Add(savedPair)
        Next
    End Sub
End Class
Public Class UnpackProducts
    ''' <summary>
    ''' Looks up one photometry file by GUID, writes its blob as an .ies file into
    ''' PrintEditor\Products\&lt;catalog&gt; under prodDirectory, then downloads the image, spec
    ''' sheet and model documents to fixed names there. Returns that folder, or prodDirectory
    ''' unchanged when no file is found; an empty GUID throws.
    ''' </summary>
    Public Function GetProductFilesByGUID(productGUID As String, BrandName As String, prodDirectory As String) As String
        Dim pd As New IXRARIX.CloudServices.ProductDataClient(IXRARIX.CloudServices.ProductDataClient.dataModes.pmVisualData)
        If String.IsNullOrEmpty(productGUID) Then
            Throw New System.Exception("Product GUID is empty.")
        End If
        Dim webDownloads As New List(Of clsThreadFileDownload.structDownloads)

        Dim pf As IXRARIX.CloudServices.VisualPublicProdData.photometryFile = pd.GetPhotometryFileByGUID(productGUID)
        If Not IsNothing(pf) Then
            ' The folder name is the catalog passed through RemoveInvalidURLChars; e.g. "AB 12/3"
            ' becomes "AB_12_3".
            prodDirectory = AddBackSlash(prodDirectory) & "PrintEditor\Products\" & RemoveInvalidURLChars(pf.Catalog, True) & "\"
            Dim iesFileName As String = pf.Catalog.Replace(" - ", "_")
            iesFileName = NormalizeTextForFileName(iesFileName) & ".ies"

            ' A failure to create the folder is ignored here, so it surfaces from the file write
            ' below.
            Try
                If Not IO.Directory.Exists(prodDirectory) Then
                    IO.Directory.CreateDirectory(prodDirectory)
                End If
            Catch ex As Exception

            End Try

            IO.File.WriteAllBytes(prodDirectory & iesFileName, pf.FileBlob)

            If Not String.IsNullOrEmpty(pf.ImageURL) Then
                Dim webItem As New clsThreadFileDownload.structDownloads
                webItem.URL = pf.ImageURL
                webItem.LocalFile = prodDirectory & "image.png"
                webDownloads.Add(webItem)
            End If

            If Not IsNothing(pf.Documents) Then
                For Each d As IXRARIX.CloudServices.VisualPublicProdData.documentListItem In pf.Documents
                    ' Each document type maps to one fixed local name, so two documents of the
                    ' same type share the same local path.
                    If d.DocType = IXRARIX.CloudServices.VisualPublicProdData.docTypes.SPEC_SHEET Then
                        Dim webItem As New clsThreadFileDownload.structDownloads
                        webItem.URL = d.URL
                        webItem.LocalFile = prodDirectory & "specsheet.pdf"
                        webDownloads.Add(webItem)
                    ElseIf d.DocType = IXRARIX.CloudServices.VisualPublicProdData.docTypes.DOCTYPE_3DMOD Then
                        Dim webItem As New clsThreadFileDownload.structDownloads
                        webItem.URL = d.URL
                        webItem.LocalFile = prodDirectory & "model.dwg"
                        webDownloads.Add(webItem)
                    ElseIf d.DocType = IXRARIX.CloudServices.VisualPublicProdData.docTypes.DOCTYPE_2DMOD Then
                        Dim webItem As New clsThreadFileDownload.structDownloads
                        webItem.URL = d.URL
                        webItem.LocalFile = prodDirectory & "model2d.dwg"
                        webDownloads.Add(webItem)
                    End If
                Next
            End If

            For Each wfi As clsThreadFileDownload.structDownloads In webDownloads
                If clsThreadFileDownload.DownloadFileFromUrl(wfi.URL, wfi.LocalFile) Then
                    ' The copy step runs only after a successful download and only when a
                    ' CopyOfFile path is set.
                    If wfi.CopyOfFile <> "" Then
                        IO.File.Copy(wfi.LocalFile, wfi.CopyOfFile, True)
                    End If
                End If
            Next
        End If
        Return prodDirectory
    End Function
    ''' <summary>
    ''' Trims, turns slashes, spaces, dots, colons and semicolons into "_", turns apostrophes and
    ''' "@" into "-", and drops quotes, "*" and tabs. The double-underscore collapse runs once, so
    ''' "___" becomes "__".
    ''' </summary>
    Public Function RemoveInvalidURLChars(someText As String, allowBlankSpace As Boolean) As String

        Dim NewUrl As String = someText.Trim

        NewUrl = NewUrl.Replace("/", "_")
        NewUrl = NewUrl.Replace("\", "_")
        NewUrl = NewUrl.Replace(" ", "_")
        NewUrl = NewUrl.Replace("""", "")
        NewUrl = NewUrl.Replace("*", "")
        NewUrl = NewUrl.Replace(vbTab, "")
        NewUrl = NewUrl.Replace("__", "_")
        NewUrl = NewUrl.Replace("\", "_")
        NewUrl = NewUrl.Replace("/", "_")
        NewUrl = NewUrl.Replace(".", "_")
        NewUrl = NewUrl.Replace("'", "-")
        NewUrl = NewUrl.Replace("""", "-")
        NewUrl = NewUrl.Replace("@", "-")
        NewUrl = NewUrl.Replace(":", "_")
        NewUrl = NewUrl.Replace(";", "_")
        If allowBlankSpace = False Then NewUrl = NewUrl.Replace(" ", "_")

        Return NewUrl.Trim
    End Function

End Class
