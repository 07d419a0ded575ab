' An abstract base for box-shaped drawing objects. Position and size are stored in pixels but
' shown in the property grid in the design surface's scale units, using the surface's
' GetScaleFromPixel and GetScaleToPixel conversions for each axis. An optional caption rectangle
' follows the object: LocationChanged places it at the fixed offset m_CaptionAttach from X and Y,
' and it also tells the owning container when a selected child moves. The class also builds eight
' resize grips, draws the selection and hover outlines through DrawingHelper, and includes the
' caption in point hit tests.
Imports System.ComponentModel

Namespace GraphicObjects
    <Serializable()> Public MustInherit Class BaseRectangle
        Inherits GraphicObject
        ''' <summary>
        ''' Offset of the caption from the object's top-left corner. It is applied on every location
        ''' change.
        ''' </summary>
        Protected m_CaptionAttach As Point
        Protected m_CaptionRectangle As Rectangle
        Protected Sub New()
            MyBase.New()
        End Sub

        <CategoryAttribute("Position"),
BrowsableAttribute(True),
DefaultValueAttribute("True"),
ReadOnlyAttribute(False),
BindableAttribute(False),
       DesignOnly(False),
       DescriptionAttribute("Item height"),
      DisplayName("Size Height")>
        Public Overridable Property SizeHeight() As Single
            Get
                ' Height is held in pixels, and this property converts it to and from the
                ' surface's vertical scale units. Reading it after writing it therefore returns
                ' the value only as far as the conversion round-trips.
                Return DesignSurface.Surface.GetScaleFromPixel_V(Height)
            End Get
            Set(ByVal value As Single)
                Height = DesignSurface.Surface.GetScaleToPixel_V(value)
            End Set
        End Property
        <CategoryAttribute("Position"),
            BrowsableAttribute(True),
           DefaultValueAttribute("True"),
           ReadOnlyAttribute(False),
           BindableAttribute(False),
           DesignOnly(False),
           DescriptionAttribute("Item width"),
          DisplayName("Size Width")>
        Public Overridable Property SizeWidth() As Single
            Get
                ' Same conversion as SizeHeight, but along the horizontal axis.
                Return DesignSurface.Surface.GetScaleFromPixel_H(Width)
            End Get
            Set(ByVal value As Single)
                Width = DesignSurface.Surface.GetScaleToPixel_H(value)
            End Set
        End Property
        <CategoryAttribute("Position"),
        BrowsableAttribute(False),
        DefaultValueAttribute("True"),
        ReadOnlyAttribute(False),
        BindableAttribute(False),
        DesignOnly(False),
        DescriptionAttribute("Locate object from the left.")>
        Public Overridable ReadOnly Property Bounds() As Rectangle
            Get
                ' Built from the m_X and m_Y fields, in absolute pixels.
                Return New Rectangle(m_X, m_Y, Me.Width, Me.Height)
            End Get
        End Property
        <CategoryAttribute("Position"),
            BrowsableAttribute(True),
           DefaultValueAttribute("True"),
           ReadOnlyAttribute(False),
           BindableAttribute(False),
           DesignOnly(False),
        DisplayName("Position Left"),
           DescriptionAttribute("Locate object from the left.")>
        Public Overridable Property PositionLeft() As Single
            Get
                ' Reports the position relative to the container, not the absolute X, in scale
                ' units.
                Return DesignSurface.Surface.GetScaleFromPixel_H(m_XinContainer)
            End Get
            Set(ByVal value As Single)
                m_XinContainer = value
                ' The value is converted to pixels and shifted by the container origin, so X
                ' receives an absolute coordinate. For example, 40 pixels inside a container at X
                ' = 100 sets X to 140.
                value = DesignSurface.Surface.GetScaleToPixel_H(value)
                X = value + TranslateOutContainer.X
            End Set
        End Property
        <CategoryAttribute("Position"),
         BrowsableAttribute(True),
        DefaultValueAttribute("True"),
        ReadOnlyAttribute(False),
        BindableAttribute(False),
        DesignOnly(False),
        DisplayName("Position Top"),
        DescriptionAttribute("Locate object from the top.")>
        Public Overridable Property PositionTop() As Single
            Get
                Return DesignSurface.Surface.GetScaleFromPixel_V(m_YinContainer)
            End Get
            Set(ByVal value As Single)
                m_YinContainer = value
                ' Vertical counterpart of PositionLeft, using the container origin's Y.
                value = DesignSurface.Surface.GetScaleToPixel_V(value)
                Y = value + TranslateOutContainer.Y
            End Set
        End Property
        <CategoryAttribute("Object"),
        BrowsableAttribute(False),
        DefaultValueAttribute("True"),
        ReadOnlyAttribute(False),
        BindableAttribute(False),
        DesignOnly(False),
       DescriptionAttribute("")>
        Public Overridable Property AutoSize() As Boolean
            Get
                Return m_AutoSize
            End Get
            Set(ByVal value As Boolean)
                ' Assigns only when the value actually changes.
                If value <> m_AutoSize Then
                    m_AutoSize = value
                End If
            End Set
        End Property
        <CategoryAttribute("Object"),
     BrowsableAttribute(False),
    DefaultValueAttribute("True"),
    ReadOnlyAttribute(False),
    BindableAttribute(False),
    DesignOnly(False),
   DescriptionAttribute("")>
        Public Property CaptionRectangle() As Rectangle
            Get
                Return m_CaptionRectangle
            End Get
            Set(ByVal value As Rectangle)
                m_CaptionRectangle = value
            End Set
        End Property
        Public Overridable Function CaptionHitTest(ByVal pt As Point, ByVal Zoom As Single) As Boolean
            Dim _Matrix As New System.Drawing.Drawing2D.Matrix
            Dim Path As New System.Drawing.Drawing2D.GraphicsPath
            Path.AddRectangle(m_CaptionRectangle)
            Path.Transform(_Matrix)
            If Path.IsVisible(pt) Then
                Return True
            Else
                Return False
            End If
        End Function
        Public Overrides Sub CreateGripperSet()
            ' Clearing first keeps the grips from doubling up. The eight grips cover the four
            ' edges and the four corners.
            GripperItems.Clear()
            GripperItems.Add(New GripperItem(Me, Enums.GripTypes.Size_N))
            GripperItems.Add(New GripperItem(Me, Enums.GripTypes.Size_S))
            GripperItems.Add(New GripperItem(Me, Enums.GripTypes.Size_E))
            GripperItems.Add(New GripperItem(Me, Enums.GripTypes.Size_W))
            GripperItems.Add(New GripperItem(Me, Enums.GripTypes.Size_NW))
            GripperItems.Add(New GripperItem(Me, Enums.GripTypes.Size_NE))
            GripperItems.Add(New GripperItem(Me, Enums.GripTypes.Size_SE))
            GripperItems.Add(New GripperItem(Me, Enums.GripTypes.Size_SW))
        End Sub
        Public Overrides Sub DrawSelection(ByVal g As Graphics, ByVal Focused As Boolean, ByVal Scale As Single)
            ' DrawSelection and DrawHover call the same helper with the same bounds and width.
            ' They differ only in the final flag.
            DesignSurface.DrawingHelper.DrawSelectionRectangle(g, GetBounds, Me, Scale, 2, False)
        End Sub

        Public Overrides Sub DrawHover(ByVal g As Graphics, ByVal Scale As Single)
            ' Any exception while drawing the hover outline is swallowed, so a failed hover paint
            ' does not interrupt painting.
            Try
                DesignSurface.DrawingHelper.DrawSelectionRectangle(g, GetBounds, Me, Scale, 2, True)
            Catch ex As Exception
            End Try
        End Sub
        Public Overrides Sub LocationChanged()
            ' The caption moves with the object. For example, an attach offset of (0,-20) on an
            ' object at (100,50) puts the caption at (100,30).
            m_CaptionRectangle.X = m_CaptionAttach.X + X
            m_CaptionRectangle.Y = m_CaptionAttach.Y + Y
            ' Only a selected object that has a container reports the move. The cast requires that
            ' container to be a BaseContainer.
            If Me.IsSelected Then
                If Not Me.m_Container Is Nothing Then
                    CType(Me.m_Container, BaseContainer).ChildItemMoved(Me)
                End If
            End If
        End Sub

        Public Overrides Function HitTest(pt As Point) As GraphicObject
            Using _path As New System.Drawing.Drawing2D.GraphicsPath, _matrix As New System.Drawing.Drawing2D.Matrix

                ' The body comes from X, Y, Width and Height, and the caption rectangle is added
                ' to the same path, so the caption area also counts toward the hit.
                _path.AddRectangle(New Rectangle(X, Y, Width, Height))
                _path.AddRectangle(m_CaptionRectangle)

                _path.Transform(_matrix)
                If _path.IsVisible(pt) Then
                    Return Me
                End If
            End Using

            Return Nothing
        End Function

    End Class


End Namespace
