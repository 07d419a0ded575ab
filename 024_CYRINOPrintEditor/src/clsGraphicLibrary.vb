' Finds plugin classes in the DLLs of a folder and later creates instances of them by reflection.
' LoadFromDirectory hands the folder to FindPlugins, which loads each DLL and has ExamineAssembly
' record every matching class into the list exposed by GraphicNameList. CreateInstance turns one
' record back into an object by reloading its assembly.
Imports System.Reflection
Public Class clsGraphicLibrary

    Public Structure AvailablePlugin
        Dim AssemblyPath As String
        Dim ClassName As String
        Dim Name As String
        Dim Desc As String
        Dim UniqueName As String

    End Structure

    Private _GraphicNameList() As AvailablePlugin

    Function LoadFromDirectory(ByVal strPath As String) As Boolean
        Dim cInterfaceName As String = "CYRINO.IGraphicLibrary.GraphicObjects.IGraphicObject"


        ' Returns True for any existing folder, even if no plugin is found.
        If System.IO.Directory.Exists(strPath) Then
            _GraphicNameList = FindPlugins(strPath, cInterfaceName)
            Return True
        End If

        Return False
    End Function

    Public Property GraphicNameList() As AvailablePlugin()
        Set(ByVal value As AvailablePlugin())
            _GraphicNameList = value
        End Set
        Get
            Return _GraphicNameList
        End Get
    End Property
    Function FindPlugins(ByVal strPath As String, ByVal strInterface As String) As AvailablePlugin()
        Dim ar As New ArrayList

        Dim cFile As String
        Dim Directories As String() = System.IO.Directory.GetFileSystemEntries(strPath, "*.dll")
        Dim i As Integer
        For i = 0 To Directories.Length - 1
            cFile = Directories(i)

            ' A DLL that fails to load or to list its types is skipped silently, so the scan goes
            ' on.
            Try
                Dim DLL As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(cFile)
                ExamineAssembly(DLL, strInterface, ar)

            Catch e As Exception

            End Try

        Next
        Dim AvailablePlugins(ar.Count - 1) As AvailablePlugin

        ' An empty scan returns Nothing rather than the empty array sized above.
        If ar.Count Then
            ar.CopyTo(AvailablePlugins)
            Return AvailablePlugins
        Else
            Return Nothing
        End If
    End Function

    Private Sub ExamineAssembly(ByVal objDLL As System.Reflection.Assembly, ByVal strInterface As String, ByVal Plugins As ArrayList)
        Dim objTypes As Type() = objDLL.GetTypes
        Dim Plugin As Type
        Dim PI As AvailablePlugin
        For Each Plugin In objTypes

            ' Only public, non-abstract types qualify; the interface is matched by full name,
            ' ignoring case.
            If Plugin.IsPublic AndAlso (Plugin.Attributes And TypeAttributes.Abstract) <> TypeAttributes.Abstract Then
                If Not (Plugin.GetInterface(strInterface, True) Is Nothing) Then
                    ' Name, Desc and UniqueName are left unset.
                    PI = New AvailablePlugin
                    PI.AssemblyPath = objDLL.Location
                    PI.ClassName = Plugin.FullName
                    Plugins.Add(PI)
                End If

            End If
        Next

    End Sub

    Shared Function CreateInstance(ByVal Plugin As AvailablePlugin) As Object

        Try

            Dim DLL As System.Reflection.Assembly
            DLL = System.Reflection.Assembly.LoadFrom(Plugin.AssemblyPath)
            ' Gives Nothing if the class is not found; load errors caught below also give Nothing.
            Return DLL.CreateInstance(Plugin.ClassName)
        Catch e As Exception
            Return Nothing
        End Try


    End Function
    ''' <summary>
    ''' Trims the path and ensures one trailing backslash, e.g. " C:\lib " gives "C:\lib\".
    ''' </summary>
    Function AddBackSlash(ByVal cPath As String) As String
        If cPath.Trim.EndsWith("\") Then Return cPath.Trim
        Return cPath.Trim & "\"
    End Function

End Class
