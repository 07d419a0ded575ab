' Keeps the print editor's user settings in one SettingValues structure and moves them to and from
' the printeditor section of the application-data INI file. LoadSettings reads each key as a
' string with a fallback default, converts it with CInt, CSng or FromXMLUtility.GetSingle, then
' repairs too-small or empty values; SaveSettings writes the same keys back. The Max form fields
' are neither read nor written by these two methods.
Option Compare Text
Imports System.Reflection
Imports CYRINO.ProductSelection
Imports CYRINO.GraphicObjects

Public Class clsSettings
	''' <summary>
	''' Filled by LoadSettings and read by SaveSettings; a new instance starts with zeros, False and
	''' Nothing.
	''' </summary>
	Public Items As SettingValues
	Structure SettingValues
		Public LastOpenPath As String
		Public LastExportDir As String
		Public LastExportFormat As Integer
		Public SideBarAutoHide As Boolean
		Public SideBarIndex As Integer
		Public SideBarWidth As Integer
		Public FormLeft As Integer
		Public FormTop As Integer
		Public FormWidth As Integer
		Public FormHeight As Integer
		Public MaxFormLeft As Integer
		Public MaxFormTop As Integer
		Public MaxFormWidth As Integer
		Public MaxFormHeight As Integer
		Public WindowState As Integer

		'printsetup settings
		Public ShowBuzyBar As Boolean
		Public ApplyAllPrintSettings As Boolean
		Public defPrinterName As String
		Public defPaperName As String
		Public defPageWidth As Single
		Public defPageHeight As Single
		Public defMarginTop As Single
		Public defMarginBottom As Single
		Public defMarginRight As Single
		Public defMarginLeft As Single
		Public defPageOrientation As Integer
		Public defIsCustomPaperSize As Boolean
	End Structure
	Sub New()
		Items = New SettingValues
	End Sub
	''' <summary>
	''' load settings
	''' </summary>
	Public Sub LoadSettings()
		Dim xml As New GraphicObjects.Utility.FromXMLUtility
		''get the settings file name
		Dim IniFileName As String = ""
		Try
			' If the INI path cannot be resolved, the error is reported and Items keeps its
			' current values.
			IniFileName = ProductDataBase.AppDataINIFile()
		Catch ex As Exception
			ErrorHandle("Cannot load settings.", ex, "LoadSettings", "", False, True)
			Exit Sub
		End Try

		Dim Ini As New clsINIFile(IniFileName)
		With Items
			.LastOpenPath = Ini.GetString("printeditor", "LastOpenPath", "")
			.LastExportDir = Ini.GetString("printeditor", "LastExportDir", "")
			' CInt throws on a non-numeric entry, and only SideBarWidth below turns that into a
			' settings-file message.
			.LastExportFormat = CInt(Ini.GetString("printeditor", "LastExportFormat", "1"))

			' The key is named SideBarVisible but feeds SideBarAutoHide; SaveSettings writes it
			' back under the same key, so the pair stays consistent.
			.SideBarAutoHide = Ini.GetBooleanString("printeditor", "SideBarVisible", "False")
			Try
				.SideBarWidth = CInt(Ini.GetString("printeditor", "SideBarWidth", CStr(180)))
			Catch ex As Exception
				Throw New System.Exception("Cannot load settings file: " & ProductDataBase.AppDataINIFile)
			End Try

			.SideBarIndex = CInt(Ini.GetString("printeditor", "SideBarIndex", CStr(0)))

			.FormWidth = CInt(Ini.GetString("printeditor", "FormWidth", CStr(0)))
			.FormHeight = CInt(Ini.GetString("printeditor", "FormHeight", CStr(0)))
			.FormTop = CInt(Ini.GetString("printeditor", "FormTop", CStr(0)))
			.FormLeft = CInt(Ini.GetString("printeditor", "FormLeft", CStr(0)))
			.WindowState = CInt(Ini.GetString("printeditor", "WindowState", CStr(2)))

			' Repairs: a stored width of 40 becomes 180, and empty paths default to the Documents
			' folder passed through AddBackSlash.
			If .SideBarWidth < 60 Then .SideBarWidth = 180
			If .LastOpenPath = "" Then .LastOpenPath = AddBackSlash(My.Computer.FileSystem.SpecialDirectories.MyDocuments)
			If .LastExportDir = "" Then .LastExportDir = AddBackSlash(My.Computer.FileSystem.SpecialDirectories.MyDocuments)

			.ShowBuzyBar = Ini.GetBooleanString("printeditor", "ShowBuzyBar", "True")
			.ApplyAllPrintSettings = Ini.GetBooleanString("printeditor", "ApplyAllPrintSettings", "True")

			.defPrinterName = Ini.GetString("printeditor", "defPrinterName", "")
			.defPaperName = Ini.GetString("printeditor", "defPaperName", "")

			' Page sizes are parsed with CSng, which follows the current culture, whereas margins
			' go through FromXMLUtility.GetSingle.
			.defPageWidth = CSng(Ini.GetString("printeditor", "defPageWidth", "0"))
			.defPageHeight = CSng(Ini.GetString("printeditor", "defPageHeight", "0"))
			.defMarginTop = xml.GetSingle(Ini.GetString("printeditor", "defMarginTop", "0"))
			.defMarginBottom = xml.GetSingle(Ini.GetString("printeditor", "defMarginBottom", "0"))
			.defMarginRight = xml.GetSingle(Ini.GetString("printeditor", "defMarginRight", "0"))
			.defMarginLeft = xml.GetSingle(Ini.GetString("printeditor", "defMarginLeft", "0"))
			.defPageOrientation = CInt(Ini.GetString("printeditor", "defPageOrientation", "0"))
			.defIsCustomPaperSize = Ini.GetBooleanString("printeditor", "defIsCustomPaperSize", "False")

		End With
	End Sub

	''' <summary>
	''' save settings
	''' </summary>
	Public Sub SaveSettings()
		' Unlike LoadSettings, a failure to resolve the INI path here propagates to the caller.
		Dim Ini As New clsINIFile(ProductDataBase.AppDataINIFile)
		With Items
			' Appending empty text turns Nothing into an empty string before writing.
			Ini.WriteString("printeditor", "LastOpenPath", .LastOpenPath & "")
			Ini.WriteString("printeditor", "LastExportDir", .LastExportDir & "")
			Ini.WriteString("printeditor", "LastExportFormat", .LastExportFormat & "")

			' Booleans and numbers are converted to text implicitly, so a width of 180 is stored
			' as "180" and read back by CInt.
			Ini.WriteString("printeditor", "SideBarVisible", .SideBarAutoHide)
			Ini.WriteString("printeditor", "SideBarIndex", .SideBarIndex)
			Ini.WriteString("printeditor", "SideBarWidth", .SideBarWidth)
	
			Ini.WriteString("printeditor", "FormWidth", .FormWidth)
			Ini.WriteString("printeditor", "FormHeight", .FormHeight)

			Ini.WriteString("printeditor", "FormLeft", .FormLeft)
			Ini.WriteString("printeditor", "FormTop", .FormTop)
			Ini.WriteString("printeditor", "WindowState", .WindowState)

			Ini.WriteString("printeditor", "ShowBuzyBar", .ShowBuzyBar.ToString)
			Ini.WriteString("printeditor", "ApplyAllPrintSettings", .ApplyAllPrintSettings.ToString)

			Ini.WriteString("printeditor", "defPrinterName", .defPrinterName)
			Ini.WriteString("printeditor", "defPaperName", .defPaperName)

			' Singles are written with current-culture formatting, matching the CSng parse used
			' for page sizes on load.
			Ini.WriteString("printeditor", "defPageWidth", .defPageWidth)
			Ini.WriteString("printeditor", "defPageHeight", .defPageHeight)
			Ini.WriteString("printeditor", "defMarginTop", .defMarginTop)
			Ini.WriteString("printeditor", "defMarginBottom", .defMarginBottom)
			Ini.WriteString("printeditor", "defMarginRight", .defMarginRight)
			Ini.WriteString("printeditor", "defMarginLeft", .defMarginLeft)
			Ini.WriteString("printeditor", "defPageOrientation", .defPageOrientation)

			Ini.WriteString("printeditor", "defIsCustomPaperSize", .defIsCustomPaperSize.ToString)

		End With
	End Sub
	''' <summary>
	''' gets path to exe
	''' </summary>
	Public Function GetAppPath() As String
		' Removes the library's file name from its full location, leaving the folder with its
		' trailing separator; if the assembly file has another name, the full path is returned
		' unchanged.
		Return System.Reflection.Assembly.GetExecutingAssembly.Location.Replace("LT_InteropPrintEditor.dll", "")
	End Function
End Class
