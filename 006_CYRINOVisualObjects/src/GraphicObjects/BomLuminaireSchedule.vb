' Builds two design-surface graphics: a bill-of-materials table and a snapshot image. The table
' reads "Luminaire Schedule_Adv.xml" from the design surface working directory. For each fixture
' node it clones the "fixture", "component" and "component2" row templates, fills cells by column
' key, and merges the fixture cells vertically over the rows its components produce. It then runs
' layout passes on an off-screen bitmap and repaints the surface. The snapshot graphic records the
' image aspect ratio when an image is set, and on load reuses its data source as the image
' reference.
Imports CYRINO.GraphicObjects
Imports System.Math
Imports System.Drawing
Imports System.ComponentModel
Imports CYRINO.GraphicObjects.Enums

Namespace GraphicObjects

    ''' <summary>
    ''' A data-bound table whose rows are rebuilt from the project XML on each load rather than kept
    ''' as saved rows.
    ''' </summary>
    Public Class BomLuminaireSchedule
        Inherits TableGraphic



#Region "Private Structures and Enums"


        Private Structure FixtureType
            Dim qty As Single 'not an integer because this is stored in the symbol column, and, if the symbol is a user defined number, like 2 (two globes per pendant) we don't want to confuse it with a quantity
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

#End Region

#Region "Private Variables"
        Private AreasTable As TableGraphic
        Private AreaTable As TableGraphic
        Private FixtureTable As TableGraphic
        Private CompTable As TableGraphic
        Private m_FixtureObject As BaseContainer
        Public ProjDirectory As String

#End Region

        ''' <summary>
        ''' Matches case-insensitively, so "Pole" and "POLE" both give Pole; any other text,
        ''' including an empty string, gives Other.
        ''' </summary>
        Private Function GetComponentType(ByVal s As String) As CompTypes
            If s.ToLower = "luminaire" Then
                Return CompTypes.Luminaire
            ElseIf s.ToLower = "pole" Then
                Return CompTypes.Pole
            Else
                Return CompTypes.Other
            End If
        End Function

        ''' <summary>
        ''' The three data-bound flags mark rows and columns as coming from data, which is what
        ''' LoadDataSet fills.
        ''' </summary>
        Public Sub New()
            MyBase.New()

            Width = 650
            m_DataBound = True
            m_HasBoundColumns = True
            m_HasBoundRows = True

        End Sub

        Public Overrides ReadOnly Property Name As String
            Get
                Return "Bill of Materials Schedule"
            End Get
        End Property
        Public Overrides ReadOnly Property IconImage As Image
            Get
                Return My.Resources.Print_LuminaireSchedule
            End Get
        End Property

        Public Function LoadSchema(ByVal SchemaFile As String) As Boolean
            SchemaFile = System.Windows.Forms.Application.StartupPath & "\" & "Schema" & "\" & "Veltevia.xml"
            Return True
        End Function

        ''' <summary>
        ''' When the XML file is absent the function falls through and returns False, the Boolean
        ''' default, and the existing rows are left untouched.
        ''' </summary>
        Public Overrides Function LoadDataSet(ByVal FirstTimeLoaded As Boolean) As Boolean
            Dim FN As String
            FN = DesignSurface.WorkingDirectory & "Luminaire Schedule_Adv.xml"
            If System.IO.File.Exists(FN) Then


                Dim doc = New System.Xml.XmlDocument()
                doc.Load(FN)
                m_DataBound = True

                Dim xU As New CYRINO.GraphicObjects.Utility.FromXMLUtility()
                ' Existing rows are cleared before rebuilding, so a reload replaces the table
                ' instead of appending to it.
                Rows.Clear()

                Dim rootnode As System.Xml.XmlNode = doc.SelectSingleNode("/project/fixtures")

                Dim fxCount As Integer = 0
                Dim lumCount As Integer = 0
                Dim cnt As Integer = 0
                Dim lumCountTotal As Integer = 0
                fxCount = 0
                ' Each child of /project/fixtures is one fixture; cnt restarts at zero so each
                ' fixture's row span is counted on its own.
                For Each fx As System.Xml.XmlNode In rootnode.ChildNodes
                    cnt = 0
                    fxCount += 1
                    Dim f As New FixtureType
                    ' InnerText is converted implicitly to Single, so a missing or non-numeric
                    ' quantity fails here rather than later.
                    f.qty = xU.GetNodeFromName("quantity", fx, -1).InnerText
                    f.typeLabel = xU.GetNodeFromName("type", fx, -1).InnerText
                    ' The template is cloned so that each fixture gets its own row and changes do
                    ' not alter the shared template.
                    Dim rt = GetRowTemplate("fixture").Clone
                    With rt
                        .Cells(GetColumnIndex("quantity")).Text = f.qty
                        .Cells(GetColumnIndex("type")).Text = f.typeLabel
                    End With
                    ' The symbol and package images are set only when the node carries a non-empty
                    ' imageref attribute; otherwise those cells stay without an image.
                    Dim imageref = xU.GetAttributeValueFromName("imageref", xU.GetNodeFromName("symbol", fx, -1))
                    If imageref <> "" Then
                        rt.Cells(GetColumnIndex("symbol")).Image = xU.GetImagefromRefString(imageref, DesignSurface.WorkingDirectory)
                    End If
                    imageref = xU.GetAttributeValueFromName("imageref", xU.GetNodeFromName("packageimage", fx, -1))
                    If imageref <> "" Then
                        rt.Cells(GetColumnIndex("packageimage")).Image = xU.GetImagefromRefString(imageref, DesignSurface.WorkingDirectory)
                    End If
                    Dim compcount As Integer = 0
                    ' A fixture with a quantity of zero or less adds no rows at all, and its
                    ' components are skipped with it.
                    If f.qty > 0 Then
                        Rows.Add(rt)
                        Dim Components As System.Xml.XmlNode = xU.GetNodeFromName("components", fx, -1)
                        For Each comp As System.Xml.XmlNode In Components.ChildNodes()
                            compcount += 1
                            cnt += 2 'cnt is the span and adds two, above the first image row, then the image row, then each component row which adds 2 for each component (catalog description label and value)
                            ' For a fixture with two components: the first pass sets cnt to 2, and
                            ' the second sets it to 4. The fixture cells then span four rows: the
                            ' fixture row, its component2 row, the second component row, and that
                            ' row's component2 row.
                            rt.Cells(GetColumnIndex("symbol")).RowSpan = cnt
                            rt.Cells(GetColumnIndex("type")).RowSpan = cnt
                            rt.Cells(GetColumnIndex("quantity")).RowSpan = cnt
                            rt.Cells(GetColumnIndex("packageimage")).RowSpan = cnt
                            Dim srow As TableRow
                            ' The first component shares the fixture row itself, so only later
                            ' components add a new "component" row.
                            If compcount = 1 Then
                                srow = rt
                            Else
                                srow = GetRowTemplate("component").Clone()
                                Rows.Add(srow)
                            End If

                            Dim xml As String = comp.InnerXml
                            ' Each column key is looked up as a child element of the component, so
                            ' a column fills only when a node of the same name exists. Column
                            ' order decides the cell index.
                            For i As Integer = 0 To Columns.Count - 1
                                Dim cc = xU.GetNodeFromName(Columns(i).ColumnKey, comp, -1)
                                If Not IsNothing(cc) Then
                                    srow.Cells(i).Text = cc.InnerText
                                End If
                            Next
                            ' The image and quantity cells of each component row span the
                            ' component2 row added just below it.
                            srow.Cells(GetColumnIndex("image")).RowSpan = 2
                            srow.Cells(GetColumnIndex("quantity")).RowSpan = 2
                            Dim iref = xU.GetAttributeValueFromName("imageref", xU.GetNodeFromName("image", comp, -1))
                            If iref <> "" Then
                                srow.Cells(GetColumnIndex("image")).Image = xU.GetImagefromRefString(iref, DesignSurface.WorkingDirectory)
                            End If

                            ' Each component is followed by a "component2" row whose catalog cell
                            ' holds the component's description text.
                            Dim rt2 = GetRowTemplate("component2").Clone
                            Dim CatNo = xU.GetNodeFromName("description", comp, -1).InnerText
                            rt2.Cells(GetColumnIndex("catalog")).Text = CatNo
                            Rows.Add(rt2)

                        Next
                    End If

                    fxCount += 1

                Next

                ' A throwaway 100x100 bitmap gives a Graphics to measure with, so the table layout
                ' is computed off-screen before the surface is invalidated.
                Using bmp As New Bitmap(100, 100)
                    Using gg As Graphics = Graphics.FromImage(bmp)

                        For i = 0 To 4
                            UpdateDrawData(gg)
                            InvalidateObject()
                        Next
                    End Using
                End Using


                DesignSurface.Invalidate()
                Return True

            End If


        End Function
    End Class

    ''' <summary>
    ''' An image graphic preset to 520 by 520, centred, borderless, and placed at (10, 10).
    ''' </summary>
    Public Class SnapShotGraphic
        Inherits ImageGraphic

        Public Sub New()
            MyBase.New()
            m_Height = 520
            m_Width = 520
            m_TextAlign = CYRINO.GraphicObjects.Enums.TextAlignments.CenterCenter
            BorderStyle = CYRINO.GraphicObjects.Enums.BorderStyles.None
            BorderColor = Color.Black
            SetPosition(New Point(10, 10))
        End Sub

        <Category("Content"), Browsable(False), [ReadOnly](False), Bindable(False), _
 DefaultValue(GetType(Image), "None"), DesignOnly(False), _
 Description("Add an image from a file to be displayed inside the object.")> _
        Public Overrides Property Image() As Image
            Get
                Return m_Image
            End Get
            Set(ByVal Value As Image)
                m_Image = Value
                ' The ratio is taken only when no crop image is set. An 800x400 image gives 2.0,
                ' because VB's / divides as floating point. SetSize is then called with the
                ' current size so the stored ratio is applied.
                If Not m_Image Is Nothing AndAlso CropImage Is Nothing Then
                    m_Ratio = m_Image.Width / m_Image.Height
                    'optionally scale the editor window. generally preferable, but remember that the user can always catch a corner side and stretch the window as much as they like even when show ratio is enabled
                    SetSize(New Size(CInt(Width), CInt(Height)))
                End If
            End Set
        End Property
        Public Overrides Sub Draw(ByVal g As System.Drawing.Graphics)
            MyBase.Draw(g)
        End Sub

        ''' <summary>
        ''' An edited image is given a file reference built from the text and ID, for example
        ''' "images\Plan7.png" for text "Plan" and ID 7. The data source is cleared so the edited
        ''' image is not later replaced from it.
        ''' </summary>
        Public Overrides Sub ImageHasChanges()
            ImageRef = "images\" & Me.Text & ID & ".png"
            DataSource = ""
        End Sub
        Public Overrides ReadOnly Property Name() As String
            Get
                Return "Snap Shot Image"
            End Get
        End Property
        ''' <summary>
        ''' After the base load, the image is marked read-only and its reference is taken from the
        ''' data source. This pairs with ImageHasChanges, which empties the data source once the
        ''' image is edited.
        ''' </summary>
        Public Overrides Sub FromXMLNode(ByVal xmlNode As System.Xml.XmlNode, ByVal xU As CYRINO.GraphicObjects.Utility.FromXMLUtility)
            MyBase.FromXMLNode(xmlNode, xU)
            m_ImageIsReadonly = True
            m_ImageRef = m_DataSource
        End Sub
    End Class

End Namespace
