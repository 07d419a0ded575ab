' Builds the table graphics for the report's schedules. BomSchedule clears its rows and rebuilds
' them from an XML fixtures file in the design surface's working directory, using one fixture row
' plus component rows cloned from row templates, and then sizes itself from the measured rows.
' LuminaireSchedule lets the base class load its rows first. It then finds each row's photometric
' file under the Products folder, fills blank cells from that file, and caches generated polar
' plots and thumbnails next to it. The remaining tables only set a display name, an icon and
' data-binding or auto-sizing flags.
Option Explicit On

Imports CYRINO.GraphicObjects
Imports System.Drawing.Printing
Imports CYRINO.GraphicObjects.Enums
Imports CYRINO.CHelpers.StringUtil
Imports CYRINO.GraphicObjects.Utility
Imports System.Environment
Imports CYRINO.CHelpers
Imports System


Namespace GraphicObjects

	''' <summary>
	''' BOM schedule output
	''' </summary>
	Public Class BomSchedule
		Inherits TableGraphic

		''' <summary>
		''' Holds per-fixture values while rows are built; LoadDataSet fills only qty and typeLabel
		''' and copies them into the fixture row's cells.
		''' </summary>
		Private Structure FixtureType
			Dim qty As Single
			Dim name As String
			Dim typeLabel As String
			Dim desc As String
			Dim image As Image
		End Structure

		Private Structure LuminaireType
			Dim qty As Single
			Dim name As String
			Dim typeLabel As String
			Dim desc As String
			Dim image As Image
		End Structure

		Private Structure AreaType
			Dim name As String
		End Structure

		Private Enum CompTypes
			Luminaire
			Pole
			Other
		End Enum

		''' <summary>
		''' Matching is case-insensitive through ToLower, so "Pole" and "POLE" both map to Pole; any
		''' other text, including an empty string, maps to Other.
		''' </summary>
		Private Function GetComponentType(ByVal s As String) As CompTypes
			If s.ToLower = "luminaire" Then Return CompTypes.Luminaire
			If s.ToLower = "pole" Then Return CompTypes.Pole
			Return CompTypes.Other
		End Function

		Private AreasTable As TableGraphic
		Private AreaTable As TableGraphic
		Private FixtureTable As TableGraphic
		Private CompTable As TableGraphic
		Private m_FixtureObject As BaseContainer

		''' <summary>
		''' Gives a default width of 650 and sets the same data-bound, bound-column and bound-row
		''' flags as LuminaireSchedule, while the simpler tables below set auto-sized columns
		''' instead.
		''' </summary>
		Public Sub New()
			MyBase.New()
			Width = 650
			Me.m_DataBound = True
			m_HasBoundColumns = True
			m_HasBoundRows = True
		End Sub

		Public Overrides ReadOnly Property Name() As String
			Get
				Return "Bill of Materials"
			End Get
		End Property

		Public Overrides ReadOnly Property IconImage() As Image
			Get
				Return My.Resources.Print_LuminaireSchedule
			End Get
		End Property

		Public Function LoadSchema(ByVal SchemaFile As String) As Boolean
			SchemaFile = Application.StartupPath & "\Schema\Northlight.xml"
			Return True
		End Function

		Public ProjDirectory As String

		''' <summary>
		''' Rebuilds Rows from /project/fixtures in the luminaire schedule XML and ignores
		''' FirstTimeLoaded. DataSource is set to the bare file name before the existence check, so
		''' it changes even when the file is absent.
		''' </summary>
		Public Overrides Function LoadDataSet(ByVal FirstTimeLoaded As Boolean) As Boolean

			Dim strTableFile As String = "Luminaire Schedule_Adv.xml"
			' WorkingDirectory is joined by plain concatenation, so it must already end with a
			' path separator.
			Dim fileFullPath As String = Me.DesignSurface.WorkingDirectory & strTableFile
			DataSource = strTableFile

			If IO.File.Exists(fileFullPath) = True Then

				Dim dsDoc As New Xml.XmlDocument
				dsDoc.Load(fileFullPath)

				Me.m_DataBound = True

				Dim fromXMLUtil As New Utility.FromXMLUtility
				' Existing rows are discarded so that a reload does not duplicate fixtures; every
				' row added below comes from a row template.
				Rows.Clear()

				Dim fixtures As Xml.XmlNode
				Dim fixture As Xml.XmlNode

				fixtures = dsDoc.SelectSingleNode("/project/fixtures")

				Dim col_counter As Integer = 0
				Dim row_counter As Integer = 0
				Dim fixtureRowSpan As Integer = 0
				fixtureRowSpan = 0
				Dim imageRef As String

				col_counter = 0

				' Each child of fixtures yields one fixture row. Quantity and type are read
				' outside the Try, so a quantity that CSng cannot parse ends the whole load.
				For Each fixture In fixtures.ChildNodes
					fixtureRowSpan = 0
					col_counter += 1

					Dim fixt As New FixtureType

					'get retrieve component informations
					fixt.qty = CSng(fromXMLUtil.GetNodeFromName("quantity", fixture, -1).InnerText)
					fixt.typeLabel = fromXMLUtil.GetNodeFromName("type", fixture, -1).InnerText

					Dim row As TableRow = GetRowTemplate("fixture").Clone

					' Cell filling is wrapped so that a missing column or a bad image reference
					' leaves the row partly filled instead of aborting the load.
					Try

						row.Cells(Me.GetColumnIndex("quantity")).Text = CStr(fixt.qty)
						row.Cells(Me.GetColumnIndex("type")).Text = fixt.typeLabel


						imageRef = fromXMLUtil.GetAttributeValueFromName("imageref", fromXMLUtil.GetNodeFromName("symbol", fixture, -1))
						If imageRef <> "" Then
							row.Cells(Me.GetColumnIndex("symbol")).Image = fromXMLUtil.GetImagefromRefString(imageRef, Me.DesignSurface.WorkingDirectory)
						End If

						imageRef = fromXMLUtil.GetAttributeValueFromName("imageref", fromXMLUtil.GetNodeFromName("packageimage", fixture, -1))
						If imageRef <> "" Then
							row.Cells(Me.GetColumnIndex("packageimage")).Image = fromXMLUtil.GetImagefromRefString(imageRef, Me.DesignSurface.WorkingDirectory)
						End If

					Catch ex As Exception

					End Try

					' Fixtures with zero or negative quantity are dropped together with their
					' components; for example, quantity 0 adds no rows at all.
					If fixt.qty > 0 Then

						Me.Rows.Add(row)

						'get all components
						Dim componentsNode As Xml.XmlNode = fromXMLUtil.GetNodeFromName("components", fixture, -1)
						Dim compRow As TableRow
						row_counter = 0
						Dim row2 As TableRow
						' The fixture row doubles as the first component's line, and later
						' components get a fresh "component" row. Every component also adds a
						' "component2" description row, so three components add six rows: fixture
						' and description, then component and description twice.
						For Each componentNode As Xml.XmlNode In componentsNode.ChildNodes
							row_counter += 1
							fixtureRowSpan += 2

							' The span grows by 2 per component and is rewritten on each pass. The
							' fixture's symbol, type, quantity and package image cells therefore
							' cover every line its components use; with three components the span
							' ends at 6.
							row.Cells(Me.GetColumnIndex("symbol")).RowSpan = fixtureRowSpan
							row.Cells(Me.GetColumnIndex("type")).RowSpan = fixtureRowSpan
							row.Cells(Me.GetColumnIndex("quantity")).RowSpan = fixtureRowSpan
							row.Cells(Me.GetColumnIndex("packageimage")).RowSpan = fixtureRowSpan

							If row_counter = 1 Then
								compRow = row
							Else
								compRow = GetRowTemplate("component").Clone
								Me.Rows.Add(compRow)
							End If

							Dim s As String = componentNode.InnerXml

							' Any column whose key matches a child element of the component is
							' filled with that element's text; cells with no matching element keep
							' the template text.
							For j As Integer = 0 To Me.Columns.Count - 1
								Dim propvalue As Xml.XmlNode = fromXMLUtil.GetNodeFromName(Me.Columns(j).ColumnKey, componentNode, -1)
								If Not IsNothing(propvalue) Then
									compRow.Cells(j).Text = propvalue.InnerText
								End If
							Next

							' A span of 2 makes the image and quantity cells sit beside both the
							' component line and its description line.
							compRow.Cells(Me.GetColumnIndex("image")).RowSpan = 2
							compRow.Cells(Me.GetColumnIndex("quantity")).RowSpan = 2
							imageRef = fromXMLUtil.GetAttributeValueFromName("imageref", fromXMLUtil.GetNodeFromName("image", componentNode, -1))
							If imageRef <> "" Then
								compRow.Cells(Me.GetColumnIndex("image")).Image = fromXMLUtil.GetImagefromRefString(imageRef, Me.DesignSurface.WorkingDirectory)
							End If

							row2 = GetRowTemplate("component2").Clone
							' The description is read without a guard, so each component is
							' expected to carry one.
							Dim desc As String = fromXMLUtil.GetNodeFromName("description", componentNode, -1).InnerText
							row2.Cells(Me.GetColumnIndex("catalog")).Text = desc
							Me.Rows.Add(row2)
						Next

					End If
					col_counter += 1

				Next


				'if we're not saving just update our height to the total of the rows
				Dim gfxBitmap As New Bitmap(100, 100)
				' An offscreen 100x100 bitmap supplies a Graphics for layout and measuring without
				' drawing to the screen.
				Dim gfx As Drawing.Graphics = Drawing.Graphics.FromImage(gfxBitmap)

				' Draw data is rebuilt and the object invalidated five times before the rows are
				' measured, and again after the height changes.
				For i As Integer = 0 To 4

					UpdateDrawData(gfx)
					InvalidateObject()

				Next

				DesignSurface.Invalidate()


				' Height is the sum of each row's measured height at the current Scale plus a
				' margin of 60; for example, ten rows of 20 give 260.
				Dim newHeight As Single = 0
				For Each row As TableRow In Me.Rows
					newHeight += row.GetRowHeight(gfx, Me, Scale, -1)
				Next

				Me.Height = CDbl(newHeight + CSng(60))
				Me.EditState = TableGraphic.editStates.ListMode


				For i As Integer = 0 To 4
					UpdateDrawData(gfx)
					InvalidateObject()
				Next

				DesignSurface.Invalidate()

				InvalidateObject()
				DesignSurface.ThrowPaintEvent()
				DesignSurface.ThrowPaintEvent()
				InvalidateObject()
				DesignSurface.ThrowPaintEvent()

				' The measuring Graphics and bitmap are released only after the last
				' UpdateDrawData call that uses them.
				gfx.Dispose()
				gfxBitmap.Dispose()
				fromXMLUtil = Nothing

				Return True

			End If

		End Function

	End Class

	''' <summary>
	''' Unlike BomSchedule, this table relies on the base LoadDataSet to produce its rows and then
	''' post-processes each row using its photometric file.
	''' </summary>
	Public Class LuminaireSchedule
		Inherits TableGraphic

		Public Sub New()
			MyBase.New()
			Me.m_DataBound = True
			m_HasBoundColumns = True
			m_HasBoundRows = True
		End Sub

		Public Overrides ReadOnly Property Name() As String
			Get
				Return "Luminaire Schedule"
			End Get
		End Property

		Public Overrides ReadOnly Property IconImage() As Image
			Get
				Return My.Resources.Print_LuminaireSchedule
			End Get
		End Property

		''' <summary>
		''' Returns True when a filename or iesfile column is found. Otherwise the function ends
		''' without a Return and yields False, and the base load's result is not used.
		''' </summary>
		Public Overrides Function LoadDataSet(ByVal FirstTimeLoaded As Boolean) As Boolean
			MyBase.LoadDataSet(FirstTimeLoaded)

			Dim FromXMLUtil As New FromXMLUtility
			Dim PhotometryTool As New PhotometryTELDENO.PhotomTeldeno
			Const strLUXLicense As String = "YOUR_PHOTOMETRY_LICENSE_GUID"
			PhotometryTool.ValidateLicenseGUID(strLUXLicense)
			' Plot colours are applied to the tool before any file is parsed, so every polar plot
			' made in this load shares one style.
			SetImageStyles(PhotometryTool)
			Dim polarPlotObtained As Boolean = False
			Dim iFilenameColumnIndex, iDistributionColumnIndex, iPlotColumnIndex, iImageColumnIndex As Integer
			Dim iManufacturerColumnIndex, iLumensColumnIndex, iLumensPerLampColumnIndex, iEfficiencyColumnIndex As Integer
			' If looking up the "filename" key throws, the "iesfile" key is used instead.
			Try
				iFilenameColumnIndex = GetColumnIndex("filename")
			Catch ex As Exception
				iFilenameColumnIndex = GetColumnIndex("iesfile")
			End Try

			iDistributionColumnIndex = GetColumnIndex("distribution")
			iPlotColumnIndex = GetColumnIndex("plot")
			iImageColumnIndex = GetColumnIndex("image")

			iManufacturerColumnIndex = GetColumnIndex("manufacturer")
			iLumensColumnIndex = GetColumnIndex("lumens")
			iLumensPerLampColumnIndex = GetColumnIndex("lumensperlamp")
			' Efficiency is optional: its index stays -1 unless the lookup succeeds, and every
			' later use checks for a value above -1.
			iEfficiencyColumnIndex = -1
			Try
				iEfficiencyColumnIndex = GetColumnIndex("efficiency")
			Catch ex As Exception

			End Try

			If iFilenameColumnIndex <> -1 Then

				For Each row As TableRow In Me.Rows

					' The folder name is the file's base name with spaces turned into underscores,
					' while the file inside keeps its own name; "Area Light.ies" resolves to
					' Products\Area_Light\Area Light.ies under the working directory.
					Dim origfileLabel As String = IO.Path.GetFileNameWithoutExtension(row.Cells(iFilenameColumnIndex).Text).Replace(" ", "_")
					Dim fullfilepath As String = DesignSurface.WorkingDirectory & "Products\" & origfileLabel & "\" & IO.Path.GetFileName(row.Cells(iFilenameColumnIndex).Text)

					' The cached plot path is built from fullfilepath's base name before any
					' fallback search replaces fullfilepath.
					Dim plotImageFile As String = DesignSurface.WorkingDirectory & "Products\" & IO.Path.GetFileNameWithoutExtension(fullfilepath) & "\" & "polarplot.png"
					Dim filename As String = row.Cells(iFilenameColumnIndex).Text
					' The original cell text is kept in filename for path building, and the cell
					' itself is reduced to the bare file name for display.
					row.Cells(iFilenameColumnIndex).Text = IO.Path.GetFileName(row.Cells(iFilenameColumnIndex).Text)
					If Not IO.File.Exists(fullfilepath) Then

						Try
							' When the expected file is missing, a lowercased path without ".ies"
							' is renamed to the expected name; a failed rename is ignored.
							Rename(fullfilepath.ToLower.Replace(".ies", ""), fullfilepath)
							System.Threading.Thread.Sleep(500)
						Catch ex As Exception

						End Try

						' As a last resort, the parent of the working directory is searched for
						' .ies files whose base name starts with the expected one. The loop keeps
						' overwriting fullfilepath, so the last match in GetFiles order wins.
						If Not IO.File.Exists(fullfilepath) Then

							'get one directory up to look for the file.
							Dim updir As String = CYRINO.CHelpers.FileIO.GoUpOneDirectory(Me.DesignSurface.WorkingDirectory)
							Dim fn As String = IO.Path.GetFileNameWithoutExtension(fullfilepath)
							Dim files() As String = IO.Directory.GetFiles(updir, "*.ies")

							For Each f As String In files
								If IO.Path.GetFileNameWithoutExtension(f).StartsWith(fn) Then
									fullfilepath = f
								End If
							Next

						End If


					End If
					If IO.File.Exists(fullfilepath) Then

						Try
							' Parsing and calculation feed every photometry-derived cell below.
							' Any exception skips the rest of this row's photometry, but the
							' thumbnail step still runs.
							PhotometryTool.ParseFile(fullfilepath, True, True)
							PhotometryTool.RunCalculations(True, True)

							Dim keywordVal As String

							'###########################################3
							keywordVal = PhotometryTool.DataClass.KeyWords.DISTRIBUTION
							' The distribution and manufacturer keywords fill only blank cells, so
							' values already in the data set take priority.
							If keywordVal <> "" Then
								If iDistributionColumnIndex > -1 Then
									If row.Cells(iDistributionColumnIndex).Text = "" Then
										row.Cells(iDistributionColumnIndex).Text = keywordVal
									End If
								End If
							End If

							''#########################################3
							keywordVal = PhotometryTool.DataClass.KeyWords.MANUFAC
							If keywordVal <> "" Then
								If iManufacturerColumnIndex > -1 Then
									If row.Cells(iManufacturerColumnIndex).Text = "" Then
										row.Cells(iManufacturerColumnIndex).Text = keywordVal
									End If
								End If
							End If
							'been having some problems getting images on my machine for 64bit. Was easier to just make the file on the fly

							If iEfficiencyColumnIndex > -1 Then
								If row.Cells(iEfficiencyColumnIndex).Text = "" Then
									' CInt rounds half to even, so an efficiency of 72.5 is shown
									' as "72%".
									row.Cells(iEfficiencyColumnIndex).Text = CInt(PhotometryTool.DataClass.EfficiencyFromOriginal) & "%"
								End If
							End If

							If iLumensColumnIndex > -1 Then
								' Lumen values are rounded to whole numbers even when already
								' present, and non-numeric text is left as is; Math.Round also
								' rounds half to even, so 1250.5 becomes 1250.
								If IsNumeric(row.Cells(iLumensColumnIndex).Text) Then
									row.Cells(iLumensColumnIndex).Text = CStr(Math.Round(CDbl(row.Cells(iLumensColumnIndex).Text), 0))
								End If
							End If

							If iLumensPerLampColumnIndex > -1 Then
								If IsNumeric(row.Cells(iLumensPerLampColumnIndex).Text) Then
									row.Cells(iLumensPerLampColumnIndex).Text = CStr(Math.Round(CDbl(row.Cells(iLumensPerLampColumnIndex).Text), 0))
								End If
							End If
							If iPlotColumnIndex > -1 Then
								' A plot is generated only when the cell has no image, and it is
								' written to disk only when the cached png is absent, so later
								' loads reuse the file.
								If row.Cells(iPlotColumnIndex).Image Is Nothing Then
									Dim polarPlotImage As Bitmap
									If IO.File.Exists(plotImageFile) = False Then
										polarPlotImage = CType(PhotometryTool.MakeSimplePolarPlotToImage(PhotometryTELDENO.Enums.LegendStyle.Centered, Color.White, True, True, True, 15 * 6.66, True, True, 3 * 96.6, True), Bitmap)

										' The target folder is created first so that ImageToFile
										' has somewhere to write.
										Dim folder As String = System.IO.Path.GetDirectoryName(plotImageFile)
										If System.IO.Directory.Exists(folder) = False Then
											System.IO.Directory.CreateDirectory(folder)
										End If

										PhotometryTool.ImageToFile(polarPlotImage, plotImageFile)
										polarPlotImage.Dispose()
									End If

									If System.IO.File.Exists(plotImageFile) Then
										polarPlotImage = CType(Imaging.ImagingUtility.GetImageFromFile(plotImageFile), Bitmap)
										' ImageRef stores the path relative to the working
										' directory by cutting off its prefix, which holds because
										' plotImageFile is built starting from WorkingDirectory.
										row.Cells(iPlotColumnIndex).ImageRef = plotImageFile.Substring(DesignSurface.WorkingDirectory.Length)
										row.Cells(iPlotColumnIndex).Image = polarPlotImage
										row.Cells(iPlotColumnIndex).TextVerticalAlign = VerticalAlignments.Top
									End If

								End If
							End If

							' A single row with a plot image is enough to keep the plot column
							' visible.
							If iPlotColumnIndex > -1 Then
								If row.Cells(iPlotColumnIndex).Image IsNot Nothing Then
									polarPlotObtained = True
								End If
							End If
						Catch ex As Exception

						End Try


					End If


					''##################################################################33
					If iImageColumnIndex > -1 Then
						' The thumbnail path is kept relative so it can serve as the cell's
						' ImageRef. When no thumbnail exists yet, image.jpg, or else image.png, in
						' the same product folder is the source.
						Dim imageFile As String = "Products\" & origfileLabel & "\thumbnail.jpg"
						Dim imageFileFullPath As String = DesignSurface.WorkingDirectory & imageFile
						If Not IO.File.Exists(imageFileFullPath) Then

							'try generating it since we don't have a thumbnail.
							Dim sourceImagePath As String = DesignSurface.WorkingDirectory & "Products\" & origfileLabel & "\image.jpg"

							If Not IO.File.Exists(sourceImagePath) Then
								sourceImagePath = DesignSurface.WorkingDirectory & "Products\" & origfileLabel & "\image.png"
							End If

							Try
								'see if we can get an image loaded.
								'use try since not every file would have an image. For now only loads in jpg or png.
								Dim img As Image = Imaging.ImagingUtility.GetImageFromFile(sourceImagePath)

								'first modify it if it's not a thumbnail
								If img.Width > 150 Then

									' Images wider than 150 are shrunk to fit a 150 by 150 bound;
									' the clone is kept, and both the original and the
									' intermediate thumbnail are disposed.
									Dim original As Image = img
									Dim thumb As Image = Imaging.ImagingUtility.CreateThumbNail(img, 150, 150)
									img = CType(thumb.Clone, Image) 'resizes to max size 150 width or height
									thumb.Dispose()
									original.Dispose()

								End If
								Try
									'useful for bill of materials
									Using stream As New IO.MemoryStream()

										' Saving the image in its own format to a memory stream
										' and then converting it to JPG is tried first; if that
										' throws, the image is saved directly as JPEG.
										img.Save(stream, img.RawFormat)
										Imaging.ImagingUtility.SaveImageAsJPG(imageFileFullPath, stream.ToArray)

									End Using
								Catch
									'save it off as a jpg
									img.Save(imageFileFullPath, Drawing.Imaging.ImageFormat.Jpeg) 'have to save the file and then can load it back in
								End Try
								img.Dispose()


							Catch ex As Exception

							End Try
							'end of getting generating a thumbnail.
						End If

						row.Cells(iImageColumnIndex).TextVerticalAlign = Enums.VerticalAlignments.Top
						' An ImageRef already set on the cell is kept, so only empty references
						' are pointed at the thumbnail.
						If String.IsNullOrEmpty(row.Cells(iImageColumnIndex).ImageRef) Then
							row.Cells(iImageColumnIndex).ImageRef = imageFile
						End If
						If IO.File.Exists(imageFileFullPath) Then

							Try

								Dim img As Image = FromXMLUtil.GetImagefromRefString(imageFile, DesignSurface.WorkingDirectory)

								'first modify it if it's a too large of an image

								If img.Width > 150 Then

									' A stored thumbnail wider than 150 is shrunk again, and its
									' file is replaced so that the next load finds one within
									' bounds.
									Dim original As Image = img
									Dim thumb As Image = Imaging.ImagingUtility.CreateThumbNail(img, 150, 150)
									img = CType(thumb.Clone, Image) 'resizes to max size 150 width or height
									thumb.Dispose()
									original.Dispose()
									row.Cells(iImageColumnIndex).Image = img
									'fix so no matter what it is still 150 150
									If IO.File.Exists(imageFileFullPath) Then IO.File.Delete(imageFileFullPath)
									Try
									Using stream As New IO.MemoryStream()

										img.Save(stream, img.RawFormat)
										Imaging.ImagingUtility.SaveImageAsJPG(imageFileFullPath, stream.ToArray)

									End Using
									Catch
										img.Save(imageFileFullPath, Drawing.Imaging.ImageFormat.Jpeg)
									End Try


								End If

								row.Cells(iImageColumnIndex).Image = img

							Catch ex As Exception

							End Try

						End If

					End If


				Next

				' Hiding the plot column when no row produced a plot keeps an empty column out of
				' the table.
				If iPlotColumnIndex > -1 Then
					If Not polarPlotObtained Then
						Columns(iPlotColumnIndex).Visible = False
					End If
				End If

				Dim luminaire_xml_fullpath As String = DesignSurface.WorkingDirectory & DataSource
				' Saved column widths are applied only when the columns have not been modified.
				' Each width gets 6 added, and a missing or non-numeric width records 0, so widths
				' stay at the same index as their keys.
				If IO.File.Exists(luminaire_xml_fullpath) AndAlso Not HasModifiedColumns Then

					Dim doc As New Xml.XmlDocument
					doc.Load(luminaire_xml_fullpath)

					Dim col_counter As Integer = 0
					Dim columnsNode As Xml.XmlNode = doc.SelectSingleNode("/dataset/columns")
					Dim columnnames As New ArrayList
					Dim columnwidths As New ArrayList
					If Not IsNothing(columnsNode) Then
						For Each columnNode As Xml.XmlNode In columnsNode
							columnnames.Add(FromXMLUtil.GetElementValue("key", columnNode))
							Try
								columnwidths.Add(CInt(FromXMLUtil.GetElementValue("width", columnNode)) + 6)
							Catch ex As Exception
								columnwidths.Add(0)

							End Try

							col_counter += 1

						Next


						If col_counter > 0 Then
							For Each col As TableColumn In Me.Columns
								Dim i As Integer = 0

								For Each cln As Object In columnnames
									' For each table column, the first saved entry with a matching
									' key and a positive width sets ColumnWidth; a saved width of
									' 100 is stored as 106. The counter i walks columnwidths in
									' step with columnnames.
									If cln.ToString = col.ColumnKey And columnwidths(i) > 0 Then
										col.ColumnWidth = CInt(columnwidths(i))
										Exit For
									End If
									i += 1
								Next

							Next
						End If


					End If

				End If

				Me.InvalidateObject()

				Return True

			End If

		End Function


		''' <summary>
		''' Sets plot colours on the tool's session settings, which the polar plots it makes
		''' afterwards use.
		''' </summary>
		Public Sub SetImageStyles(ByRef PhotomTELDENO As PhotometryTELDENO.PhotomTeldeno)
			PhotomTELDENO.SessionSettings.Color_Border = Color.LightGray
			PhotomTELDENO.SessionSettings.Color_BottomGradient = Color.White
			PhotomTELDENO.SessionSettings.Color_TopGradient = Color.White
			PhotomTELDENO.SessionSettings.Color_TextData = Color.Black
			PhotomTELDENO.SessionSettings.Color_TextTitle = Color.Black
			PhotomTELDENO.SessionSettings.Color_TextLegend = Color.DarkBlue
			PhotomTELDENO.SessionSettings.Color_BottomGradientGrid = Color.White
			PhotomTELDENO.SessionSettings.Color_TopGradientGrid = Color.White
			PhotomTELDENO.SessionSettings.Color_Gridline = Color.LightGray
			PhotomTELDENO.SessionSettings.Color_Border = Color.White
		End Sub


	End Class

	Public Class LuminaireLocations
		Inherits TableGraphic

		''' <summary>
		''' Sets the data-bound flag with auto-sized columns but no bound-row flags; with no
		''' LoadDataSet override, loading is left to the base class.
		''' </summary>
		Public Sub New()
			MyBase.New()
			Me.m_DataBound = True
			m_AutoSizeColumns = True
		End Sub

		Public Overrides ReadOnly Property Name() As String
			Get
				Return "Luminaire Locations"
			End Get
		End Property

		Public Overrides ReadOnly Property IconImage() As Image
			Get
				Return My.Resources.Print_LuminaireLocations
			End Get
		End Property

	End Class


	''' <summary>
	''' materials list.
	''' </summary>
	Public Class SurfaceSchedule
		Inherits TableGraphic

		''' <summary>
		''' Like LuminaireLocations, this table only sets the data-bound and auto-size flags and
		''' loads through the base class.
		''' </summary>
		Public Sub New()
			MyBase.New()
			Me.m_DataBound = True
			m_AutoSizeColumns = True
		End Sub

		Public Overrides ReadOnly Property Name() As String
			Get
				Return "Surface Schedule"
			End Get
		End Property

		Public Overrides ReadOnly Property IconImage() As Image
			Get
				Return My.Resources.Print_SurfaceSchedule
			End Get
		End Property

	End Class

	Public Class LightLevelStatistics
		Inherits TableGraphic

		''' <summary>
		''' Uses the same data-bound, auto-sized setup as the other plain tables, with its own name
		''' and icon.
		''' </summary>
		Public Sub New()
			MyBase.New()
			Me.m_DataBound = True
			m_AutoSizeColumns = True
		End Sub

		Public Overrides ReadOnly Property Name() As String
			Get
				Return "Light Level Statistics"
			End Get
		End Property

		Public Overrides ReadOnly Property IconImage() As Image
			Get
				Return My.Resources.Print_Statistics
			End Get
		End Property

	End Class

	Public Class PowerStatistics
		Inherits TableGraphic

		''' <summary>
		''' Uses the same data-bound, auto-sized setup, differing only in name and icon.
		''' </summary>
		Public Sub New()
			MyBase.New()
			Me.m_DataBound = True
			m_AutoSizeColumns = True
		End Sub

		Public Overrides ReadOnly Property Name() As String
			Get
				Return "Power Density Statistics"
			End Get
		End Property

		Public Overrides ReadOnly Property IconImage() As Image
			Get
				Return My.Resources.Print_PowerZones
			End Get
		End Property

	End Class


End Namespace
