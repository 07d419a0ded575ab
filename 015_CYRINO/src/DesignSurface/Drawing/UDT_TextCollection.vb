' Holds groups of text lines for the design surface and lays them out, projects them and draws
' them with GDI+. Each group is a type_TextCollection whose s_Text, Points3D and Points2D arrays
' are indexed by line. Groups are added in one of two ways: point by point, with
' CreateNewTextCollection followed by AddText, or as one block with AddPlainText, which wraps the
' string into the group's Bounds through CreateCharacterWrapWidth and SetTextLocation.
' SetViewSystem3D projects 3D points into logical coordinates, UpdateViewSystem3D maps them to the
' viewport and marks which fall inside a clipping region, and Draw then renders the visible
' groups. The counters ml_NumberCollections and ml_CurrentCollection, the shared StringFormat and
' the bIsWidthReversed flag are state that these methods read and change in turn.
Imports System.Drawing.Drawing2D
Imports CYRINO.GraphicObjects

Namespace DesignSurface.Drawing
<Serializable()> Partial Public Class UDT_TextCollection
    Inherits UDT_BaseCollection
    Implements System.ICloneable

    ''' <summary>
    ''' One group of text lines sharing font, color, alignment, rotation and layer. A plain-text
    ''' block keeps a single 3D point for all its wrapped lines, so Points3D can be shorter than
    ''' s_Text.
    ''' </summary>
    <Serializable()> Public Class type_TextCollection
        Public Visible As Boolean
        Public isCropped As Boolean
        Public LayerID As Integer
        Public EntityID As Integer
        Public EntityType As DrawData.EntityTypes
        Public LayerType As DrawData.LayerTypes
        Public TextColor As Color
        Public TextFont As Font
        Public TextAlign As Enums.TextAlignments
        Public TextvAlign As Enums.VerticalAlignments
        Public TextRotation As Single
        Public is3DText As Boolean

        ''' <summary>
        ''' Pixel offsets added to every line's 2D position when unrotated text is drawn. AddText
        ''' overwrites them on each call, so the last call sets them for the whole group.
        ''' </summary>
        Public l_2DOffsetX As Integer
        Public l_2DOffsetY As Integer
        ''' <summary>
        ''' l_CurrentText is the line slot being filled while wrapping. l_NumberTexts is the line
        ''' count that ItemCount, the extent methods and rotated drawing walk.
        ''' </summary>
        Public l_CurrentText As Integer
        Public l_NumberTexts As Integer
        ''' <summary>
        ''' Layout rectangle for wrapped text. Its width, or its height for near-vertical rotation,
        ''' is the wrap width, and its corner is the origin of the first line.
        ''' </summary>
        Public Bounds As Rectangle

        Public s_Text() As String
        Public Points3D() As Common.type_3D
        Public Points2D() As Common.POINTAPI
        Public DrawingPoints() As PointF

        ''' <summary>
        ''' Copies the data into fresh arrays sized by s_Text, so every line is copied, also the
        ''' wrapped lines of plain text, which has a single 3D point. TextFont is shared by
        ''' reference, and isCropped is reset to False.
        ''' </summary>
        Public Function Clone() As type_TextCollection
            Dim X1, X2 As Integer
            Clone = New type_TextCollection

            Clone.Visible = Visible
            Clone.isCropped = False
            Clone.LayerID = LayerID
            Clone.EntityID = EntityID
            Clone.EntityType = EntityType
            Clone.LayerType = Me.LayerType
            Clone.TextColor = TextColor
            Clone.TextFont = TextFont
            Clone.TextAlign = TextAlign
            Clone.TextvAlign = TextvAlign
            Clone.TextRotation = TextRotation
            Clone.is3DText = is3DText
            Clone.l_2DOffsetX = l_2DOffsetX
            Clone.l_2DOffsetY = l_2DOffsetY
            Clone.l_CurrentText = l_CurrentText
            Clone.l_NumberTexts = l_NumberTexts

            Clone.Bounds = Bounds

            X1 = s_Text.Length
            ReDim Clone.Points3D(Points3D.Length - 1)
            ReDim Clone.Points2D(X1 - 1)
            ReDim Clone.DrawingPoints(X1 - 1)
            ReDim Clone.s_Text(X1 - 1)
            For X2 = 0 To X1 - 1
                If X2 < Points3D.Length Then Clone.Points3D(X2) = Common.Assign3D(Points3D(X2).X, Points3D(X2).Y, Points3D(X2).Z)
                ' Points2D is copied by X and Y, so each line keeps its place; isVisible starts
                ' True again. DrawingPoints is sized but left empty.
                Clone.Points2D(X2) = New Common.POINTAPI(Points2D(X2).X, Points2D(X2).Y)
                Clone.s_Text(X2) = s_Text(X2)
            Next X2
        End Function
    End Class

    ''' <summary>
    ''' Groups in insertion order. Each add grows the array by one slot at the old count before the
    ''' count is raised, so its length tracks ml_NumberCollections.
    ''' </summary>
    Protected mudt_Collection() As type_TextCollection
    ''' <summary>
    ''' Shared by every measurement and draw call, and not serialized. DrawTexts changes its
    ''' alignment to match each group it draws.
    ''' </summary>
    <NonSerialized()> Private frm As New StringFormat
    ''' <summary>
    ''' Set by CreateCharacterWrapWidth when the rotation is near vertical. SetTextLocation and the
    ''' vertical alignment step of the same wrap read it, so they depend on the most recent wrap.
    ''' </summary>
    Private bIsWidthReversed As Boolean = False

    Public Sub New()
        frm.Alignment = StringAlignment.Near
        frm.LineAlignment = StringAlignment.Near

    End Sub

    Private Function GetStringFromBytes(ByVal br As IO.BinaryReader) As String
        Dim l_Count As Integer = br.ReadInt32
        Dim l_UpperBound As Integer = (l_Count / 2) - 1
        Dim x As Integer
        Dim c As Char
        Dim str As String = ""
        For x = 0 To l_UpperBound
            c = ChrW(br.ReadByte + br.ReadByte)
            str &= c
        Next x
        Return str
    End Function

    ''' <summary>
    ''' Adds one group holding a block of text laid out in rect and makes it the current group; an
    ''' empty string adds nothing. With a Graphics the text is wrapped into lines. Without one it is
    ''' stored as a single unwrapped line and l_NumberTexts stays 0, so ItemCount and the extent
    ''' methods skip it, while unrotated drawing, which walks Points2D, still draws it.
    ''' </summary>
    Public Sub AddPlainText(ByRef TextString As String, rect As Rectangle, ByVal TextFont As Font, ByVal TextColor As Color, ByVal TextAlign As Enums.TextAlignments, ByVal TextvAlign As Enums.VerticalAlignments, ByVal Rotation As Single, ByVal Layer As Integer, g As Graphics)
        Dim X As Integer
        Dim vt As type_TextCollection

        If TextString.Length = 0 Then
            Exit Sub
        End If

        ' Example: with 2 groups the array is redimensioned to upper bound 2, the count becomes 3
        ' and the new group lands at index 2.
        ReDim Preserve mudt_Collection(ml_NumberCollections)
        ml_NumberCollections += 1
        ml_CurrentCollection = ml_NumberCollections - 1

        vt = New type_TextCollection

        With vt
            '
            '   default text properties
            '
            .l_NumberTexts = 0
            .l_CurrentText = 0

            '
            ' Initialize Text arrays
            ReDim .Points3D(0)
            ' Only one 2D slot is made here; CreateCharacterWrapWidth grows Points2D and s_Text
            ' line by line from it.
            ReDim .Points2D(0)
            .Points2D(0) = New Common.POINTAPI
            ReDim .s_Text(0)

            '
            '   Set text properties
            '
            .TextFont = TextFont
            .TextColor = TextColor
            .TextAlign = TextAlign
            .TextvAlign = TextvAlign
            .LayerID = Layer
            .TextRotation = Rotation
            .Visible = True
            .isCropped = False
            .Bounds = rect
            ' The group must be stored before wrapping, because CreateCharacterWrapWidth looks it
            ' up by index.
            mudt_Collection(ml_CurrentCollection) = vt
            If IsNothing(g) = False Then
                CreateCharacterWrapWidth(TextString, g, ml_CurrentCollection)
            Else
                .s_Text(0) = TextString
            End If
        End With
    End Sub

    ''' <summary>
    ''' Adds an empty group with NumberToAdd fixed slots for point-anchored texts and makes it
    ''' current. AddText writes into these slots without growing the arrays, so its pointIndex must
    ''' stay below NumberToAdd.
    ''' </summary>
    Public Sub CreateNewTextCollection(ByVal NumberToAdd As Integer, ByVal TextFont As Font, ByVal TextColor As Color, ByVal TextAlign As Enums.TextAlignments, ByVal TextvAlign As Enums.VerticalAlignments, ByVal Rotation As Single, ByVal Layer As Integer, ByVal EntityID As Integer, ByVal EntityType As DrawData.EntityTypes, ByVal Is3DTextByEntity As Boolean, Optional ByVal LayerType As DrawData.LayerTypes = DrawData.LayerTypes.IllBackGround)
        Dim x As type_TextCollection

        ReDim Preserve mudt_Collection(ml_NumberCollections)

        x = New type_TextCollection

        '   Set drawing properties
        x.Visible = True
        x.isCropped = False
        x.LayerID = Layer
        x.EntityID = EntityID
        x.EntityType = EntityType
        x.LayerType = LayerType
        x.TextFont = TextFont
        x.TextColor = TextColor
        x.TextAlign = TextAlign
        x.TextvAlign = TextvAlign
        x.TextRotation = Rotation
        x.is3DText = Is3DTextByEntity
        '
        '   default text properties
        '
        x.l_NumberTexts = 0
        x.l_CurrentText = 0

        '
        ' Initialize Text arrays
        ReDim x.Points3D(NumberToAdd - 1)
        ReDim x.Points2D(NumberToAdd - 1)
        ReDim x.s_Text(NumberToAdd - 1)

        '   Initialize cropping rectangle
        x.Bounds = New Rectangle(0, 0, 50, 50)

        ' The count is raised only after the array slot exists, so the new group's index equals
        ' the old count.
        ml_NumberCollections += 1
        ml_CurrentCollection = ml_NumberCollections - 1
        mudt_Collection(ml_CurrentCollection) = x

    End Sub

    ''' <summary>
    ''' Stores one text at slot pointIndex of the current group, together with its 3D point and a 2D
    ''' point copied from that point's X and Y until SetViewSystem3D projects it. Both counters rise
    ''' by one per call whatever the index. Returns the index of the group it wrote to.
    ''' </summary>
    Public Function AddText(ByVal pointIndex As Integer, ByRef TextString As String, ByVal pt As Common.type_3D, ByVal OffSetX As Integer, ByVal OffSetY As Integer, Optional ByVal TextAlign As Enums.TextAlignments = Enums.TextAlignments.Right, Optional ByVal TextvAlign As Enums.VerticalAlignments = Enums.VerticalAlignments.Far) As Integer
        With mudt_Collection(ml_CurrentCollection)
            .l_NumberTexts = .l_NumberTexts + 1
            .l_CurrentText = .l_CurrentText + 1

            .l_2DOffsetX = OffSetX
            .l_2DOffsetY = OffSetY

            .Points3D(pointIndex) = pt
            .Points2D(pointIndex) = New Common.POINTAPI(pt.X, pt.Y)
            .s_Text(pointIndex) = TextString
        End With

        Return ml_CurrentCollection
    End Function

    ''' <summary>
    ''' Returns the stored object itself, so changes the caller makes change the group held here.
    ''' </summary>
    Public Function TextCollection(ByVal xl_indexCollection As Integer) As type_TextCollection
        TextCollection = mudt_Collection(xl_indexCollection)
    End Function

    Public ReadOnly Property NumberTextCollections() As Integer
        Get
            NumberTextCollections = ml_NumberCollections
        End Get
    End Property

    ''' <summary>
    ''' Draws each group that is visible and not cropped and, when layer filtering is on, sits on a
    ''' visible layer. Drawing uses scale 1 and no extra offset.
    ''' </summary>
    Public Overrides Sub Draw(ByVal g As System.Drawing.Graphics, ByVal isCropped As Boolean, ByVal cropRect As Rectangle, ByVal EnableDrawingLayers As Boolean, ByVal Layers As VSLLayers)
        ' Starts True so that every group passes the layer test when filtering is off. With
        ' filtering on, the flag is recomputed for each group.
        Dim b_DrawItem As Boolean = True

        For x As Integer = 0 To ml_NumberCollections - 1
            With mudt_Collection(x)
                If EnableDrawingLayers = True Then
                    b_DrawItem = Layers.IsLayerVisible(.LayerType)
                End If
                If .Visible = True And b_DrawItem = True And .isCropped = False Then
                    DrawTexts(g, mudt_Collection(x), 1, 0, 0, .TextFont)
                End If

            End With
        Next x

    End Sub

    ''' <summary>
    ''' Applies the same filter as the other Draw, but passes scale and the x, y offset on to
    ''' DrawTexts.
    ''' </summary>
    Public Overloads Sub Draw(ByVal g As System.Drawing.Graphics, ByVal scale As Single, ByVal x As Integer, ByVal y As Integer, ByVal EnableDrawingLayers As Boolean, ByVal Layers As VSLLayers)
        Dim l_index As Integer
        Dim udt_Temp As type_TextCollection
        Dim b_DrawItem As Boolean = True
        Dim udt As type_TextCollection

        For l_index = 0 To ml_NumberCollections - 1
            udt_Temp = mudt_Collection(l_index)
            With udt_Temp
                If EnableDrawingLayers = True Then
                    b_DrawItem = Layers.IsLayerVisible(.LayerType)
                End If
                If .Visible = True And b_DrawItem = True And .isCropped = False Then
                    DrawTexts(g, mudt_Collection(l_index), scale, x, y, .TextFont)
                End If
            End With
        Next

    End Sub

    ''' <summary>
    ''' Draws one group. Unrotated text is drawn line by line at each visible 2D point plus the
    ''' group offsets. Rotated text is drawn inside a graphics container, with each line placed in
    ''' rotated space from Bounds and its stored point.
    ''' </summary>
    Private Sub DrawTexts(ByVal g As Graphics, ByRef xudt_TextCollection As type_TextCollection, ByVal scale As Single, ByVal x As Integer, ByVal y As Integer, ByVal myFont As Font)
        Dim c_Text As String

        With xudt_TextCollection

            If frm.LineAlignment <> .TextvAlign Then
                frm.Alignment = .TextAlign
            End If
            If frm.LineAlignment <> .TextvAlign Then
                frm.LineAlignment = .TextvAlign
            End If
            ' The brush is shared across groups, and its color is changed only when this group's
            ' color differs.
            If myBrush.Color <> .TextColor Then
                myBrush.Color = .TextColor
            End If

            If .TextRotation = 0 Then
                For index As Integer = 0 To .Points2D.Length - 1
                    If .Points2D(index).isVisible = True Then
                        ' CalcNumber entities are nudged 2 pixels right and 2 pixels down from
                        ' their anchor.
                        If .EntityType = DrawData.EntityTypes.CalcNumber Then
                            g.DrawString(.s_Text(index), myFont, myBrush, .Points2D(index).X + .l_2DOffsetX + 2, .Points2D(index).Y + .l_2DOffsetY + 2)
                        Else
                            g.DrawString(.s_Text(index), myFont, myBrush, .Points2D(index).X + .l_2DOffsetX, .Points2D(index).Y + .l_2DOffsetY)
                        End If
                    End If
                Next

            Else
                ' Save the graphics state.
                Dim graphics_state As GraphicsContainer
                Dim gstate As System.Drawing.Drawing2D.Matrix
                ' BeginContainer saves the graphics state and EndContainer below restores it, so
                ' the rotation does not carry into later drawing.
                graphics_state = g.BeginContainer
                gstate = g.Transform
                ' Resetting first makes the rotation act on an identity transform about the
                ' origin, so any transform already on g is not applied to rotated text.
                g.ResetTransform()

                g.RotateTransform(.TextRotation, MatrixOrder.Append)
                '   determine offset of text block coords vs text's rotated coords
                Dim Pt As Point
                ' Rotated text walks l_NumberTexts lines rather than Points2D.Length.
                For l_index As Integer = 0 To .l_NumberTexts - 1
                    '   determine offset of text block bounds vs rotated text's location
                    c_Text = .s_Text(l_index)
                    ' Maps the line's unrotated layout point into rotated space. Example for 90
                    ' degrees: Bounds (10, 20, 100, 40) and point (30, 60) give (10 - (60 - 40),
                    ' 30 - 100) = (-10, -70).
                    If .TextRotation = 90 Then
                        Pt = New Point(.Bounds.X - (.Points2D(l_index).Y - .Bounds.Height), .Points2D(l_index).X - .Bounds.Width)
                    ElseIf .TextRotation = 270 Then
                        Pt = New Point(.Bounds.X - ((.Points2D(l_index).Y + .Bounds.Height) - .Bounds.Height), .Points2D(l_index).X)
                    Else
                        Pt = New Point(.Bounds.X - ((.Points2D(l_index).Y + .Bounds.Height) - .Bounds.Height), .Points2D(l_index).X)
                    End If

                    g.DrawString(c_Text, .TextFont, myBrush, Pt)

                Next
                ' Restore the graphics state.
                g.ResetTransform()
                g.EndContainer(graphics_state)
            End If

        End With

    End Sub


    ''' <summary>
    ''' Returns the height the text would take when wrapped to BoundsWidth, which is the font height
    ''' times the line count. It runs the same character-by-character wrap as
    ''' CreateCharacterWrapWidth but only counts lines in a local buffer and stores nothing.
    ''' Example: text that breaks twice has three lines, so a font height of 16 gives 48.
    ''' </summary>
    Public Function GetTextHeight(ByVal xs_Text As String, ByVal g As Graphics, ByVal TextFont As Font, ByVal BoundsWidth As Single, ByVal BoundsHeight As Single) As Single
        Dim l_LineCount As Integer
        Dim l_LastSpaceIndex As Long
        Dim s_letter As String
        Dim s_Part As String = ""
        Dim size As SizeF
        Dim b_IsReturn As Boolean

        ' Clears the flag that CreateCharacterWrapWidth sets, so SetTextLocation treats text as
        ' unrotated until the next wrap.
        Me.bIsWidthReversed = False
        ' Counting starts at one line, and each break adds one.
        l_LineCount += 1
        Dim returnCount As Integer = 0

        ' Stops when only whitespace remains, so trailing spaces or line breaks add no line.
        Do Until xs_Text.Trim.Length = 0

            ' Only the first character is tested, so a CR or an LF on its own marks a break.
            b_IsReturn = Left(xs_Text, 1) = vbCr Or Left(xs_Text, 1) = vbCrLf Or Left(xs_Text, 1) = vbLf
            If b_IsReturn Then
                returnCount += 1
                ' Only the carriage return of a first CR LF pair is taken here; the break itself
                ' is taken below.
                If returnCount = 1 AndAlso xs_Text.StartsWith(vbCrLf) Then
                    xs_Text = xs_Text.Remove(0, 1)
                End If
            End If
            If b_IsReturn Then
                ' A break is forced by faking a full-width measurement.
                size = New SizeF(BoundsWidth, 1.0)
            Else
                s_Part = s_Part & Left(xs_Text, 1)
                ' The line is remeasured with each added character, so the break lands at the
                ' first character that makes it reach BoundsWidth.
                size = g.MeasureString(s_Part, TextFont, New Point(0, 0), frm)
            End If

            If size.Width >= BoundsWidth Then
                If b_IsReturn Then
                    ' Drops the break character and turns the remaining CR LF pairs into single
                    ' LFs, so each later break is one character.
                    xs_Text = xs_Text.Substring(1, xs_Text.Length - 1)
                    xs_Text = xs_Text.Replace(vbCrLf, vbLf)
                    xs_Text = xs_Text.Replace(vbCrLf, "")

                Else
                    l_LastSpaceIndex = 0
                    ' Walks back from the end of the line for the last space, hyphen or CR; the
                    ' line is cut after it.
                    For Z As Integer = s_Part.Length To 1 Step -1
                        s_letter = Mid(s_Part, Z, 1)
                        If s_letter = " " Or s_letter = "-" Or s_letter = vbCr Then
                            l_LastSpaceIndex = Z
                            Exit For
                        End If
                        ' A character wider than the bounds on its own can never fit. Wrapping
                        ' therefore stops here, and the rest of the text is not counted.
                        If BoundsWidth < g.MeasureString(s_letter, TextFont, New Point(0, 0), frm).Width Then
                            l_LastSpaceIndex = Z
                            Exit Do
                        End If

                    Next Z

                    If l_LastSpaceIndex > 0 Then

                        If l_LastSpaceIndex < Len(s_Part) Then
                            ' The overflowing character was added to s_Part but not yet removed
                            ' from xs_Text, so it is left out of the moved tail. Example: s_Part
                            ' "ab cde" with the space at 3 moves "cd" back, giving "cde..." for
                            ' the next line and keeping "ab " as this one.
                            xs_Text = Mid(s_Part, l_LastSpaceIndex + 1, Len(s_Part) - l_LastSpaceIndex - 1) & xs_Text

                        End If
                        s_Part = Left(s_Part, l_LastSpaceIndex)
                    Else
                        ' With no break point, the overflowing character, still at the head of
                        ' xs_Text, starts the next line.
                        s_Part = Left(s_Part, Len(s_Part) - 1)
                    End If
                    ' Leading spaces of the next line are dropped.
                    xs_Text = xs_Text.Trim
                End If
                s_Part = ""
                l_LineCount += 1
            Else
                ' The character fit, so it is consumed from the input.
                xs_Text = Microsoft.VisualBasic.Right(xs_Text, xs_Text.Length - 1)
            End If
        Loop

        Return TextFont.Height * l_LineCount
    End Function


    ''' <summary>
    ''' Wraps xs_Text into lines that fit the wrap width of the group's Bounds and appends them to
    ''' its s_Text and Points2D. It then places each line by its alignment and shifts all lines for
    ''' vertical alignment. The group is a class instance, so udt and
    ''' mudt_Collection(CollectionIndex) are the same object.
    ''' </summary>
    Public Function CreateCharacterWrapWidth(ByVal xs_Text As String, g As Graphics, ByVal CollectionIndex As Integer) As Boolean
        Dim l_LastSpaceIndex As Long
        Dim s_letter As String
        Dim BoundsWidth, BoundsHeight As Single
        Dim TextStringHeight, NewYOffset, VAlignOffset As Single
        Dim size As SizeF
        Dim N As Integer
        Dim b_IsReturn As Boolean

        If xs_Text.Contains(vbCrLf) Then
            xs_Text = xs_Text.Replace(vbCrLf, Environment.NewLine)
        End If
        Dim udt As type_TextCollection = mudt_Collection(CollectionIndex)

        BoundsWidth = udt.Bounds.Width
        BoundsHeight = udt.Bounds.Height
        Me.bIsWidthReversed = False
        ' Between 45 and 135 or between 225 and 315 degrees, ends excluded, the text runs near
        ' vertical, so the wrap width is the bounds' height. Example: rotation 90 with Bounds 200
        ' by 50 wraps at 50 pixels and lays lines out along 200.
        If udt.TextRotation <> 0 Then
            If (udt.TextRotation > 45 And udt.TextRotation < 135) Or (udt.TextRotation > 225 And udt.TextRotation < 315) Then
                BoundsWidth = udt.Bounds.Height
                BoundsHeight = udt.Bounds.Width
                Me.bIsWidthReversed = True
            End If
        End If
        '   preallocate arrays
        ReDim Preserve udt.s_Text(udt.l_NumberTexts)
        ReDim Preserve udt.Points2D(udt.l_NumberTexts)
        udt.l_NumberTexts += 1
        udt.l_CurrentText = udt.l_NumberTexts - 1

        Dim s_Part As String = ""
        Dim returnCount As Integer = 0
        Do Until xs_Text.Trim.Length = 0

            s_Part = Left(xs_Text, 1)
            ' Break detection works the same way as in GetTextHeight.
            b_IsReturn = s_Part = vbCr Or s_Part = vbCrLf Or s_Part = vbLf

            If b_IsReturn Then
                returnCount += 1
                ' Only the carriage return of a first CR LF pair is taken here; the break itself
                ' is taken below.
                If returnCount = 1 AndAlso xs_Text.StartsWith(vbCrLf) Then
                    xs_Text = xs_Text.Remove(0, 1)
                End If
            End If

            If b_IsReturn Then
                size = New SizeF(BoundsWidth, 1.0)
            Else
                ' The line is built in place in s_Text and remeasured with each character.
                udt.s_Text(udt.l_CurrentText) = udt.s_Text(udt.l_CurrentText) & s_Part
                size = g.MeasureString(udt.s_Text(udt.l_CurrentText), udt.TextFont, New Point(0, 0), frm)
            End If
            ' Either a break character or an overflow closes the current line. The break point
            ' search and the carried tail work as in GetTextHeight.
            If b_IsReturn Or size.Width >= BoundsWidth Then
                If b_IsReturn Then
                    xs_Text = xs_Text.Substring(1, xs_Text.Length - 1)
                    xs_Text = xs_Text.Replace(vbCrLf, vbLf)
                    xs_Text = xs_Text.Replace(vbCrLf, "")

                Else
                    l_LastSpaceIndex = 0
                    For Z As Integer = udt.s_Text(udt.l_CurrentText).Length To 1 Step -1
                        s_letter = Mid(udt.s_Text(udt.l_CurrentText), Z, 1)
                        If s_letter = " " Or s_letter = "-" Or s_letter = vbCr Then
                            l_LastSpaceIndex = Z
                            Exit For
                        End If
                        ' A single character wider than the wrap width ends wrapping. The
                        ' remaining text is dropped, and the partly built line is kept as it is.
                        If BoundsWidth < g.MeasureString(s_letter, udt.TextFont, New Point(0, 0), frm).Width Then
                            l_LastSpaceIndex = Z
                            Exit Do
                        End If

                    Next Z

                    If l_LastSpaceIndex > 0 Then

                        If l_LastSpaceIndex < Len(udt.s_Text(udt.l_CurrentText)) Then
                            xs_Text = Mid(udt.s_Text(udt.l_CurrentText), l_LastSpaceIndex + 1, Len(udt.s_Text(udt.l_CurrentText)) - l_LastSpaceIndex - 1) & xs_Text

                        End If
                        udt.s_Text(udt.l_CurrentText) = Left(udt.s_Text(udt.l_CurrentText), l_LastSpaceIndex)
                    Else
                        udt.s_Text(udt.l_CurrentText) = Left(udt.s_Text(udt.l_CurrentText), Len(udt.s_Text(udt.l_CurrentText)) - 1)
                    End If
                    xs_Text = xs_Text.Trim
                End If
                ' Each closed line opens the next slot in both arrays, which keeps s_Text and
                ' Points2D the same length.
                ReDim Preserve udt.s_Text(udt.l_NumberTexts)
                ReDim Preserve udt.Points2D(udt.l_NumberTexts)
                udt.l_NumberTexts += 1

                udt.l_CurrentText = udt.l_NumberTexts - 1
            Else
                xs_Text = Microsoft.VisualBasic.Right(xs_Text, xs_Text.Length - 1)
            End If

            '
            ' The following logic loops through each character of the text and determines
            ' if that character shall be displayed on the current line or word wrapped
            ' to the next line.
            '
            '
        Loop


        '
        ' The following loop calculates the drawing coordinates for each line of text
        '
        For N = 0 To udt.s_Text.Length - 1
            ' Lines are stacked one font height apart from the top of Bounds along the wrap
            ' direction. Example: a font height of 16 gives offsets 0, 16 and 32 for three lines.
            udt.Points2D(N) = SetTextLocation(g, mudt_Collection(CollectionIndex), N, BoundsWidth, NewYOffset, udt.TextRotation)
            NewYOffset += udt.TextFont.Height
        Next

        ' Shifts every line so the block sits in the middle or at the far side of BoundsHeight.
        ' Example: BoundsHeight 100 and three lines of 16 (48 in all) give 26 for Center and 52
        ' for Far. Near-vertical text is shifted along X instead.
        If udt.TextvAlign <> Enums.VerticalAlignments.Near Then
            TextStringHeight = udt.TextFont.Height * udt.l_NumberTexts
            If udt.TextvAlign = Enums.VerticalAlignments.Center Then
                VAlignOffset = (BoundsHeight - TextStringHeight) / 2
            ElseIf udt.TextvAlign = Enums.VerticalAlignments.Far Then
                VAlignOffset = BoundsHeight - TextStringHeight
            End If
            For N = 0 To udt.l_NumberTexts - 1
                If Me.bIsWidthReversed = False Then
                    udt.Points2D(N).Y += VAlignOffset
                Else
                    udt.Points2D(N).X += VAlignOffset
                End If
            Next
        End If
    End Function

    ''' <summary>
    ''' Computes the drawing point of one wrapped line from Bounds, the running offset along the
    ''' wrap direction and TextAlign. LuminaireLabel groups get a newly constructed point with no
    ''' position set.
    ''' </summary>
    Private Function SetTextLocation(g As Graphics, textCol As type_TextCollection, textIndex As Integer, BoundsWidth As Single, LastYLocation As Single, Rotate As Single) As Common.POINTAPI
        Dim Pt As New Common.POINTAPI
        Dim s As String
        Dim width As Single

        If textCol.EntityType = DrawData.EntityTypes.LuminaireLabel Then
            Return Pt
        End If
        s = textCol.s_Text(textIndex)

        If Me.bIsWidthReversed = False Then
            ' Unrotated: Y follows the line offset, and X aligns the measured width within
            ' BoundsWidth. Example: Bounds.X 10, BoundsWidth 100 and a 40-wide line give X 10 for
            ' Left, 70 for Right and 40 for Center.
            Pt.Y = LastYLocation + textCol.Bounds.Y
            width = g.MeasureString(s, textCol.TextFont, New Point(0, 0), frm).Width
            If textCol.TextAlign = Enums.TextAlignments.Left Then
                Pt.X = textCol.Bounds.X
            ElseIf textCol.TextAlign = Enums.TextAlignments.Right Then
                Pt.X = textCol.Bounds.X + (BoundsWidth - width)
            Else
                Pt.X = textCol.Bounds.X + ((BoundsWidth - width) / 2)
            End If
        Else
            '   x & y inverted
            Pt.X = LastYLocation + textCol.Bounds.X
            width = g.MeasureString(s, textCol.TextFont, New Point(0, 0), frm).Width
            If textCol.TextAlign = Enums.TextAlignments.Left Then
                Pt.Y = textCol.Bounds.Y + textCol.Bounds.Height
            ElseIf textCol.TextAlign = Enums.TextAlignments.Right Then
                Pt.Y = textCol.Bounds.Y + (BoundsWidth - (BoundsWidth - width))
            Else
                Pt.Y = textCol.Bounds.Y + (BoundsWidth - ((BoundsWidth - width) / 2))
            End If
        End If

        Return Pt
    End Function

    ''' <summary>
    ''' Projects stored 3D points into logical 2D coordinates, which UpdateViewSystem3D then maps to
    ''' the viewport.
    ''' </summary>
    Public Overrides Sub SetViewSystem3D()
        Dim X1, X2 As Integer

        '   Convert Text coordinates into pixel coordinate system
        If ml_NumberCollections = 0 Then Exit Sub

        With Me
            For X1 = 0 To ml_NumberCollections - 1
                With .mudt_Collection(X1)
                    ' Projects one 3D point a line as far as there are 3D points. Plain text has one,
                    ' so its wrapped lines keep the places CreateCharacterWrapWidth gave them.
                    For X2 = 0 To Math.Min(.l_NumberTexts, .Points3D.Length) - 1
                        .Points2D(X2) = LogicalWIndow.Convert3DtoLogicalCoordinate(.Points3D(X2), mudt_ViewSystem)
                    Next X2
                End With
            Next X1
        End With
    End Sub

    ''' <summary>
    ''' Maps each group's 2D points to viewport coordinates. A clipping region of zero width means
    ''' no clipping and leaves isVisible alone. Otherwise each point's isVisible is set by whether
    ''' it falls in the region, and unrotated drawing uses that flag to skip lines.
    ''' </summary>
    Public Overrides Sub UpdateViewSystem3D(ByVal ClippingRegion As Rectangle)
        Dim X1 As Integer
        Dim X2 As Integer
        Dim Pt As Common.POINTAPI

        With Me
            If ClippingRegion.Width = 0 Then
                '   Convert Text pixel coordinates into screen coordinate system
                For X1 = 0 To ml_NumberCollections - 1
                    With .mudt_Collection(X1)
                        ' Walks Points2D.Length, so wrapped lines that SetViewSystem3D did not
                        ' project are mapped from their layout positions.
                        For X2 = 0 To .Points2D.Length - 1
                            .Points2D(X2) = MapToViewport(.Points2D(X2), mudt_ViewSystem)
                        Next X2
                    End With
                Next X1
            Else
                '   Convert Text pixel coordinates into screen coordinate system
                For X1 = 0 To ml_NumberCollections - 1
                    With .mudt_Collection(X1)
                        For X2 = 0 To .Points2D.Length - 1
                            Pt = MapToViewport(.Points2D(X2), mudt_ViewSystem)
                            Pt.isVisible = PointIsInBounds(Pt, ClippingRegion)
                            .Points2D(X2) = Pt

                        Next X2
                    End With
                Next X1
            End If
        End With
    End Sub

    ''' <summary>
    ''' Replaces the group's font with one of the same family at Size pixels, carrying over Bold
    ''' only. Lines already wrapped are neither rewrapped nor moved.
    ''' </summary>
    Public Sub SetFontSize(ByVal index As Integer, ByVal Size As Single)
        With mudt_Collection(index)
            If .TextFont.Bold = True Then
                .TextFont = New Font(.TextFont.FontFamily, Size, FontStyle.Bold, GraphicsUnit.Pixel)
            Else
                .TextFont = New Font(.TextFont.FontFamily, Size, FontStyle.Regular, GraphicsUnit.Pixel)
            End If
        End With
    End Sub


    ''' <summary>
    ''' MemberwiseClone copies the fields, then the brush and each group are cloned, so drawing with
    ''' or editing the copy does not change the original. The StringFormat stays shared between the
    ''' two.
    ''' </summary>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        Dim clonedCollection As UDT_TextCollection = New UDT_TextCollection
        clonedCollection = MemberwiseClone()

        Dim X, l_Length As Integer
        clonedCollection.myBrush = myBrush.Clone

        If ml_NumberCollections > 0 Then
            ReDim clonedCollection.mudt_Collection(ml_NumberCollections)
            For X = 0 To ml_NumberCollections - 1
                clonedCollection.mudt_Collection(X) = mudt_Collection(X).Clone
            Next X
        End If
        Return clonedCollection
    End Function

    ''' <summary>
    ''' Empties the collection. The single Nothing slot left in the array is overwritten by the next
    ''' add, which places its group at index 0.
    ''' </summary>
    Public Overridable Sub Clear()
        ml_CurrentCollection = 0
        ml_NumberCollections = 0
        ReDim mudt_Collection(0)
    End Sub

    ''' <summary>
    ''' Counts lines across all groups by their l_NumberTexts.
    ''' </summary>
    Public Overrides Function ItemCount() As Integer
        Dim x As Integer

        For index As Integer = 0 To ml_NumberCollections - 1
            x += mudt_Collection(index).l_NumberTexts
        Next

        ItemCount = x
    End Function

    ''' <summary>
    ''' Passes the first l_NumberTexts 2D points of each group, together with the running value the
    ''' caller seeds, to LogicalWIndow.MinCoordinate2D.
    ''' </summary>
    Public Sub MinCoordinate2D(ByRef xudt_Min As Common.POINTAPI)
        Dim X1 As Integer
        Dim X2 As Integer
        With Me
            For X1 = 0 To ml_NumberCollections - 1
                With .mudt_Collection(X1)
                    For X2 = 0 To .l_NumberTexts - 1
                        LogicalWIndow.MinCoordinate2D(xudt_Min, .Points2D(X2))
                    Next X2
                End With
            Next X1
        End With
    End Sub

    ''' <summary>
    ''' Works like MinCoordinate2D over the same points, using LogicalWIndow.MaxCoordinate2D.
    ''' </summary>
    Public Sub MaxCoordinate2D(ByRef xudt_Max As Common.POINTAPI)
        Dim X1 As Integer
        Dim X2 As Integer
        With Me
            For X1 = 0 To ml_NumberCollections - 1
                With .mudt_Collection(X1)
                    For X2 = 0 To .l_NumberTexts - 1
                        LogicalWIndow.MaxCoordinate2D(xudt_Max, .Points2D(X2))
                    Next X2
                End With
            Next X1
        End With
    End Sub

End Class
End Namespace
