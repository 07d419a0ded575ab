Imports System.IO

''' <summary>
''' Lists the saved templates of one kind (the *.xml files of TemplateDirectory) with their
''' previews, and renames or deletes them. The insert galleries are rebuilt after a change.
''' </summary>
Public Class frmTemplateManager
    Inherits Form

    Public TemplateTypeName As String = ""
    Public TemplateIconIndex As Integer
    Public TemplateDirectory As String = ""

    ''' <summary>
    ''' LabelEdit lets the user retype a name in place, which is how Rename works. With MultiSelect
    ''' off, SelectedItems(0) is the only item Delete and Rename ever act on.
    ''' </summary>
    Private ReadOnly lvTemplates As New ListView With {.Dock = DockStyle.Fill, .View = View.LargeIcon, .LabelEdit = True, .MultiSelect = False}
    Private ReadOnly imgTemplates As New ImageList With {.ImageSize = New Size(64, 64), .ColorDepth = ColorDepth.Depth32Bit}
    ''' <summary>
    ''' Delete and rename both set this flag, and nothing clears it. On close it decides whether the
    ''' toolbox is reinitialised, so one change in a session is enough.
    ''' </summary>
    Private m_Changed As Boolean

    Public Sub New()
        ClientSize = New Size(480, 360)
        StartPosition = FormStartPosition.CenterParent
        MinimizeBox = False
        ShowInTaskbar = False
        lvTemplates.LargeImageList = imgTemplates
        Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 34}
        Dim btnClose As New Button With {.Text = "Close", .DialogResult = DialogResult.OK}
        Dim btnDelete As New Button With {.Text = "Delete"}
        Dim btnRename As New Button With {.Text = "Rename"}
        ' With right-to-left flow, the first control added sits at the right edge. Close is
        ' therefore rightmost, with Delete and then Rename to its left.
        buttons.Controls.AddRange(New Control() {btnClose, btnDelete, btnRename})
        ' Docking is laid out from the last control in the collection backwards. So the bottom
        ' panel takes its strip first and the list fills what is left.
        Controls.Add(lvTemplates)
        Controls.Add(buttons)
        ' Esc clicks Close, which ends the dialog with OK.
        CancelButton = btnClose
        AddHandler btnDelete.Click, AddressOf btnDelete_Click
        ' This only opens the label editor; the file itself is renamed in
        ' lvTemplates_AfterLabelEdit.
        AddHandler btnRename.Click, Sub() If lvTemplates.SelectedItems.Count > 0 Then lvTemplates.SelectedItems(0).BeginEdit()
        AddHandler lvTemplates.AfterLabelEdit, AddressOf lvTemplates_AfterLabelEdit
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        Text = TemplateTypeName & " Templates"
        LoadTemplates()
    End Sub

    ''' <summary>
    ''' One item per template file, named after the file; its preview image, or the kind's icon
    ''' (0 page, 1 item) when the file holds none.
    ''' </summary>
    Public Sub LoadTemplates()
        ' Both lists are rebuilt from scratch. Images 0 and 1 are always the two kind icons, so
        ' preview images start at index 2.
        lvTemplates.Items.Clear()
        imgTemplates.Images.Clear()
        imgTemplates.Images.Add(My.Resources.Document)
        imgTemplates.Images.Add(My.Resources.favObject)
        ' A missing folder gives an empty list.
        If Not Directory.Exists(TemplateDirectory) Then Return
        Dim fileOpen As New clsFileOpen
        For Each file As String In Directory.GetFiles(TemplateDirectory, "*.xml")
            Dim imageIndex As Integer = TemplateIconIndex
            ' A file whose preview cannot be read is still listed, with the kind icon.
            Try
                Dim img As Image = fileOpen.GetObjectImageFromXMLFile(file)
                If img IsNot Nothing Then
                    imgTemplates.Images.Add(img)
                    imageIndex = imgTemplates.Images.Count - 1
                End If
            Catch ex As Exception
            End Try
            ' Tag holds the full path, and delete and rename use it rather than the shown text.
            lvTemplates.Items.Add(New ListViewItem(Path.GetFileNameWithoutExtension(file), imageIndex) With {.Tag = file})
        Next
    End Sub

    Private Sub btnDelete_Click(ByVal sender As Object, ByVal e As EventArgs)
        If lvTemplates.SelectedItems.Count = 0 Then Return
        Dim item As ListViewItem = lvTemplates.SelectedItems(0)
        If MessageBox.Show(Me, "Delete the template '" & item.Text & "'?", Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return
        ' The file is deleted before the item is removed. If File.Delete throws, the list still
        ' shows the template and the flag stays unchanged.
        File.Delete(CStr(item.Tag))
        item.Remove()
        m_Changed = True
    End Sub

    Private Sub lvTemplates_AfterLabelEdit(ByVal sender As Object, ByVal e As LabelEditEventArgs)
        ' An empty or blank name cancels the edit, which puts the old text back.
        If String.IsNullOrEmpty(e.Label) OrElse e.Label.Trim = "" Then e.CancelEdit = True : Return
        Dim item As ListViewItem = lvTemplates.Items(e.Item)
        ' The typed name is trimmed, so " Office " becomes Office.xml in TemplateDirectory.
        Dim newFile As String = Path.Combine(TemplateDirectory, e.Label.Trim & ".xml")
        If File.Exists(newFile) Then
            MessageBox.Show(Me, "A template named '" & e.Label.Trim & "' already exists.", Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ' An existing file is never overwritten; the label reverts to its old text.
            e.CancelEdit = True
            Return
        End If
        File.Move(CStr(item.Tag), newFile)
        ' Tag must follow the move, or a later delete or rename would use the old path.
        item.Tag = newFile
        m_Changed = True
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        If m_Changed Then fMain.ToolBox.ReInitailizeToolBox()
    End Sub
End Class
