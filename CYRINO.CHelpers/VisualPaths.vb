''' <summary>
''' Where the suite keeps its data: one folder named after the application under the common
''' (all users) and the user application-data folders. Paths end with "\".
''' </summary>
Public Class VisualPaths
    ''' <summary>
    ''' The product name of the program that started the process (its assembly name when it has
    ''' none), e.g. "CYRINO.PrintEditor".
    ''' </summary>
    Public Shared Function GetApplicationName() As String
        Dim asm = Reflection.Assembly.GetEntryAssembly()
        If asm Is Nothing Then Return "CYRINO"
        Dim prod = CType(Attribute.GetCustomAttribute(asm, GetType(Reflection.AssemblyProductAttribute)), Reflection.AssemblyProductAttribute)
        If prod IsNot Nothing AndAlso prod.Product <> "" Then Return prod.Product
        Return asm.GetName().Name
    End Function
    Public Shared Function GetCommonDataPath() As String
        Return FileIO.AddBackSlash(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)) & GetApplicationName() & "\"
    End Function
    Public Shared Function GetUserDataPath() As String
        Return FileIO.AddBackSlash(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)) & GetApplicationName() & "\"
    End Function
    ''' <summary>
    ''' Product version of visualmain.exe one folder above the program's folder, "" when it cannot
    ''' be read.
    ''' </summary>
    Public Shared Function GetVisualVersion_FromEXE() As String
        Try
            Dim exe = Path.Combine(Path.GetDirectoryName(System.Windows.Forms.Application.StartupPath), "visualmain.exe")
            Return FileVersionInfo.GetVersionInfo(exe).ProductVersion
        Catch ex As Exception
            Return ""
        End Try
    End Function
End Class
