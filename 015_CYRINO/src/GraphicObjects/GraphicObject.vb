' Base class for shapes placed on a design surface. It stores each object's position and size in
' surface pixels and passes them through the surface's snapping. It also keeps each child's offset
' from its container so the child can follow when the container moves. Focus and lock changes
' rebuild the gripper set, and field names route data values into objects and down through
' containers. Subclasses supply drawing, grippers, XML round trip and editors, while this base
' handles hit testing, bitmap and clipboard export, and removal from the owning collection.
' Snapping and the fallback path in Dispose both need DesignSurface to be assigned first.
Imports CYRINO.DesignSurface
Imports System.Drawing
Imports System.Xml
Imports System.Drawing.Imaging
Imports CYRINO.GraphicObjects.Editors
Imports CYRINO.Controls.ImageCropper
Imports CYRINO.DesignSurface.Enums
Imports CYRINO.GraphicObjects.Utility
Imports CYRINO.CHelpers
Imports System.Drawing.Drawing2D
Imports CYRINO.Controls
Imports CYRINO.GraphicObjects.Defaults

Namespace GraphicObjects

    ''' <summary>
    ''' Subclasses must supply Draw, DrawSelection, DrawHover, CreateGripperSet, the XML round trip
    ''' and the editor hooks. Geometry setters here go through the design surface's FindSnap
    ''' whenever a surface is attached and snapping isn't suppressed.
    ''' </summary>
    <Serializable()> Public MustInherit Class GraphicObject
        Implements ICloneable

#Region "Declarations"
        'Position
        Protected m_Y As Single 'Base Y position
        Protected m_X As Single 'Base X position

        'Size
        Public m_Width As Double 'Base with of shape
        Protected m_Height As Double 'Base height of shape
        ''' <summary>
        ''' Offset of this object from its immediate container's origin. The X and Y setters
        ''' recompute it, and SetSizeFromContainerMove adds it back when the container moves.
        ''' </summary>
        Protected m_YinContainer As Single
        Protected m_XinContainer As Single
        'Utility
        Protected m_AutoSize As Boolean = False
        ''' <summary>
        ''' Held as GraphicObject, but the ContainerObject setter takes only a BaseContainer, so the
        ''' cast in its getter matches what that setter stored.
        ''' </summary>
        Protected m_Container As GraphicObject
        ''' <summary>
        ''' When this is Nothing, Dispose removes the object from DesignSurface.Objects instead.
        ''' </summary>
        Protected m_ParentCollection As GraphicObjectCollection
        ''' <summary>
        ''' Excluded from serialization, so it is Nothing after deserializing. Each snapping branch
        ''' then stores raw values until DesignSurface is assigned again.
        ''' </summary>
        <NonSerialized()> Protected m_DesignSurface As CYRINO.DesignSurface.DesignSurface
        Protected m_Visible As Boolean = True
        Protected m_Locked As Boolean = False
        Protected m_ID As Integer
        Protected m_IsFocused As Boolean
        Protected m_IsSelected As Boolean
        ''' <summary>
        ''' Lower bound applied by the Width and Height setters and by SetSize(Size). SetSize with
        ''' IgnoreSnap True and SetSizeFromScale store sizes without this clamp.
        ''' </summary>
        Protected m_minSize As Single = 10.0
        ''' <summary>
        ''' Cleared by the IsFocused setter and refilled through CreateGripperSet. Clone shares this
        ''' same collection instance with the original.
        ''' </summary>
        Protected m_GripperItems As New GripperCollection
        ''' <summary>
        ''' When True, the geometry setters store values as given instead of passing them through
        ''' FindSnap. SetSizeFromScale also skips its pixel conversion in that case.
        ''' </summary>
        Protected m_IgnoreSnap As Boolean
        Protected m_IsResizing As Boolean
        ''' <summary>
        ''' Not serialized. CancelEdit calls EndEdit on it and then drops the reference.
        ''' </summary>
        <NonSerialized()> Protected m_Editor As IObjectEditor

    Protected m_IsMoveable As Boolean = True
        'Invalidate and drawing.
        Protected m_RefreshData As Boolean

        'Editing
        Protected m_Editing As Boolean
        Protected m_HasChanges As Boolean

        'Dynamic Content
        Protected m_DataBound As Boolean

        'Datasource
        Protected m_DataSource As String
        Protected m_AltDataSource As String
        'Draw & Print data.
        Protected m_Invalidated As Boolean
    Protected isPrinting As Boolean = False

        ''' <summary>
        ''' Compared by GetFieldValue and SetFieldValue to decide whether a named data value belongs
        ''' to this object.
        ''' </summary>
        Protected m_FieldName As String
        Protected m_FieldValue As Object
        Public DrawData As New CYRINO.DesignSurface.Drawing.DrawData(False)

#End Region

#Region "Public Properties-Methods requiring overridesde"

    <ComponentModel.Category("Object"),
    ComponentModel.Browsable(False),
    ComponentModel.ReadOnly(False),
    ComponentModel.Bindable(False),
    ComponentModel.DefaultValue("False"),
    ComponentModel.DesignOnly(False),
    ComponentModel.Description("")> Public MustOverride ReadOnly Property Name() As String

        <ComponentModel.Category("Object"),
    ComponentModel.Browsable(False),
    ComponentModel.ReadOnly(False),
    ComponentModel.Bindable(False),
    ComponentModel.DefaultValue("False"),
    ComponentModel.DesignOnly(False),
    ComponentModel.Description("")> Public MustOverride ReadOnly Property HasEditor() As Boolean

    Public MustOverride Function ShowEditor() As DialogResult

    Public MustOverride Function ToXMLNode(ByVal xmlDocument As XmlDocument, ByVal xU As ToXMLUtility,
                        ByVal Mode As XMLSaveModes) As XmlNode
    Public MustOverride Sub FromXMLNode(ByVal xmlNode As XmlNode, ByVal xU As FromXMLUtility)

    <ComponentModel.Category("Position"),
    ComponentModel.Browsable(False),
    ComponentModel.ReadOnly(False),
    ComponentModel.Bindable(False),
    ComponentModel.DefaultValue(GetType(Image), "None"),
   ComponentModel.DesignOnly(False),
ComponentModel.Description("")> Public MustOverride ReadOnly Property IconImage() As Image

#End Region
#Region "Draw/Print/Invalidation Support Methods"
        ''' <summary>
        ''' Print, and through it ToImage, call this overload. ToImage shifts the origin by -X,-Y,
        ''' so an implementation paints at the object's surface coordinates.
        ''' </summary>
        Public MustOverride Sub Draw(ByVal g As Graphics)
        Public MustOverride Sub DrawSelection(ByVal g As Graphics, ByVal Focused As Boolean, ByVal Scale As Single)
        Public Overloads MustOverride Sub DrawHover(ByVal g As System.Drawing.Graphics, ByVal Scale As Single)

#End Region
#Region "Initialization"
        Public Sub New()
            MyBase.New()
            ' Every new instance draws a random Id. Clone doesn't pass through here, so a clone
            ' keeps the original's Id.
            m_ID = CreateNewId()
        End Sub

        ''' <summary>
        ''' The IsFocused setter calls this right after clearing GripperItems. The Locked setter
        ''' calls it without clearing first.
        ''' </summary>
        Public MustOverride Sub CreateGripperSet()
        Public Sub Dispose()
            ' With no parent collection, the object must sit directly in DesignSurface.Objects,
            ' and DesignSurface must be set or this line throws NullReferenceException.
            If IsNothing(m_ParentCollection) Then
                DesignSurface.Objects.Remove(Me)
            Else
                m_ParentCollection.Remove(Me)
            End If
        End Sub


#End Region
#Region "Properties"

        <ComponentModel.Category("Object"),
          ComponentModel.Browsable(False),
          ComponentModel.ReadOnly(False),
          ComponentModel.Bindable(False),
          ComponentModel.DefaultValue("True"),
          ComponentModel.DesignOnly(False),
          ComponentModel.Description("")> Public Property Editor() As IObjectEditor
            Get
                Return m_Editor
            End Get
            Set(ByVal Value As IObjectEditor)
                m_Editor = Value
            End Set
        End Property

        <ComponentModel.Category("Object"),
     ComponentModel.Browsable(False),
     ComponentModel.ReadOnly(False),
     ComponentModel.Bindable(False),
     ComponentModel.DefaultValue("True"),
     ComponentModel.DesignOnly(False),
     ComponentModel.Description("")> Public Property DesignSurface() As CYRINO.DesignSurface.DesignSurface
            Get
                Return m_DesignSurface
            End Get
            Set(ByVal Value As CYRINO.DesignSurface.DesignSurface)
                m_DesignSurface = Value
            End Set
        End Property

        <ComponentModel.Category("Object"),
     ComponentModel.Browsable(False),
     ComponentModel.ReadOnly(False),
     ComponentModel.Bindable(False),
     ComponentModel.DefaultValue("True"),
     ComponentModel.DesignOnly(False),
     ComponentModel.Description("")> Public Property ContainerObject() As BaseContainer
            Get
                ' Returns Nothing when the object isn't inside a container, which
                ' TranslateOutContainer and GetPositionInContainer treat as origin (0,0).
                Return CType(m_Container, BaseContainer)
            End Get
            Set(ByVal Value As BaseContainer)
                m_Container = Value
            End Set
        End Property

        <ComponentModel.Category("Object"),
     ComponentModel.Browsable(False),
     ComponentModel.ReadOnly(False),
     ComponentModel.Bindable(False),
     ComponentModel.DefaultValue("True"),
     ComponentModel.DesignOnly(False),
     ComponentModel.Description("")> Public Property ParentCollection() As GraphicObjectCollection
            Get
                Return m_ParentCollection
            End Get

            Set(Value As GraphicObjectCollection)
                m_ParentCollection = Value
            End Set
        End Property
        <ComponentModel.Category("Object"),
ComponentModel.Browsable(False),
ComponentModel.ReadOnly(False),
ComponentModel.Bindable(False),
ComponentModel.DefaultValue("True"),
ComponentModel.DesignOnly(False),
ComponentModel.Description("")> Public Property GripperItems() As GripperCollection
            Get
                Return m_GripperItems
            End Get
            Set(Value As GripperCollection)
                m_GripperItems = Value
            End Set
        End Property

        <ComponentModel.Category("Object"),
        ComponentModel.Browsable(False),
        ComponentModel.ReadOnly(True),
        ComponentModel.Bindable(False),
        ComponentModel.DefaultValue("False"),
        ComponentModel.DesignOnly(False),
        ComponentModel.Description("")> Public ReadOnly Property TypeName() As String
            Get
                ' Uses the runtime type, so a subclass instance reports its own class name in
                ' lower case, not "graphicobject".
                Return Me.GetType().Name.ToLower()
            End Get
        End Property

        <ComponentModel.Category("Object"),
         ComponentModel.Browsable(False),
         ComponentModel.ReadOnly(True),
         ComponentModel.Bindable(False),
         ComponentModel.DefaultValue("False"),
         ComponentModel.DesignOnly(False),
         ComponentModel.Description("Unique Identifier")> Public Overridable Property Id() As Long
            Get
                Return m_ID
            End Get
            Set(ByVal Value As Long)
                ' m_ID is an Integer, so CInt throws OverflowException for a Long outside the
                ' Integer range.
                m_ID = CInt(Value)
            End Set
        End Property

        <ComponentModel.Category("Object"),
 ComponentModel.Browsable(False),
 ComponentModel.ReadOnly(True),
 ComponentModel.Bindable(False),
 ComponentModel.DefaultValue("False"),
 ComponentModel.DesignOnly(False),
 ComponentModel.Description("Unique Identifier")> Public Overridable ReadOnly Property Scale() As Long
            Get
                Return 1
            End Get
        End Property

        <ComponentModel.Category("Object"),
   ComponentModel.Browsable(False),
   ComponentModel.ReadOnly(False),
   ComponentModel.Bindable(False),
   ComponentModel.DefaultValue("False"),
   ComponentModel.DesignOnly(False),
   ComponentModel.Description("")> Public Overridable Property IsFocused() As Boolean
            Get
                Return m_IsFocused
            End Get
            Set(ByVal Value As Boolean)
                ' Grippers are dropped on both focus and unfocus, and rebuilt only when gaining
                ' focus. CreateGripperSet runs before m_IsFocused is updated, so an override that
                ' reads IsFocused there still sees the old value.
                GripperItems.Clear()
                If Value Then
                    'Create Gripper Set.
                    CreateGripperSet()
                End If

                m_IsFocused = Value
            End Set
        End Property

        <ComponentModel.Category("Object"),
ComponentModel.Browsable(False),
ComponentModel.ReadOnly(False),
ComponentModel.Bindable(False),
ComponentModel.DefaultValue("False"),
ComponentModel.DesignOnly(False),
ComponentModel.Description("")> Public Property HasChanges() As Boolean
            Get
                Return m_HasChanges
            End Get
            Set(ByVal Value As Boolean)
                m_HasChanges = Value
            End Set
        End Property

        <ComponentModel.Category("Object"),
 ComponentModel.Browsable(False),
 ComponentModel.ReadOnly(False),
 ComponentModel.Bindable(False),
ComponentModel.DefaultValue("False"),
ComponentModel.DesignOnly(False),
ComponentModel.Description("")> Public Overridable Property IsSelected() As Boolean
            Get
                Return m_IsSelected
            End Get
            Set(ByVal Value As Boolean)
                m_IsSelected = Value
            End Set
        End Property

        <ComponentModel.Category("Object"),
        ComponentModel.Browsable(False),
        ComponentModel.ReadOnly(False),
        ComponentModel.Bindable(False),
        ComponentModel.DefaultValue("False"),
        ComponentModel.DesignOnly(False),
        ComponentModel.Description("")> Public Overridable ReadOnly Property UseSystemScale() As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overridable Sub SetSizeFromContainerMove(ByVal NewPT As Point)
            ' Keeps the child at its stored offset. For example, a container moved to (200,50)
            ' with a child offset of (30,20) sends (230,70) through SetPosition, which snaps each
            ' coordinate again.
            SetPosition(New Point(CInt(NewPT.X + m_XinContainer), (CInt(NewPT.Y + m_YinContainer))))
        End Sub


#Region "Positioning"


        <ComponentModel.Category("Position"),
            ComponentModel.Browsable(False),
            ComponentModel.ReadOnly(False),
            ComponentModel.Bindable(False),
            ComponentModel.DefaultValue("True"),
            ComponentModel.DesignOnly(False),
            ComponentModel.Description("")> Public Overridable Property IsMoveable() As Boolean
            Get
                Return m_IsMoveable
            End Get
            Set(ByVal Value As Boolean)
                m_IsMoveable = Value
            End Set
        End Property

        <ComponentModel.Category("Position"),
            ComponentModel.Browsable(True),
            ComponentModel.ReadOnly(False),
            ComponentModel.Bindable(False),
            ComponentModel.DefaultValue("True"),
            ComponentModel.DesignOnly(False),
            ComponentModel.Description("Lock the page item to the page.")> Public Overridable Property Locked() As Boolean
            Get
                Return m_Locked
            End Get
            Set(ByVal Value As Boolean)
                m_Locked = Value
                ' Runs whether or not the object is focused, so a CreateGripperSet override can
                ' shape its grippers from the new Locked value.
                CreateGripperSet()

            End Set
        End Property

        <ComponentModel.Category("Position"),
        ComponentModel.Browsable(False),
        ComponentModel.ReadOnly(False),
        ComponentModel.Bindable(False),
        ComponentModel.DefaultValue("True"),
        ComponentModel.DesignOnly(False),
        ComponentModel.Description("")> Public Overridable Property Visible() As Boolean
            Get
                Return m_Visible
            End Get
            Set(ByVal Value As Boolean)
                m_Visible = Value
            End Set
        End Property


        <ComponentModel.Category("Position"),
         ComponentModel.Browsable(False),
         ComponentModel.ReadOnly(False),
         ComponentModel.Bindable(False),
         ComponentModel.DefaultValue("True"),
         ComponentModel.DesignOnly(False),
         ComponentModel.Description("Set position from the left edge")> Public Overridable Property X() As Single
            Get
                Return m_X
            End Get
            Set(ByVal Value As Single)
                ' Snapping applies only when snapping isn't suppressed and a surface is attached.
                ' The stored m_X may therefore differ from the value assigned.
                If Not m_IgnoreSnap And Not IsNothing(DesignSurface) Then
                    m_X = DesignSurface.Surface.FindSnap(Value)
                Else
                    m_X = Value
                End If
                Dim pT As Point = TranslateOutContainer()
                ' The offset is taken after snapping. For example, with a container at X=100 and
                ' no snapping, assigning 130 stores m_X=130 and m_XinContainer=30.
                m_XinContainer = m_X - pT.X
                ' Called once per coordinate set, so SetPosition(Point) reaches LocationChanged
                ' from both setters as well as from its own call.
                LocationChanged()
            End Set
        End Property


        <ComponentModel.Category("Position"),
         ComponentModel.Browsable(False),
         ComponentModel.ReadOnly(False),
         ComponentModel.Bindable(False),
         ComponentModel.DefaultValue("True"),
         ComponentModel.DesignOnly(False),
         ComponentModel.Description("Set position from the top edge")> Public Overridable Property Y() As Single
            Get
                Return m_Y
            End Get
            Set(ByVal Value As Single)
                If Not m_IgnoreSnap And Not IsNothing(DesignSurface) Then
                    m_Y = DesignSurface.Surface.FindSnap(Value)
                Else
                    m_Y = Value
                End If
                Dim pT As Point = TranslateOutContainer()
                ' Same scheme as X: with the container at Y=40 and a snapped value of 65, the
                ' stored offset is 25.
                m_YinContainer = m_Y - pT.Y

                LocationChanged()
            End Set
        End Property

        <ComponentModel.Category("Position"),
         ComponentModel.Browsable(False),
         ComponentModel.ReadOnly(False),
         ComponentModel.Bindable(False),
         ComponentModel.DefaultValue("True"),
         ComponentModel.DesignOnly(False),
         ComponentModel.Description("")> Public Overridable Property Height() As Double
            Get
                Return m_Height
            End Get
            Set(ByVal Value As Double)
                ' Clamp happens before snapping. For example, 4 becomes 10 (m_minSize) and is then
                ' passed to FindSnap. Size changes don't call LocationChanged.
                If Value < m_minSize Then Value = m_minSize
                If Not m_IgnoreSnap And Not IsNothing(DesignSurface) Then
                    m_Height = DesignSurface.Surface.FindSnap(CSng(Value))
                Else
                    m_Height = Value
                End If
            End Set
        End Property

        <ComponentModel.Category("Position"),
         ComponentModel.Browsable(False),
         ComponentModel.ReadOnly(False),
         ComponentModel.Bindable(False),
         ComponentModel.DefaultValue("True"),
         ComponentModel.DesignOnly(False),
         ComponentModel.Description("")> Public Overridable Property Width() As Double
            Get
                Return m_Width
            End Get
            Set(ByVal Value As Double)
                ' Same rule as Height: values below m_minSize are raised to it, and the result is
                ' converted to Single for FindSnap.
                If Value < m_minSize Then Value = m_minSize
                If Not m_IgnoreSnap And Not IsNothing(DesignSurface) Then
                    m_Width = DesignSurface.Surface.FindSnap(CSng(Value))
                Else
                    m_Width = Value
                End If
            End Set
        End Property


#End Region

#End Region

#Region "Containers"
        ''' <summary>
        ''' Only the immediate container's X and Y are added. Since X and Y already hold absolute
        ''' surface coordinates, deeper ancestors need no summing.
        ''' </summary>
        Public Function TranslateOutContainer() As Point
            Dim x, y As Single
            If Not IsNothing(ContainerObject) Then
                x += ContainerObject.X
                y += ContainerObject.Y
            End If
            ' CInt rounds half to even, so a container at X=10.5 gives 10, and one at 11.5 gives
            ' 12.
            Return New Point(CInt(x), CInt(y))
        End Function

#End Region
#Region "Data Properties"
        <ComponentModel.Category("Content"),
        ComponentModel.Browsable(False),
        ComponentModel.ReadOnly(False),
        ComponentModel.Bindable(False),
        ComponentModel.DefaultValue("True"),
        ComponentModel.DesignOnly(False),
        ComponentModel.Description("Field name used to autofill data sets.")> Public Overridable Property FieldName() As String
            Get
                Return m_FieldName
            End Get
            Set(ByVal Value As String)
                m_FieldName = Value
            End Set
        End Property

        <ComponentModel.Category("Content"),
     ComponentModel.Browsable(False),
     ComponentModel.ReadOnly(False),
     ComponentModel.Bindable(False),
     ComponentModel.DefaultValue("True"),
     ComponentModel.DesignOnly(False),
     ComponentModel.Description("Field value used to autofill data sets.")> Public Overridable Property FieldValue() As Object
            Get
                Return m_FieldValue
            End Get
            Set(ByVal Value As Object)
                m_FieldValue = Value
            End Set
        End Property

        <ComponentModel.Category("Object"),
        ComponentModel.Browsable(False),
        ComponentModel.ReadOnly(True),
        ComponentModel.Bindable(False),
        ComponentModel.DefaultValue("False"),
        ComponentModel.DesignOnly(False),
        ComponentModel.Description("Object contains dynamic data")> Public ReadOnly Property DataBound() As Boolean
            Get
                Return m_DataBound
            End Get
        End Property

        <ComponentModel.Category("Content"),
            ComponentModel.Browsable(False),
            ComponentModel.ReadOnly(True),
            ComponentModel.Bindable(False),
            ComponentModel.DefaultValue("False"),
            ComponentModel.DesignOnly(False),
            ComponentModel.Description("Data Source file to create dynamic content")> Public Property DataSource() As String
            Get
                Return m_DataSource
            End Get
            Set(ByVal value As String)
                m_DataSource = value
            End Set
        End Property

        Public Property AltDataSource() As String
            Get
                Return m_AltDataSource
            End Get
            Set(value As String)
                m_AltDataSource = value
            End Set
        End Property

#End Region
#Region "Editing"
        Public Sub CancelEdit()

            ' Does nothing unless IsEditing is True, so an Editor assigned without setting
            ' IsEditing is left in place.
            If m_Editing Then
                ' The flag is cleared before EndEdit runs, so anything EndEdit reads sees
                ' IsEditing False.
                m_Editing = False
                If Not IsNothing(Editor) Then
                    Editor.EndEdit()
                    Editor = Nothing
                End If
            End If

        End Sub

        <ComponentModel.Category("Object"),
         ComponentModel.Browsable(False),
         ComponentModel.ReadOnly(False),
         ComponentModel.Bindable(False),
         ComponentModel.DefaultValue("True"),
         ComponentModel.DesignOnly(False),
         ComponentModel.Description("")> Public Property IsEditing() As Boolean
            Get
                Return m_Editing
            End Get
            Set(ByVal Value As Boolean)
                m_Editing = Value

            End Set
        End Property
        ''' <summary>
        ''' Base objects accept every task. The return value lets an override decline a command.
        ''' </summary>
        Public Overridable Function TaskRequested(ByVal cmd As String, ByVal ds As CYRINO.DesignSurface.DesignSurface,
                ByVal params As String) As Boolean
            Return True
        End Function
        Public Overridable Function TaskComplete(ByVal cmd As String, ByVal ds As CYRINO.DesignSurface.DesignSurface,
                ByVal params As String) As Boolean
            Return True
        End Function
#End Region
#Region "Export"
        ''' <summary>
        ''' Any exception from ToImage is passed on to the caller, so the clipboard is only
        ''' given a rendered image. Clipboard access requires an STA thread.
        ''' </summary>
        Public Overridable Function ToClipBoard() As Object
            Dim img As Object = Nothing
            Try
                img = ToImage()
            Catch ex As Exception
                Throw
            End Try
            ' With the single-argument overload, the data is removed from the clipboard when the
            ' application exits. The same image is returned to the caller, who owns it.
            Clipboard.SetDataObject(img)
            Return img
        End Function

        Public Overridable Function ToImage() As Image
            Dim w As Single = CSng(Width)
            Dim h As Single = CSng(Height)
            ' One extra pixel in each direction keeps edge strokes at Width and Height inside the
            ' bitmap. For example, an object 100x30 gets a 101x31 bitmap, with sizes rounded by
            ' CInt.
            Dim bmp As New Bitmap(CInt(w + 1), CInt(h + 1))
            Using g As Graphics = Graphics.FromImage(bmp)
            Dim gc As GraphicsContainer
            Dim oldTransform As Matrix = g.Transform
            gc = g.BeginContainer()
            ' Moves the object's surface position to the bitmap origin. For example, an object at
            ' (50,40) is drawn at (0,0).
            g.TranslateTransform(-X, -Y)
            ' Clear fills the whole bitmap regardless of the transform, giving a white background
            ' behind whatever Print paints.
            g.Clear(Color.White)
            Print(g)
            ' EndContainer already restores the graphics state from BeginContainer. The following
            ' reset of Transform returns it to the value saved before the container.
            g.EndContainer(gc)
            g.Transform = oldTransform
            End Using
            ' The Graphics is disposed by Using, but the Bitmap is returned to the caller, who
            ' must dispose it.
            Return bmp
        End Function

        Private Shared ReadOnly s_IdRandom As New Random()

        Public Function CreateNewId() As Integer
            ' Random.Next excludes its upper bound, so Ids fall between 10000 and 99998 inclusive.
            Try
                ' One shared Random is used for every call, so items created in quick succession
                ' draw different values. The result only needs to fall in range.
                CreateNewId = s_IdRandom.Next(10000, 99999)
            Catch ex As Exception
                ' After this message the function returns 0, the default value of its Integer
                ' result.
                MsgBox("id error", MsgBoxStyle.OkOnly)
            End Try
        End Function

        Public Function GetBoundsNoContainer() As Rectangle
            Dim offX, offY As Single
            If Not IsNothing(ContainerObject) Then
                Dim go As GraphicObject = ContainerObject
                ' Every ancestor's X/Y is summed into offX/offY. X and Y already hold absolute
                ' surface coordinates, so the bounds use them directly.
                Do While Not IsNothing(go)
                    offX += go.X
                    offY += go.Y
                    go = go.ContainerObject
                Loop
            End If
            ' Built from the overridable X, Y, Width and Height properties, so overrides of those
            ' properties show up here as in GetBounds.
            Return New Rectangle(CInt(X), CInt(Y), CInt(Width), CInt(Height))
        End Function

        Public Overridable Function Clone() As Object Implements ICloneable.Clone
            ' MemberwiseClone copies fields shallowly. The clone shares GripperItems, DrawData,
            ' the container, the parent collection and the editor with the original, and keeps the
            ' same Id.
            Return CType(MemberwiseClone(), GraphicObject)
        End Function
#End Region
#Region "Get/Set Sizing/Positioning"

        ''' <summary>
        ''' Empty hook, called after the X and Y setters and after both SetPosition overloads change
        ''' the position.
        ''' </summary>
        Public Overridable Sub LocationChanged()
        End Sub
        Public Overridable Function GetFieldValue(ByVal fldName As String) As String
            Dim tGo As GraphicObject = Me

            Dim val As String = ""
            ' An exact match on this object wins even when its value is empty, and then the
            ' children aren't searched. Unlike SetFieldValue, an empty fldName isn't rejected
            ' here.
            If m_FieldName = fldName Then
                val = CStr(m_FieldValue)
            ElseIf TypeOf Me Is BaseContainer Then
                ' Depth-first search through the container's children. The first child that yields
                ' a non-empty string ends the loop, so with duplicate field names the earliest
                ' child in the collection wins.
                For Each go As GraphicObject In CType(tGo, BaseContainer).ObjectCollection
                    val = go.GetFieldValue(fldName)
                    If Not String.IsNullOrEmpty(val) Then Exit For
                Next
            End If
            Return val
        End Function
        Public Overridable Function SetFieldValue(ByVal Name As String, ByVal Value As Object) As Boolean
            'If this object contains a field value, set it.
            SetFieldValue = False
            ' An empty or Nothing Name returns False at once. The base version sets only this
            ' object's own field and doesn't search into containers.
            If Not String.IsNullOrEmpty(Name) Then
                If m_FieldName = Name Then
                    m_FieldValue = Value
                    'This was handled.
                    Return True
                End If
            End If

        End Function

        Public Overridable Function HitTest(ByVal pt As Point) As GraphicObject

            Dim _GraphicsPath As New GraphicsPath
            Dim _PathMatrix As New Matrix
            ' Bounds are rounded to whole pixels by CInt before testing. For example, an object at
            ' (10,10) sized 20x20 reports a hit at (15,15) but not at (35,15).
            _GraphicsPath.AddRectangle(New Rectangle(CInt(Me.X), CInt(Me.Y), CInt(Me.Width), CInt((Me.Height))))
            ' A new Matrix is the identity, so this transform leaves the rectangle path unchanged.
            _GraphicsPath.Transform(_PathMatrix)

            If _GraphicsPath.IsVisible(pt) Then
                HitTest = Me
            Else
                HitTest = Nothing
            End If
            ' The path and matrix are disposed by hand, so an exception between creation and here
            ' would leave them for the finalizer.
            _GraphicsPath.Dispose()
            _PathMatrix.Dispose()

        End Function
        Public Overridable Function HitTest(ByVal rect As Rectangle) As GraphicObject

            Dim _GraphicsPath As New GraphicsPath
            Dim _PathMatrix As New Matrix
            _GraphicsPath.AddRectangle(New Rectangle(CInt(Me.X), CInt(Me.Y), CInt(Me.Width), CInt((Me.Height))))
            _GraphicsPath.Transform(_PathMatrix)

            Dim bnds As Rectangle = Rectangle.Round(_GraphicsPath.GetBounds())
            ' Requires the whole object inside rect. For example, with rect (0,0,100,100) an
            ' object at (90,10) sized 20x20 reaches x=110 and returns Nothing, while
            ' HitTest_Intersects returns it.
            If rect.Contains(bnds) Then
                HitTest = Me
            Else
                HitTest = Nothing
            End If
            _GraphicsPath.Dispose()
            _PathMatrix.Dispose()

        End Function

        Public Overridable Function HitTest_Intersects(ByVal rect As Rectangle) As GraphicObject

            Dim _GraphicsPath As New GraphicsPath
            Dim _PathMatrix As New Matrix
            _GraphicsPath.AddRectangle(New Rectangle(CInt(Me.X), CInt(Me.Y), CInt(Me.Width), CInt((Me.Height))))
            _GraphicsPath.Transform(_PathMatrix)

            Dim bnds As Rectangle = Rectangle.Round(_GraphicsPath.GetBounds())
            ' Any overlap is enough, so an object partly inside the rectangle is still returned.
            If rect.IntersectsWith(bnds) Then
                HitTest_Intersects = Me
            Else
                HitTest_Intersects = Nothing
            End If
            _GraphicsPath.Dispose()
            _PathMatrix.Dispose()
        End Function

        Public Overridable Function GetPositionInContainer() As Point
            Dim containerOrigin As Point = TranslateOutContainer()
            ' For example, an object at X=130 inside a container at X=100 reports 30, and with no
            ' container it reports its surface position.
            GetPositionInContainer = New Point(CInt(X - containerOrigin.X), CInt(Y - containerOrigin.Y))
        End Function
        Public Overridable Sub SetPositionInContainer(ByVal Value As Point)
            ' A top-level object snaps each coordinate here before assigning X and Y, and those
            ' setters then pass the snapped value through FindSnap again.
            If IsNothing(ContainerObject) Then
                Dim p As Point = Value
                If Not m_IgnoreSnap And Not IsNothing(DesignSurface) Then
                    Me.X = DesignSurface.Surface.FindSnap(p.X)
                    Me.Y = DesignSurface.Surface.FindSnap(p.Y)
                Else
                    Me.X = p.X
                    Me.Y = p.Y
                End If
            Else
                Dim containerOrigin As Point = TranslateOutContainer()
                ' Inside a container, Value is an offset from the immediate container's origin,
                ' turned back into surface coordinates before the setters snap it.
                Me.X = containerOrigin.X + Value.X
                Me.Y = containerOrigin.Y + Value.Y
            End If

        End Sub
        Public Overridable Function GetPosition() As Point
            GetPosition = New Point(CInt(m_X), CInt(m_Y))
        End Function

        Public Overridable Sub SetPosition(ByVal Value As Point, ByVal ignoreSnap As Boolean)
            ' Writes the fields directly, so no snapping happens and m_XinContainer/m_YinContainer
            ' keep their previous values.
            m_X = Value.X
            m_Y = Value.Y
            LocationChanged()
        End Sub
        Public Overridable Sub SetPosition(ByVal Value As Point)
            ' Goes through the X and Y setters, so each coordinate is snapped and its container
            ' offset recomputed.
            X = Value.X
            Y = Value.Y
            LocationChanged()
        End Sub

        ''' <summary>
        ''' Base objects hold no data set, so loading always reports success.
        ''' </summary>
        Public Overridable Function LoadDataSet(ByVal FirstTimeLoaded As Boolean) As Boolean
            Return True
        End Function

        Public Overridable Sub SetSize(ByVal Value As Size)
            ' Size is a Structure passed ByVal, so clamping changes only this local copy, not the
            ' caller's value. For example, Size(5, 40) becomes 10 x 40 before snapping.
            If Value.Width < m_minSize Then Value.Width = CInt(m_minSize)
            If Value.Height < m_minSize Then Value.Height = CInt(m_minSize)
            If Not m_IgnoreSnap And Not IsNothing(DesignSurface) Then

                m_Width = DesignSurface.Surface.FindSnap(Value.Width)
                m_Height = DesignSurface.Surface.FindSnap(Value.Height)

            Else
                m_Width = Value.Width
                m_Height = Value.Height
            End If
        End Sub

        Public Overridable Sub SetSize(ByVal Value As Size, ByVal IgnoreSnap As Boolean)


            ' With IgnoreSnap True, sizes are stored as given, skipping both snapping and the
            ' m_minSize clamp. With False, SetSize(Size) still snaps only when m_IgnoreSnap is
            ' False and a surface is attached.
            If IgnoreSnap Then
                m_Width = Value.Width
                m_Height = Value.Height
            Else
                SetSize(Value)
            End If

        End Sub

        Public Overridable Sub SetSizeFromScale(ByVal w As Single, ByVal h As Single)

            ' Conversion from scale units to pixels uses GetScaleToPixel_V for height and
            ' GetScaleToPixel_H for width. It is gated by the same snapping test, so without a
            ' surface, w and h are stored as pixels unchanged, and no m_minSize clamp applies.
            If Not m_IgnoreSnap And Not IsNothing(DesignSurface) Then
                m_Height = DesignSurface.Surface.GetScaleToPixel_V(h)
                m_Width = DesignSurface.Surface.GetScaleToPixel_H(w)
            Else
                m_Height = h
                m_Width = w
            End If

        End Sub
        Public Overridable Function GetSize() As Size
            ' Reads the fields directly, so property overrides of Width and Height aren't seen
            ' here, unlike GetBounds.
            Return New Size(CInt(m_Width), CInt(m_Height))
        End Function

        Public Overridable Function GetBounds() As Rectangle
            ' Goes through the overridable properties, so subclasses that reshape X, Y, Width or
            ' Height change the bounds as well.
            Return New Rectangle(CInt(X), CInt(Y), CInt(Width), CInt(Height))
        End Function
        ''' <summary>
        ''' Empty in the base class. Print and ToImage call the single-argument Draw, not this
        ''' overload.
        ''' </summary>
        Public Overridable Sub Draw(ByVal g As Graphics, ByVal x As Integer, ByVal y As Integer)

        End Sub

#End Region
#Region "Draw/Print/Invalidation Members"

        Public Overridable Sub Print(ByVal g As System.Drawing.Graphics)
            ' ToImage renders through this method, so an override that prints differently also
            ' changes exported images and clipboard copies.
            Draw(g)
        End Sub

        Public Overridable Sub InvalidateObject()
            ' Only marks the object. Redrawing is left to code that checks the flag, which
            ' UpdateDrawData then clears.
            m_Invalidated = True
        End Sub

        Public Overridable Function InvalidateZoom(ByVal Zoom As Single) As Boolean
            ' Returning False tells the caller that a zoom change needs no redraw for base
            ' objects.
            Return False
        End Function

        Public Overridable Sub UpdateDrawData(ByVal g As System.Drawing.Graphics)
            ' Clears the invalidation flag without recomputing anything. Overrides that refresh
            ' cached drawing data should keep this reset.
            m_Invalidated = False
        End Sub

#End Region

    End Class

End Namespace
