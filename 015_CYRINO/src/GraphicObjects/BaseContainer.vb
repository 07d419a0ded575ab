' Provides an abstract shape that holds child graphic objects in a GraphicObjectCollection and
' keeps them in step with its own position. PositionLeft, PositionTop and SetPosition each update
' the container's X or Y first. They then walk the children and ask each one to re-place itself
' through SetSizeFromContainerMove, passing that child's TranslateOutContainer offset. The
' Position properties store a container-relative value and convert through the surface's 96-pixel
' scale. Cloning rebuilds the child collection so the copy owns its own children, and field values
' are pushed down into children by FieldName.
Imports CYRINO.GraphicObjects
Imports System.Drawing
Imports System.Drawing.Drawing2D

Namespace GraphicObjects
    ''' <summary>
    ''' MustInherit, so only subclasses are created; the container owns ObjectCollection, and Clone
    ''' points each copied child back at its new owner through ContainerObject.
    ''' </summary>
    <Serializable()> Public MustInherit Class BaseContainer
        Inherits BaseShape

        Public Sub New()
            ' The collection is created with Me as owner before SetPosition runs, so the child
            ' walk in SetPosition meets an empty collection rather than Nothing.
            ObjectCollection = New GraphicObjectCollection(DesignSurface, Me)
            Height = 150
            Width = 150
            ' Default placement is 150 by 150 pixels at (10,10).
            SetPosition(New Point(10, 10))
        End Sub

        <System.ComponentModel.Category("Position"), _
        System.ComponentModel.Browsable(True), _
        System.ComponentModel.ReadOnly(False), _
        System.ComponentModel.Bindable(False), _
        System.ComponentModel.DefaultValue("True"), _
        System.ComponentModel.DesignOnly(False), _
        System.ComponentModel.DisplayName("Position Left"), _
        System.ComponentModel.Description("Locate object from the left.")> _
        Public Overrides Property PositionLeft() As Single
            Get
                ' m_XinContainer holds the left edge relative to the enclosing container in
                ' pixels; the getter turns it into standard units, e.g. 96 pixels reads back as 1.
                Return DesignSurface.Surface.GetScaleFromPixel_H(m_XinContainer)
            End Get
            Set(ByVal Value As Single)
                ' The value arrives in standard units and is stored as container-relative pixels,
                ' while X gets the absolute pixel position: Value 1 with TranslateOutContainer.X
                ' 20 gives m_XinContainer 96 and X 116.
                m_XinContainer = DesignSurface.Surface.GetScaleToPixel_H(Value)
                Value = DesignSurface.Surface.GetScaleToPixel_H(Value)
                X = Value + TranslateOutContainer.X
                If Not IsNothing(ObjectCollection) Then
                    Dim obj As GraphicObject
                    ' Once the container has moved, each child recomputes its placement from its
                    ' own TranslateOutContainer offset so it travels with the container.
                    For Each obj In ObjectCollection
                        obj.SetSizeFromContainerMove(obj.TranslateOutContainer)
                    Next
                End If
            End Set
        End Property

        <System.ComponentModel.Category("Position"), _
        System.ComponentModel.Browsable(True), _
        System.ComponentModel.ReadOnly(False), _
        System.ComponentModel.Bindable(False), _
        System.ComponentModel.DefaultValue("True"), _
        System.ComponentModel.DesignOnly(False), _
        System.ComponentModel.DisplayName("Position Top"), _
        System.ComponentModel.Description("Locate object from the top.")> _
        Public Overrides Property PositionTop() As Single
            Get
                ' Reads the container-relative top, converted from pixels to standard units.
                Return DesignSurface.Surface.GetScaleFromPixel_V(m_YinContainer)
            End Get
            Set(ByVal Value As Single)
                m_YinContainer = Value
                Value = DesignSurface.Surface.GetScaleToPixel_V(Value)
                ' As with X in PositionLeft, Y is the pixel value shifted by the enclosing
                ' container's vertical offset.
                Y = Value + TranslateOutContainer.Y
                If Not IsNothing(ObjectCollection) Then
                    Dim obj As GraphicObject
                    For Each obj In ObjectCollection
                        obj.SetSizeFromContainerMove(obj.TranslateOutContainer)
                    Next
                End If
            End Set
        End Property

        Public Overrides Function Clone() As Object
            'item is doen by hand

            Dim newobj As BaseContainer

            ' MemberwiseClone copies the reference to the same collection, so without the next
            ' steps the copy would share its children with the original.
            newobj = MyBase.MemberwiseClone()

            If Not IsNothing(ObjectCollection) Then
                ' The copy gets a fresh collection owned by itself, filled with each child's own
                ' Clone re-parented to the copy.
                newobj.ObjectCollection = New GraphicObjectCollection(DesignSurface, newobj)
                Dim obj As GraphicObject
                For Each obj In ObjectCollection
                    Dim objClone As GraphicObject
                    objClone = obj.Clone
                    objClone.ContainerObject = newobj
                    newobj.ObjectCollection.Add(objClone)
                Next
            End If
            ' A new Id keeps the copy distinct from the original.
            newobj.Id = newobj.CreateNewId

            Return newobj

        End Function

        ''' <summary>
        ''' Backing store for ObjectCollection; it may be Nothing, and every member here that walks
        ''' it checks for that first.
        ''' </summary>
        Protected m_ObjectsCollection As GraphicObjectCollection


        <System.ComponentModel.Category("Items"), _
        System.ComponentModel.Browsable(False), _
        System.ComponentModel.ReadOnly(False), _
        System.ComponentModel.Bindable(False), _
        System.ComponentModel.DefaultValue("True"), _
        System.ComponentModel.DesignOnly(False), _
        System.ComponentModel.Description("Sub item collection")> _
        Public Property ObjectCollection() As GraphicObjectCollection
            Get
                Return m_ObjectsCollection
            End Get
            Set(ByVal Value As GraphicObjectCollection)
                m_ObjectsCollection = Value
            End Set
        End Property

        ''' <summary>
        ''' Overridable hook with no behaviour at this level.
        ''' </summary>
        Public Overridable Sub ChildItemMoved(ByVal obj As GraphicObject)

        End Sub

        Public Overrides Function SetFieldValue(ByVal Name As String, ByVal Value As Object) As Boolean
            ' Empty strings and Nothing are rejected with False before any child is touched.
            If TypeOf (Value) Is String Then
                If String.IsNullOrEmpty(Value) Then Return False
            ElseIf TypeOf (Value) Is Image Then
                If Value Is Nothing Then Return False
            End If
            If Value Is Nothing Then Return False
            Dim b As Boolean = False
            If Not IsNothing(ObjectCollection) Then
                Dim fld As GraphicObject
                ' Every child whose FieldName equals Name receives the value, so duplicate names
                ' are all updated; the result is True if at least one matched.
                For Each fld In ObjectCollection
                    If fld.FieldName = Name Then
                        fld.FieldValue = Value
                        b = True
                    End If
                Next
            End If
            Return b
        End Function


        Public Overrides Sub SetPosition(ByVal Value As Point)
            ' Unlike the Position properties, the point is taken as absolute pixels with no
            ' container offset; children are then re-placed as in PositionLeft.
            X = Value.X : Y = Value.Y
            If Not IsNothing(ObjectCollection) Then
                Dim obj As GraphicObject
                For Each obj In ObjectCollection
                    obj.SetSizeFromContainerMove(obj.TranslateOutContainer)
                Next
            End If

        End Sub

        Public Overrides Function HitTest(ByVal pt As Point) As GraphicObject
            'Returns the child object at the specified point. The point is expected to be in LOGICAL coordinates
            If Not IsNothing(ObjectCollection) Then
                Dim newObj As GraphicObject
                ' Only children are hit by a point; when none is found the method returns Nothing,
                ' never the container itself.
                newObj = ObjectCollection.FindObjectAtPoint(pt)
                If Not IsNothing(newObj) Then Return newObj
            End If
            Dim Path As New GraphicsPath
            Dim MyMatrix As New Matrix
            Path.AddRectangle(GetBounds)
            Path.Transform(MyMatrix)
            Try
                'Check the outer path first
                If Path.IsVisible(pt) Then
                End If
            Catch ex As Exception

            End Try
            Path.Dispose()
            MyMatrix.Dispose()
            Return Nothing

        End Function

        Public Overrides Function HitTest(ByVal rect As Rectangle) As GraphicObject
            Dim Path As New GraphicsPath
            Dim MyMatrix As New Matrix
            Dim tmpRect As Rectangle

            ' The identity matrix leaves the path unchanged, so tmpRect is just GetBounds rounded.
            Path.AddRectangle(GetBounds)
            Path.Transform(MyMatrix)
            tmpRect = Rectangle.Round(Path.GetBounds)
            Path.Dispose()
            MyMatrix.Dispose()

            ' The container is returned only when it lies wholly inside rect: bounds
            ' (10,10,150,150) inside (0,0,200,200) return Me, but inside (0,0,100,100) return
            ' Nothing.
            If rect.Contains(tmpRect) = True Then
                Return Me
            Else
                Return Nothing
            End If

        End Function

        Public Overrides Sub Draw(g As System.Drawing.Graphics)

        End Sub

        Public Overrides Sub FromXMLNode(xmlNode As System.Xml.XmlNode, xU As CYRINO.GraphicObjects.Utility.FromXMLUtility)
            'base item keeps track off the rectangle

        End Sub

        Public Overrides Function ToXMLNode(xmlDocument As System.Xml.XmlDocument, xU As CYRINO.GraphicObjects.Utility.ToXMLUtility, Mode As Enums.XMLSaveModes) As System.Xml.XmlNode
            Return Nothing
        End Function

    End Class
End Namespace
