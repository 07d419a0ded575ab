' Dialog for choosing a template name. Setting TemplateDirectory fills the combo with the names of
' that folder's .xml files, and TemplateTypeName sets the caption. OK checks the name's length and
' asks before replacing an existing file, then closes with DialogResult.OK. The caller reads
' TemplateName.
Imports System.IO

Public Class frmTemplateSave
    Private _TemplateDirectory As String = ""
    Private _name As String = "User Template"

    Public Property TemplateName() As String
        Get
            ' Returns whatever the combo shows, typed or picked.
            Return ComboBox1.Text
        End Get
        Set(ByVal value As String)
            ComboBox1.Text = value
        End Set
    End Property

    Public Property TemplateDirectory() As String
        Get
            Return _TemplateDirectory

        End Get
        Set(ByVal value As String)
            _TemplateDirectory = value
            With ComboBox1
                .Items.Clear()
                Try
                    Dim files As String()
                    ' Lists only *.xml files directly in the folder, without extensions. A missing
                    ' or invalid folder leaves the list empty, because the exception is swallowed.
                    files = Directory.GetFiles(_TemplateDirectory, "*.xml")
                    For Each f As String In files
                        .Items.Add(Path.GetFileNameWithoutExtension(f))
                    Next
                Catch ex As Exception
                End Try
            End With
        End Set
    End Property


    Public Property TemplateTypeName() As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
            Me.Text = "Save " & _name & " As..."

        End Set
    End Property

    Private Sub Form1_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' Reassigning both properties on load rebuilds the list and caption from the stored
        ' values.
        TemplateDirectory = _TemplateDirectory
        TemplateTypeName = _name
    End Sub


    Private Sub bOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bOK.Click
        Dim t As String = ComboBox1.Text
        ' Names of three characters or fewer are rejected: "abc" fails, "abcd" passes.
        If String.IsNullOrEmpty(t) Or t.Length <= 3 Then
            MessageBox.Show("Template name must be at least 4 charactors in length.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        ' The path is the directory joined to the name with no separator, so TemplateDirectory
        ' must end with one for an existing template to be found.
        If File.Exists(_TemplateDirectory & t & ".xml") Then
            ' No, the default button, keeps the dialog open for another name; Yes closes it with
            ' OK.
            If MessageBox.Show("A template with the name '" & t & "' already exists. Replace?", Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
            Else
                DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            End If
        Else
            DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub


    Private Sub bCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bCancel.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
