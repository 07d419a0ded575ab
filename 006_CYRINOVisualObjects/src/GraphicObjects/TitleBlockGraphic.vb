' Draws a page-level title block on a design surface. It outlines the page's printable margins
' with a border, reserves a docked strip inside that frame (on the right by default), and stacks
' child panel objects vertically in the strip. UpdateDrawData rebuilds the frame, the strip
' rectangle and any split lines from the surface margins and the border width. Draw calls it when
' the object is invalidated or the margins have changed, then sizes, positions and draws or prints
' every panel. The offset fields set in UpdateDrawData are read again by Draw, so the layout
' depends on UpdateDrawData having run first. BorderColor and SetFieldValue push their values down
' to the panels, and XML reading and copying go through TitleBlockGraphicXML.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.Drawing
Imports System.Xml
Imports System.Xml.Serialization
Imports CYRINO.GraphicObjects
Imports CYRINO.GraphicObjects.Utility
Imports CYRINO.GraphicObjects.Enums
Imports CYRINO.VisualObjects.Utility
Imports CYRINO.VisualObjects.Enums
Imports CYRINO.VisualObjects.GraphicObjects.Editors
Imports CYRINO.VisualObjects.GraphicObjects.Utility

Namespace GraphicObjects

  ''' <summary>
  ''' Draw assigns every child to a PanelObject variable, so the children of this container are
  ''' expected to be panels.
  ''' </summary>
  Public Class TitleBlockGraphic
    Inherits BaseContainer
    Implements IGraphicObject

    ''' <summary>
    ''' The docked strip in surface pixels, recomputed by UpdateDrawData. Draw lays panels out
    ''' inside it, and HitTest, SizeWidth and ToXMLNode also read it.
    ''' </summary>
    Protected innerRect As Rectangle
    ''' <summary>
    ''' Surface margins captured at the last recompute; Draw compares it with the current margins to
    ''' detect page changes.
    ''' </summary>
    Protected lastPageRect As Rectangle
    ''' <summary>
    ''' Draw uses m_hPad as the vertical gap between stacked panels and m_vPad as their left and
    ''' right inset, whatever the names suggest.
    ''' </summary>
    Protected m_hPad As Single = 7
    Protected m_vPad As Single = 7
    Protected m_LineWidth As Integer = 1
    ''' <summary>
    ''' Pen width of the page frame and the split lines; the values 1 to 6 also select the offset
    ''' presets in UpdateDrawData.
    ''' </summary>
    Protected m_PageBorderWidth As Integer = 2
    Protected m_TextColor As Color = Color.Black
    Protected m_Title As String = "Visual Lighting Software"
    Protected m_PageNote As String = "Visual Lighting Software"
    Protected m_TextFont As New Font("Verdana", 9, FontStyle.Regular, GraphicsUnit.Point)
    ''' <summary>
    ''' A VB array bound of 3 gives four slots (0 to 3); Caption1 and Caption2 use the first two.
    ''' </summary>
    Protected m_Captions(3) As String
    Protected m_PageSplit As PageSplits = PageSplits.None
    Protected m_Dock As DockTypes = DockTypes.Right
    ''' <summary>
    ''' Set by UpdateDrawData from the dock: Horizontal for Top and Bottom, Vertical for Left and
    ''' Right.
    ''' </summary>
    Protected m_bar As BarTypes
    ''' <summary>
    ''' Strip thickness in pixels. Top and Bottom force it to 100 and Left caps it at 300. Right
    ''' takes it from innerRect's width, limited to 30..300, and falls back to 150 when the width is
    ''' below 30.
    ''' </summary>
    Protected m_ThisSize As Single = 130
    Protected Enum BarTypes
      Horizontal
      Vertical
    End Enum
    Public Enum PageSplits
      None
      FourSections
      SideBySide
      TopAndBottom
    End Enum
    Public Enum DockTypes
      Top
      Bottom
      Left
      Right
    End Enum

    ''' <summary>
    ''' Starts locked, not movable and ignoring snapping; the initial 150x150 box at (10,10) is
    ''' replaced by the page frame on the first UpdateDrawData.
    ''' </summary>
    Public Sub New()
      MyBase.New()
      m_IgnoreSnap = True
      Id = CreateNewId()
      MyBase.Height = 150
      MyBase.Width = 150
      SetPosition(New Point(10, 10))
      m_Locked = True
      m_Captions(0) = "Capion1"
      m_IsMoveable = False
    End Sub
    <System.ComponentModel.Category("Position"),
      System.ComponentModel.Browsable(False),
      System.ComponentModel.ReadOnly(False),
      System.ComponentModel.Bindable(False),
      System.ComponentModel.DefaultValue("True"),
      System.ComponentModel.DesignOnly(False),
      System.ComponentModel.DisplayName("Size Height"),
      System.ComponentModel.Description("Item height")> Public Overrides Property SizeHeight() As Single
      Get
        ' Converts the pixel Height into surface scale units using the surface's vertical
        ' conversion.
        Return DesignSurface.Surface.GetScaleFromPixel_V(Height)
      End Get
      Set(ByVal Value As Single)
        Height = DesignSurface.Surface.GetScaleToPixel_V(Value)
      End Set
    End Property
    <System.ComponentModel.Category("Position"),
       System.ComponentModel.Browsable(True),
       System.ComponentModel.ReadOnly(False),
       System.ComponentModel.Bindable(False),
       System.ComponentModel.DefaultValue("True"),
       System.ComponentModel.DesignOnly(False),
       System.ComponentModel.DisplayName("Size Width"),
       System.ComponentModel.Description("Item width")> Public Overrides Property SizeWidth() As Single
      Get
        ' Reports the strip width rather than the whole object width, which UpdateDrawData sets to
        ' the page frame. A value set here lands in innerRect.Width, which Right dock reads back
        ' as m_ThisSize on the next recompute, so it is clamped there (for example 20 becomes 150
        ' and 400 becomes 300).
        Return DesignSurface.Surface.GetScaleFromPixel_H(innerRect.Width)
      End Get
      Set(ByVal Value As Single)
        innerRect.Width = DesignSurface.Surface.GetScaleToPixel_H(Value)
      End Set
    End Property

    Public Overrides ReadOnly Property IconImage As Image Implements IGraphicObject.IconImage
      Get
        Return My.Resources.Print_TitleBlock
      End Get
    End Property

    Public Overrides ReadOnly Property HasEditor() As Boolean Implements IGraphicObject.HasEditor
      Get
        Return True
      End Get
    End Property
    Public Overrides Property IsSelected() As Boolean
      Get
        Return MyBase.IsSelected
      End Get
      Set(ByVal Value As Boolean)
        ' Setting the flag either way puts the object into editing and creates a fresh
        ' TitleBlockEditor on every assignment.
        MyBase.IsSelected = Value
        MyBase.isEditing = True
        Editor = New TitleBlockEditor(Me, DesignSurface)
      End Set
    End Property

    <System.ComponentModel.Category("Content"),
     System.ComponentModel.Browsable(False),
     System.ComponentModel.ReadOnly(False),
     System.ComponentModel.Bindable(False),
     System.ComponentModel.DefaultValue("True"),
     System.ComponentModel.DesignOnly(False),
     System.ComponentModel.DisplayName("Page Note"),
     System.ComponentModel.Description("Extra page note located at the bottom")> Public Overridable Property PageNote() As String
      Get
        Return m_PageNote
      End Get
      Set(ByVal Value As String)
        m_PageNote = Value
      End Set
    End Property
    <System.ComponentModel.Category("Appearance"),
    System.ComponentModel.Browsable(False),
    System.ComponentModel.ReadOnly(False),
    System.ComponentModel.Bindable(False),
    System.ComponentModel.DefaultValue("True"),
    System.ComponentModel.DesignOnly(False),
    System.ComponentModel.DisplayName("Page Split"),
    System.ComponentModel.Description("Add split page sections")> Public Overridable Property PageSplit() As PageSplits
      Get
        Return m_PageSplit
      End Get
      Set(ByVal Value As PageSplits)
        m_PageSplit = Value
      End Set
    End Property
    <System.ComponentModel.Category("Appearance"),
    System.ComponentModel.Browsable(True),
    System.ComponentModel.ReadOnly(False),
    System.ComponentModel.Bindable(False),
    System.ComponentModel.DefaultValue("True"),
    System.ComponentModel.DesignOnly(False),
    System.ComponentModel.DisplayName("Text Font"),
    System.ComponentModel.Description("Titleblock text font.")> Public Overridable Property TextFont() As Font
      Get
        Return m_TextFont
      End Get
      Set(ByVal Value As Font)
        m_TextFont = Value
      End Set
    End Property
    <System.ComponentModel.Category("Appearance"),
     System.ComponentModel.Browsable(True),
     System.ComponentModel.ReadOnly(False),
     System.ComponentModel.Bindable(False),
     System.ComponentModel.DefaultValue("True"),
     System.ComponentModel.DesignOnly(False),
     System.ComponentModel.DisplayName("Text Color"),
     System.ComponentModel.Description("Titleblock text color.")> Public Overridable Property TextColor() As Color
      Get
        Return m_TextColor
      End Get
      Set(ByVal Value As Color)
        m_TextColor = Value
      End Set
    End Property

    <System.ComponentModel.Category("Appearance"),
    System.ComponentModel.Browsable(True),
    System.ComponentModel.ReadOnly(False),
    System.ComponentModel.Bindable(False),
    System.ComponentModel.DefaultValue("True"),
    System.ComponentModel.DesignOnly(False),
    System.ComponentModel.DisplayName("Border Style"),
    System.ComponentModel.Description("Titleblock border style.")> Public Overrides Property BorderStyle() As BorderStyles
      Get
        Return m_BorderStyle
      End Get
      Set(ByVal value As BorderStyles)
        m_BorderStyle = value
      End Set
    End Property
    <System.ComponentModel.Category("Appearance"),
     System.ComponentModel.Browsable(True),
     System.ComponentModel.ReadOnly(False),
     System.ComponentModel.Bindable(False),
     System.ComponentModel.DefaultValue("True"),
     System.ComponentModel.DesignOnly(False),
     System.ComponentModel.DisplayName("Page Border Style"),
     System.ComponentModel.Description("Page border width.")> Public Property PageBorderWidth() As BorderStyles
      Get
        Return m_PageBorderWidth
      End Get
      Set(ByVal value As BorderStyles)
        m_PageBorderWidth = value
      End Set
    End Property
    <System.ComponentModel.Category("Appearance"),
     System.ComponentModel.Browsable(True),
     System.ComponentModel.ReadOnly(False),
     System.ComponentModel.Bindable(False),
     System.ComponentModel.DefaultValue("True"),
     System.ComponentModel.DesignOnly(False),
     System.ComponentModel.DisplayName("Padding Vertical"),
     System.ComponentModel.Description("Padding around each block section.")> Public Property PaddingVertical() As Integer
      Get
        Return m_vPad
      End Get
      Set(ByVal value As Integer)
        m_vPad = value
      End Set
    End Property
    <System.ComponentModel.Category("Appearance"),
     System.ComponentModel.Browsable(True),
     System.ComponentModel.ReadOnly(False),
     System.ComponentModel.Bindable(False),
     System.ComponentModel.DefaultValue("True"),
     System.ComponentModel.DesignOnly(False),
     System.ComponentModel.DisplayName("Padding Horizontal"),
     System.ComponentModel.Description("Padding around each block section.")> Public Property PaddingHorizontal() As Integer
      Get
        Return m_hPad
      End Get
      Set(ByVal value As Integer)
        m_hPad = value
      End Set
    End Property
    <System.ComponentModel.Category("Appearance"),
     System.ComponentModel.Browsable(True),
     System.ComponentModel.ReadOnly(False),
     System.ComponentModel.Bindable(False),
     System.ComponentModel.DefaultValue("True"),
     System.ComponentModel.DesignOnly(False),
     System.ComponentModel.DisplayName("Fill Color"),
     System.ComponentModel.Description("Titleblock fill color.")> Public Overrides Property FillColor() As Color
      Get
        Return m_fillColor
      End Get
      Set(ByVal value As Color)
        m_fillColor = value
      End Set
    End Property
    <System.ComponentModel.Category("Appearance"),
    System.ComponentModel.Browsable(True),
    System.ComponentModel.ReadOnly(False),
    System.ComponentModel.Bindable(False),
    System.ComponentModel.DefaultValue("True"),
    System.ComponentModel.DesignOnly(False),
    System.ComponentModel.DisplayName("Border Color"),
    System.ComponentModel.Description("Titleblock border line color.")> Public Overrides Property BorderColor() As Color
      Get
        Return m_BorderColor
      End Get
      Set(ByVal value As Color)
        m_BorderColor = value
        ' Each PanelObject child receives the same border color so panel outlines match the frame;
        ' other children are left as they are.
        Dim e As GraphicObjectCollection.GraphicObjectEnumerator = ObjectCollection.GetEnumerator
        Do While e.MoveNext()
          Dim g As GraphicObject = e.Current
          If TypeOf g Is PanelObject Then DirectCast(g, PanelObject).BorderColor = value
        Loop
      End Set
    End Property

    Public Overridable Function Clone() As Object
      Dim t As GraphicObject = MemberwiseClone()
      ' The copy gets its own Id. Reference fields such as the font and the caption array stay
      ' shared with the source, because MemberwiseClone is a shallow copy.
      t.Id = t.CreateNewId
      Dim p As TitleBlockGraphic = t
      ' MemberwiseClone copies the collection reference, so the clone gets a collection of its own
      ' for the cloned panels.
      p.ObjectCollection = New GraphicObjectCollection(DesignSurface, p)
      ' Enumerates this instance's collection, which still holds the original panels, and adds a
      ' clone of each one to the copy's new collection.
      Dim enumer As GraphicObjectCollection.GraphicObjectEnumerator = MyBase.objectCollection.GetEnumerator
      Do While enumer.MoveNext()
        Dim o As GraphicObject = enumer.Current
        p.ObjectCollection.Add(o.Clone)
      Loop
      Return p
    End Function
    Public Overrides Function GetFieldValue(ByVal fldName As String) As String
      Dim RetVal As String = ""
      ' A request for this block's own field name is answered from its own value, without asking
      ' the panels.
      If m_FieldName = fldName Then
        RetVal = m_FieldValue
      Else
        ' Otherwise each child is asked for its "pages" field in turn, and the first non-empty
        ' answer wins; the result is an empty string if none answers.
        Dim e As GraphicObjectCollection.GraphicObjectEnumerator = ObjectCollection.GetEnumerator
        Do While e.MoveNext
          RetVal = e.Current.GetFieldValue("pages")
          If Not String.IsNullOrEmpty(RetVal) Then Exit Do
        Loop
      End If
      Return RetVal
    End Function

    ''' <summary>
    ''' Rebuilds DrawData and the layout rectangles. It does nothing without a design surface. The
    ''' steps run in this order: pick border offsets, compute the page frame pr from the margins,
    ''' compute the docked strip, add the fill and outline shapes, add optional split lines, and
    ''' finally adopt pr as the object's own bounds.
    ''' </summary>
    Public Overrides Sub UpdateDrawData(ByVal g As System.Drawing.Graphics)
      If IsNothing(DesignSurface) Then Exit Sub
      DrawData.Clear()
      ' Presets for border widths 1 to 6; any other width keeps whatever offsets the previous call
      ' left (zero at first). VB identifiers ignore case, so offy and offY, and offx2 and offX2,
      ' are the same fields.
      If m_PageBorderWidth = 1 Then 'ThickNESS
        offX = 1
        offy = 4
        offy2 = 0
        offx2 = 1
        offh = 3
      ElseIf m_PageBorderWidth = 2 Then
        offX = 1
        offY = 3
        offy2 = 1
        offx2 = 0
        offh = 2
      ElseIf m_PageBorderWidth = 3 Then
        offX = 1
        offY = 4
        offy2 = 1
        offx2 = 1
        offh = 2
      ElseIf m_PageBorderWidth = 4 Then
        offX = 2
        offY = 6
        offY2 = 2
        offx2 = 0
        offh = 2
      ElseIf m_PageBorderWidth = 5 Then
        offX = 3
        offY = 9
        offY2 = 2
        offx2 = 1
        offh = 2
      ElseIf m_PageBorderWidth = 6 Then
        offX = 3
        offY = 10
        offy2 = 3
        offx2 = 0
        offh = 0
      End If
      Dim e As Single = m_PageBorderWidth / 2
      Dim pr As New Rectangle
      ' Example with border width 2 and margins (40, 40, 800, 1000): offX=1 and offY=3 give pr =
      ' (21, 21, 797, 997). Both X and Y use offX, and both width and height shrink by the same
      ' offY field.
      pr.X = DesignSurface.Surface.InternalSurfaceMargins.Left / 2 + offX
      pr.Y = DesignSurface.Surface.InternalSurfaceMargins.Top / 2 + offX
      pr.Width = DesignSurface.Surface.InternalSurfaceMargins.Width - offy
      pr.Height = DesignSurface.Surface.InternalSurfaceMargins.Height - offY
      Dim NewInnerRect As Rectangle
          ' Top and Bottom span the full margin width at a fixed 100 px. Left uses m_ThisSize
          ' capped at 300 and is inset 3 px top and bottom. Right is fitted inside the page frame.
          Select Case m_Dock
            Case DockTypes.Top
              m_ThisSize = 100
              NewInnerRect = New Rectangle(DesignSurface.Surface.InternalSurfaceMargins.X, DesignSurface.Surface.InternalSurfaceMargins.Y, DesignSurface.Surface.InternalSurfaceMargins.Width, m_ThisSize)
            Case DockTypes.Bottom
              m_ThisSize = 100
              NewInnerRect = New Rectangle(DesignSurface.Surface.InternalSurfaceMargins.X, DesignSurface.Surface.InternalSurfaceMargins.Y + DesignSurface.Surface.InternalSurfaceMargins.Height - m_ThisSize, DesignSurface.Surface.InternalSurfaceMargins.Width, m_ThisSize)
            Case DockTypes.Left
              If m_ThisSize > 300 Then m_ThisSize = 300
              NewInnerRect = New Rectangle(DesignSurface.Surface.InternalSurfaceMargins.X, DesignSurface.Surface.InternalSurfaceMargins.Y + 3, m_ThisSize, DesignSurface.Surface.InternalSurfaceMargins.Height - 6)
            Case DockTypes.Right
              ' Example continuing the one above: innerRect.Width is 0 at first, so m_ThisSize
              ' becomes 150. The strip is then 150 wide and 997-2+0 = 995 tall, at X =
              ' 21+797-150-1 = 667 and Y = 21+1 = 22.
              m_ThisSize = innerRect.Width
              If m_ThisSize < 30 Then m_ThisSize = 150
              If m_ThisSize > 300 Then m_ThisSize = 300
              NewInnerRect.Width = m_ThisSize
              NewInnerRect.Height = pr.Height - m_PageBorderWidth + offX2
              NewInnerRect.X = pr.X + pr.Width - m_ThisSize - offy2
              NewInnerRect.Y = pr.Y + offy2
          End Select
          ' The stored strip drives panel layout in Draw, hit testing, SizeWidth and
          ' serialization.
          innerRect = NewInnerRect
      ' Remembering the margins lets Draw skip the rebuild until the page size or margins change.
      lastPageRect = DesignSurface.Surface.InternalSurfaceMargins
      m_bar = IIf((m_Dock = DockTypes.Top Or m_Dock = DockTypes.Bottom), BarTypes.Horizontal, BarTypes.Vertical)
      ' Parsed as (m_fillColor = Color.White) = False, so a fill shape is added only when the fill
      ' is not white.
      If m_fillColor = Color.White = False Then DrawData.CollectionPolygon.AddRectangle(NewInnerRect, Color.Empty, 0, FillStyles.Solid, m_fillColor, 255, -1)
      DrawData.CollectionPolygon.AddRectangle(pr, m_BorderColor, m_PageBorderWidth, -1)
      If m_PageSplit <> PageSplits.None Then
        ' Me.Width here still holds the value from the previous call (the page frame width after
        ' the first run), because the bounds are reassigned only at the end of this method.
        Dim w As Single = pr.X + ((pr.Width / 2) - Me.Width)
        w += DesignSurface.SurfaceMargins.Left
        w += (DesignSurface.SurfaceMargins.Right - DesignSurface.SurfaceMargins.Width) / 2
        ' The horizontal split sits at half the frame height; the vertical split uses the offset w
        ' computed above.
        Dim h As Single = pr.Height / 2
        Dim blkv As Single = 2
        Dim twidth As Single = (pr.Width - Me.Width) + blkv
        Select Case m_PageSplit
          Case TitleBlockGraphic.PageSplits.SideBySide
            DrawData.CollectionPolyline.AddLine(-w, 0, -w, pr.Height, m_BorderColor, m_PageBorderWidth, -1)
          Case TitleBlockGraphic.PageSplits.TopAndBottom
            DrawData.CollectionPolyline.AddLine(0, h, -twidth, h, m_BorderColor, m_PageBorderWidth, -1)
          Case TitleBlockGraphic.PageSplits.FourSections
            DrawData.CollectionPolyline.AddLine(-w, 0, -w, pr.Height, m_BorderColor, m_PageBorderWidth, -1)
            DrawData.CollectionPolyline.AddLine(0, h, -twidth, h, m_BorderColor, m_PageBorderWidth, -1)
        End Select
      End If
      ' The object's bounds become the page frame, so Me.X and Me.Y are the origin that Draw
      ' passes to DrawData and adds to panel positions.
      Me.X = pr.X : Me.Y = pr.Y : Me.Width = pr.Width : Me.Height = pr.Height
      ' Clearing the flag lets Draw reuse DrawData until Invalidate, Print or a margin change.
      m_Invalidated = False
    End Sub
    <System.ComponentModel.Category("Location"),
    System.ComponentModel.Browsable(False),
    System.ComponentModel.ReadOnly(False),
    System.ComponentModel.Bindable(False),
    System.ComponentModel.DefaultValue("True"),
    System.ComponentModel.DesignOnly(False),
    System.ComponentModel.Description("Title block page location")> Public Property Dock() As DockTypes
      Get
        Return m_Dock
      End Get
      Set(ByVal value As DockTypes)
        m_Dock = value
      End Set
    End Property
    <System.ComponentModel.Category("Position"),
   System.ComponentModel.Browsable(False),
   System.ComponentModel.ReadOnly(False),
   System.ComponentModel.Bindable(False),
   System.ComponentModel.DefaultValue("True"),
   System.ComponentModel.DesignOnly(False),
   System.ComponentModel.Description("Lock the page item to the page.")> Public Overrides Property Locked() As Boolean
      Get
        ' Always reports locked; a value set through the property is only kept in m_Locked.
        Return True
      End Get
      Set(ByVal value As Boolean)
        m_Locked = value
      End Set
    End Property
    <System.ComponentModel.Category("Captions"),
  System.ComponentModel.Browsable(False),
  System.ComponentModel.ReadOnly(False),
  System.ComponentModel.Bindable(False),
  System.ComponentModel.DefaultValue("True"),
  System.ComponentModel.DesignOnly(False),
  System.ComponentModel.Description("Title caption 1")> Public Property Caption1() As String
      Get
        Return m_Captions(0)
      End Get
      Set(ByVal value As String)
        m_Captions(0) = value
      End Set
    End Property
    <System.ComponentModel.Category("Captions"),
  System.ComponentModel.Browsable(False),
  System.ComponentModel.ReadOnly(False),
  System.ComponentModel.Bindable(False),
  System.ComponentModel.DefaultValue("True"),
  System.ComponentModel.DesignOnly(False),
  System.ComponentModel.Description("Title caption 2")> Public Property Caption2() As String
      Get
        Return m_Captions(1)
      End Get
      Set(ByVal value As String)
        m_Captions(1) = value
      End Set
    End Property

    ''' <summary>
    ''' An empty gripper set means the block offers no resize handles.
    ''' </summary>
    Public Overrides Sub CreateGripperSet()
      MyBase.GripperItems.Clear()
    End Sub
    ''' <summary>
    ''' Frames the whole page rectangle, enlarged by 4 px in each dimension, through the surface's
    ''' drawing helper. The final False flag here and True in DrawHover distinguish a selection from
    ''' a hover.
    ''' </summary>
    Public Overrides Sub DrawSelection(ByVal g As System.Drawing.Graphics, ByVal Focused As Boolean, ByVal Scale As Single)
      Dim SelectionRect As New Rectangle(Me.X + Me.X - 2, Me.Y + Me.Y - 2, Me.Width + 4, Me.Height + 4)
      DesignSurface.DrawingHelper.DrawSelectionRectangle(g, SelectionRect, Me, Scale, 2, False)
      Dim innerRect2 As Rectangle = Me.innerRect
      innerRect2.X -= 2
      innerRect2.Y -= 2
      innerRect2.Width += 4
      innerRect2.Height += 4
    End Sub
    Public Overrides Sub DrawHover(ByVal g As System.Drawing.Graphics, ByVal Scale As Single)
      Dim SelectionRect As New Rectangle(Me.X + Me.X - 2, Me.Y + Me.Y - 2, Me.Width + 4, Me.Height + 4)
      DesignSurface.DrawingHelper.DrawSelectionRectangle(g, SelectionRect, Me, Scale, 2, True)
      Dim innerRect2 As Rectangle = Me.innerRect
      innerRect2.X -= 2
      innerRect2.Y -= 2
      innerRect2.Width += 4
      innerRect2.Height += 4
    End Sub
    ''' <summary>
    ''' The next Draw rebuilds DrawData and invalidates every panel.
    ''' </summary>
    Public Sub Invalidate()
      m_Invalidated = True
    End Sub
    ''' <summary>
    ''' Forces a full rebuild. isPrinting makes Draw call Print instead of Draw on the panels; the
    ''' flag is reset once drawing returns.
    ''' </summary>
    Public Overrides Sub Print(ByVal g As System.Drawing.Graphics)
      isPrinting = True
      m_Invalidated = True
      Draw(g)
      isPrinting = False
    End Sub
    Public Overrides Sub Draw(ByVal g As System.Drawing.Graphics)
      ' Captured before UpdateDrawData clears the flag, so the panels can still be invalidated
      ' later in this same pass.
      Dim forceRedraw As Boolean = m_Invalidated
      If m_Invalidated = True Then
        UpdateDrawData(g)
      ElseIf lastPageRect <> DesignSurface.Surface.InternalSurfaceMargins Then
        UpdateDrawData(g)
      End If
      DrawData.Draw(g, Me.X, Me.Y, False, False, 1, False, False, Nothing, False, Nothing)
      Dim SizeCount As Integer = 0
      Dim totalFixHeight As Single = 0
      Dim objY As Single = 0
      If Not IsNothing(ObjectCollection) Then
        Dim enumer As GraphicObjectCollection.GraphicObjectEnumerator
        enumer = ObjectCollection.GetEnumerator
        Dim item As PanelObject
        ' First pass: every panel is narrowed to the strip width minus twice m_vPad. Automatic
        ' panels are measured at that width, and their heights are summed and counted.
        Do While enumer.MoveNext
          item = enumer.Current
          item.SetSize(New Size(innerRect.Width - m_vPad * 2, item.Height), True)
          If item.SizeMode = PanelObject.SizeModes.Automatic Then
            Dim tmpH As Single = item.GetPanelHeight(item.Width)
            totalFixHeight += tmpH
            item.SetSize(New Size(item.Width, tmpH), True)
            item.ReCalcLayout(item.Width)
            SizeCount += 1
          End If
          item = Nothing
        Loop
        Dim tmp_objY As Integer = 0
        Dim tmp_addX As Integer = 0
        Dim tmp_addX2 As Integer = 0
        ' When fill and border colors match, panels start m_hPad-1 above the strip top and shift 2
        ' px right. Otherwise they start 1 px above it and become 2 px wider.
        If Me.FillColor = Me.BorderColor Then
          objY = -(m_hPad - 1)
          tmp_addX2 = 2
        Else
          objY = -1
          tmp_objY = 0
          tmp_addX = 2
        End If
        ' Height left for the panels that are not automatic. Example with strip 995, m_hPad 7,
        ' three panels of which one is automatic at 200 tall, and offh 2: 995-(21+7)-200-0+2 =
        ' 769, then /2 = 384.5 each.
        Dim SizeLeft As Single = (innerRect.Height - ((m_hPad * ObjectCollection.Count) + m_hPad)) - totalFixHeight - tmp_objY + offh
        SizeLeft /= (ObjectCollection.Count - SizeCount)
        enumer = ObjectCollection.GetEnumerator
        Do While enumer.MoveNext
          item = enumer.Current
          ' Only Percentage panels receive the shared height; other non-automatic panels keep
          ' their height but are still counted in the division.
          If item.SizeMode = PanelObject.SizeModes.Percentage Then
            item.SetSize(New Size(item.Width, SizeLeft), True)
            item.ReCalcLayout(item.Width)
          End If
          item = Nothing
        Loop
        ' Third pass stacks panels top-down in collection order, each m_hPad below the previous
        ' one. An exception from one panel is swallowed and the loop moves on to the next.
        For x As Integer = 0 To ObjectCollection.Count - 1
          Try
            With ObjectCollection(x)
              .SetPosition(New Point(Me.X + innerRect.X + m_vPad + tmp_addX2 + offY2, Me.Y + objY + innerRect.Y + m_hPad), True)
              ' Final width also subtracts the page border width and adds the 2 px widening chosen
              ' above.
              .SetSize(New Size(innerRect.Width - m_vPad * 2 - m_PageBorderWidth + tmp_addX, .Height), True)
              objY += m_hPad + .Height
              If forceRedraw = True Then : .InvalidateObject() : End If
            End With
          Catch ex As Exception
          End Try
        Next
        ' Panels are drawn only after all of them have been positioned; isPrinting decides between
        ' Print and Draw.
        For x As Integer = 0 To ObjectCollection.Count - 1
          With ObjectCollection(x)
            If isPrinting Then : .Print(g) : Else : .Draw(g) : End If
          End With
        Next
      End If
    End Sub
    ''' <summary>
    ''' Offsets set by UpdateDrawData's border-width presets and read by Draw (offY2 and offh) for
    ''' panel placement and height.
    ''' </summary>
    Dim offX, offY, offy2, offx2, offh As Integer
    ''' <summary>
    ''' Returns the wrapped height of a bold name plus a regular value, both measured at the given
    ''' width minus 6, plus 6 px. For example, a width of 150 wraps the text at 144.
    ''' </summary>
    Private Function GetItemHeight(ByVal g As Graphics, ByVal MyWidth As Single, ByVal MyName As String, ByVal MyValue As String, frm As StringFormat) As Single
      Dim blkh As Integer = 3
      Dim blkv As Integer = 3
      Dim fh As New Font(m_TextFont.FontFamily, m_TextFont.Size, FontStyle.Bold)
      Dim nh As Single = g.MeasureString(MyName, fh, MyWidth - (blkh * 2), frm).Height
      Dim vh As Single = g.MeasureString(MyValue, m_TextFont, MyWidth - (blkh * 2), frm).Height
      Return nh + vh + (blkv * 2)
    End Function
    Public Overrides Function SetFieldValue(ByVal Name As String, ByVal Value As Object) As Boolean
      ' An empty name is rejected before any panel is asked.
      If String.IsNullOrEmpty(Name) Then Return False
      Select Case Name
        Case "pages"
        Case Else
      End Select
      Try
        ' Values that convert to an empty string, including Nothing, are rejected. A value that
        ' cannot convert to String raises an exception here, which is swallowed, and processing
        ' continues.
        If String.IsNullOrEmpty(Value) Then Return False
      Catch ex As Exception
      End Try
      If TypeOf Value Is String Then
        If String.IsNullOrEmpty(Value) Then Value = " "
      ElseIf TypeOf Value Is Image Then
        If IsNothing(Value) Then Return False
      End If
      ' Every PanelObject child is offered the value, even after one has accepted it; the result
      ' is True if at least one accepted.
      Dim anyAccepted As Boolean = False
      Dim e As GraphicObjectCollection.GraphicObjectEnumerator = ObjectCollection.GetEnumerator
      Do While e.MoveNext
        Dim item As GraphicObject = e.Current
        If TypeOf item Is PanelObject Then If DirectCast(item, PanelObject).SetFieldValue(Name, Value) = True Then anyAccepted = True
      Loop
      Return anyAccepted
    End Function
    ''' <summary>
    ''' Children are tested first, so a click on a panel returns that panel rather than the block.
    ''' </summary>
    Public Overrides Function HitTest(ByVal pt As System.Drawing.Point) As GraphicObject
      Dim enumer As GraphicObjectCollection.GraphicObjectEnumerator = ObjectCollection.GetEnumerator
      Do While enumer.MoveNext()
        Dim p As GraphicObject = enumer.Current.HitTest(pt)
        If Not IsNothing(p) Then Return p
      Loop
      ' When not focused, the block itself is hit inside the strip or within 20 px bands
      ' straddling the top, bottom and one vertical edge of Bounds. When focused, only panels can
      ' be hit.
      If Me.IsFocused = False Then
        Dim myPath As New GraphicsPath
        Dim myMatrix As New Matrix
        myPath.AddRectangle(New Rectangle(innerRect.X + Me.X, innerRect.Y + Me.Y, innerRect.Width, innerRect.Height))
        Dim sOffset As Integer = 10
        Dim Rect As Rectangle = Bounds
        Dim ra1 As New Rectangle(Me.X + Rect.X - sOffset, Me.Y + Rect.Y - sOffset, Rect.Width + sOffset * 2, sOffset * 2)
        myPath.AddRectangle(ra1)
        ra1 = New Rectangle(Me.X + Rect.X - sOffset, Me.Y + Rect.Y - sOffset + Rect.Height, Rect.Width + sOffset * 2, sOffset * 2)
        myPath.AddRectangle(ra1)
        ra1 = New Rectangle(Me.X + Rect.X - sOffset - Rect.Width + Me.Width, Me.Y + Rect.Y - sOffset, sOffset * 2, Rect.Height + sOffset * 2)
        myPath.AddRectangle(ra1)
        myPath.Transform(myMatrix)
        Dim isHit As Boolean = myPath.IsVisible(pt)
        myPath.Dispose()
        myMatrix.Dispose()
        If isHit Then Return Me Else Return Nothing
      End If
      Return Nothing
    End Function
    Public Overrides Function HitTest_Intersects(ByVal rect As System.Drawing.Rectangle) As GraphicObject
      Dim myPath As New GraphicsPath
      Dim myMatrix As New Matrix
      myPath.AddRectangle(New Rectangle(Me.X, Me.Y, Me.Width, Me.Height))
      myPath.Transform(myMatrix)
      Dim pathBounds As Rectangle = Rectangle.Round(myPath.GetBounds())
      Return Nothing
    End Function
    ''' <summary>
    ''' The bitmap is the object's size plus the border width plus 1 in each dimension. It is
    ''' cleared to white and rendered through Print. The transform is changed inside a graphics
    ''' container and restored before the Graphics is disposed.
    ''' </summary>
    Public Overrides Function ToImage() As Image
      Dim tmpWidth As Single = Me.Width
      Dim tmpHeight As Single = Me.Height
      Dim rtnBitmap As New Bitmap(CInt(tmpWidth + 1 + m_PageBorderWidth), CInt(tmpHeight + 1 + m_PageBorderWidth))
      Dim g As Graphics = Graphics.FromImage(rtnBitmap)
      Dim prevTransform As Matrix = g.Transform
      Dim contState As GraphicsContainer = g.BeginContainer
      g.TranslateTransform(-Me.X, -Me.Y)
      g.TranslateTransform(-Me.X, -Me.Y)
      g.Clear(Color.White)
      Me.Print(g)
      g.EndContainer(contState)
      g.Transform = prevTransform
      g.Dispose()
      Return rtnBitmap
    End Function
    ''' <summary>
    ''' Opens the editor with Show, which does not block, so OK is returned immediately whatever the
    ''' user does.
    ''' </summary>
    Public Overrides Function ShowEditor() As System.Windows.Forms.DialogResult Implements IGraphicObject.ShowEditor
      isEditing = True
      Editor = New TitleBlockEditor(Me, DesignSurface)
      Editor.Show()
      Return Windows.Forms.DialogResult.OK
    End Function
    Public Overrides ReadOnly Property Name() As String Implements IGraphicObject.Name
      Get
        Return "Title Block"
      End Get
    End Property

    ''' <summary>
    ''' Field copying is handled by a TitleBlockGraphicXML helper built around this instance.
    ''' </summary>
    Public Function CopyFieldsToTitleBlock(ThisTB As TitleBlockGraphic, NewTB As TitleBlockGraphic) As Boolean
      Dim xml = New TitleBlockGraphicXML(Me)
      Return xml.CopyFieldsToTitleBlock(ThisTB, NewTB)
    End Function
    ''' <summary>
    ''' Reading is delegated to TitleBlockGraphicXML, which receives this instance as the target.
    ''' </summary>
    Public Overrides Sub FromXMLNode(ByVal xmlNode As System.Xml.XmlNode, ByVal xU As CYRINO.GraphicObjects.Utility.FromXMLUtility) Implements IGraphicObject.FromXMLNode
      Dim xml = New TitleBlockGraphicXML(Me)
      xml.FromXMLNode(xmlNode, xU, Me)
    End Sub
    ''' <summary>
    ''' The element is named after the lowercased type name. Location and size come from the docked
    ''' strip, not the page frame.
    ''' </summary>
    Public Overrides Function ToXMLNode(ByVal xmlDocument As System.Xml.XmlDocument, ByVal xU As CYRINO.GraphicObjects.Utility.ToXMLUtility, ByVal Mode As CYRINO.GraphicObjects.Enums.XMLSaveModes) As System.Xml.XmlNode Implements IGraphicObject.ToXMLNode
      Dim xmlNode As XmlElement = xmlDocument.CreateElement(Me.TypeName.ToLower())
      xU.AddAttribute(xmlNode, "fieldname", Me.FieldName)
      Dim tmpID As Integer = Me.Id
      ' In copy-paste mode the id is written as 0 instead of the real Id.
      If Mode = XMLSaveModes.CopyPaste Then tmpID = 0
      xU.AddAttribute(xmlNode, "id", tmpID)
      xU.AddAttribute(xmlNode, "lock", xU.FromBoolean(Me.Locked))
      xU.AddChildNode(xmlNode, "location", xU.FromPoint(New Point(innerRect.X, innerRect.Y)))
      xU.AddChildNode(xmlNode, "size", xU.FromSize(New Size(innerRect.Width, innerRect.Height)))
      xU.AddChildNode(xmlNode, "pageborderwidth", PageBorderWidth)
      xU.AddChildNode(xmlNode, "borderstyle", BorderStyle)
      xU.AddChildNode(xmlNode, "bordercolor", xU.FromRGBColor(Me.BorderColor))
      xU.AddChildNode(xmlNode, "fillcolor", xU.FromRGBColor(Me.FillColor))
      xU.AddChildNode(xmlNode, "dock", Dock)
      xU.AddChildNode(xmlNode, "paddingvertical", PaddingVertical)
      xU.AddChildNode(xmlNode, "paddinghorizontal", PaddingHorizontal)
      xU.AddChildNode(xmlNode, "pagesplit", PageSplit)
      xU.AddChildNode(xmlNode, "sizewidth", SizeWidth)
      ' Panels are written under a "panels" element in collection order, which is also the order
      ' Draw stacks them in.
      Dim dataRows As XmlElement = xmlDocument.CreateElement("panels")
      For x As Integer = 0 To ObjectCollection.Count - 1
        dataRows.AppendChild(ObjectCollection(x).ToXMLNode(xmlDocument, xU, Mode))
      Next
      xmlNode.AppendChild(dataRows)
      Return xmlNode
    End Function

  End Class
End Namespace
