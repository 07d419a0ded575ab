' A serializable list of GraphicObject items that belongs to a design surface and, optionally, a
' container object. Add and AddRange point each item back at this collection and its surface. The
' draw and print methods wrap rendering in a graphics container with a scale and page offset, then
' put the original transform back. Lookups find items by id, field name, hit point or reading
' order; FindFirstObjectFromTop and FindNextObjectFromTop share LastLeft and are meant to be
' called in that order. Items can also be created by reflection from a lower-case type name.
#Region " Imports "

Imports System.ComponentModel.Design
Imports System.Drawing
#End Region

Namespace GraphicObjects
<Serializable()> Public Class GraphicObjectCollection
    Inherits System.Collections.CollectionBase

#Region " Class Level Declarations "
    ''' <summary>
    ''' Not serialized, so a deserialized collection has Nothing here until DesignSurface is set
    ''' again, and PrintObjects needs it.
    ''' </summary>
    <NonSerialized()> Protected m_DesignSurface As CYRINO.DesignSurface.DesignSurface
    Protected m_Container As GraphicObject
#End Region

#Region " Properties "

    Public Property DesignSurface() As CYRINO.DesignSurface.DesignSurface
        Get
            Return m_DesignSurface
        End Get
        Set(ByVal Value As CYRINO.DesignSurface.DesignSurface)
            m_DesignSurface = Value
        End Set
    End Property

    Public Property ContainerObject() As GraphicObject
        Get
            Return m_Container
        End Get
        Set(ByVal value As GraphicObject)
            m_Container = value
        End Set
    End Property


#End Region

#Region "Object Drawing Functions"
    ''' <summary>
    ''' The copy holds the same objects in a list of its own, so adding or removing on it leaves
    ''' this collection as it is.
    ''' </summary>
    Public Overridable Function Clone() As GraphicObjectCollection
        Clone = New GraphicObjectCollection(m_DesignSurface, m_Container)
        ' InnerList.AddRange bypasses Add, so the copied objects keep their ParentCollection
        ' pointing at this collection, not the clone.
        Clone.InnerList.AddRange(Me.InnerList)
    End Function

    ''' <summary>
    ''' The X of the object last returned on the current row, so FindNextObjectFromTop only looks to
    ''' its right; FindFirstObjectFromTop resets it to 0.
    ''' </summary>
    Protected LastLeft As Single

    ''' <summary>
    ''' Returns how many objects passed the visibility test and were drawn; it returns 0 when
    ''' ShowDrawData is True. Scale is appended after the existing transform, and the offset is
    ''' applied before the scale, so PageRect.X = 100 with Scale 2 shifts by 96 * 2 = 192 device
    ''' units.
    ''' </summary>
    Public Function DrawObjects(g As Graphics, Scale As Single, ShowDrawData As Boolean, PageRect As Rectangle) As Integer
        Dim result As Integer = 0
        ' The transform is saved and put back after EndContainer, so the caller's Graphics is left
        ' as it was handed in.
        Dim OldTransform1 As System.Drawing.Drawing2D.Matrix = g.Transform
        Dim b As Drawing2D.GraphicsContainer = g.BeginContainer
        g.ScaleTransform(Scale, Scale, Drawing2D.MatrixOrder.Append)
        g.TranslateTransform(PageRect.X * 0.96, PageRect.Y * 0.96)

        Dim WasVisible As Boolean
        If ShowDrawData Then
            For Each p As GraphicObject In Me.InnerList
                ' This branch has no visibility test and no per-object Try, so an exception from
                ' one DrawData ends the whole call.
                p.DrawData.Draw(g, p.X, p.Y, False, False)
            Next
        Else
            For Each p As GraphicObject In Me.InnerList
                Try
                    'check is visible
                    WasVisible = g.IsVisible(New Rectangle(p.X, p.Y, p.Width, p.Height))
                    ' IsVisible checks the object's bounds against the clip in the scaled space,
                    ' so objects outside the repaint area are neither drawn nor counted.
                    If WasVisible Then
                        result += 1
                        p.Draw(g)
                    End If
                Catch ex As Exception
                    ' The error goes onto the canvas in red at the object's position, and the loop
                    ' continues with the next object.
                    g.DrawString("Cannot draw " & p.TypeName & ", src: DrawObjects. " & ex.Message, Drawing.SystemFonts.DefaultFont, Drawing.Brushes.Red, p.X, p.Y)
                End Try
            Next
        End If

        g.EndContainer(b)
        g.Transform = OldTransform1

        Return result
    End Function
    ''' <summary>
    ''' Draws every object except SelectedObject, which DrawOneObjects can then draw on its own with
    ''' the same transform. The offset is divided by 1.02, so PageRect.X = 102 gives a shift of 100
    ''' before scaling.
    ''' </summary>
    Public Sub DrawObjects2(g As Graphics, Scale As Single, SelectedObject As GraphicObject, PageRect As Rectangle)
        Dim OldTransform2 As System.Drawing.Drawing2D.Matrix = g.Transform
        Dim b As Drawing2D.GraphicsContainer = g.BeginContainer
        g.ScaleTransform(Scale, Scale, Drawing2D.MatrixOrder.Append)
        g.TranslateTransform(PageRect.X / 1.02, PageRect.Y / 1.02)

        For Each p As GraphicObject In Me.InnerList
            If p IsNot SelectedObject Then
                Try
                    p.Draw(g)
                Catch ex As Exception
                    g.DrawString("Cannot draw from secondary " & p.TypeName & ", src: DrawObjects2. " & ex.Message, Drawing.SystemFonts.DefaultFont, Drawing.Brushes.Red, p.X, p.Y)
                End Try
            End If
        Next

        g.EndContainer(b)
        g.Transform = OldTransform2
    End Sub
    ''' <summary>
    ''' Uses the same transform as DrawObjects2 but draws only SelectedObject, with no error
    ''' handling, so a Nothing argument raises a NullReferenceException.
    ''' </summary>
    Public Sub DrawOneObjects(g As Graphics, Scale As Single, SelectedObject As GraphicObject, PageRect As Rectangle)
        Dim OldTransform2 As System.Drawing.Drawing2D.Matrix = g.Transform
        Dim b As Drawing2D.GraphicsContainer = g.BeginContainer
        g.ScaleTransform(Scale, Scale, Drawing2D.MatrixOrder.Append)
        g.TranslateTransform(PageRect.X / 1.02, PageRect.Y / 1.02)

        SelectedObject.Draw(g)

        g.EndContainer(b)
        g.Transform = OldTransform2
    End Sub
    ''' <summary>
    ''' No scale, offset or container: objects are drawn in list order into g exactly as the caller
    ''' set it up.
    ''' </summary>
    Public Sub DrawObjects(g As Graphics)

        For i As Integer = 0 To Me.InnerList.Count - 1
            DirectCast(Me.InnerList(i), GraphicObject).Draw(g)
        Next
    End Sub

    Public Sub InvalidateObjects()
        For i As Integer = 0 To Me.InnerList.Count - 1
            DirectCast(Me.InnerList(i), GraphicObject).InvalidateObject()
        Next
    End Sub
    ''' <summary>
    ''' Only Scale is applied, with no page offset. When drawing layers are enabled, an object is
    ''' printed only if the surface's Layers.CreateLayerFromObjType returns True for its lower-cased
    ''' TypeName.
    ''' </summary>
    Public Sub PrintObjects(g As Graphics, Scale As Single)
        ' store the original transformation object
        Dim OldTransform2 As System.Drawing.Drawing2D.Matrix = g.Transform
        Dim b As Drawing2D.GraphicsContainer = g.BeginContainer
        g.ScaleTransform(Scale, Scale, Drawing2D.MatrixOrder.Append)

        Dim obj As GraphicObject
        ' DesignSurface must be set, or this line throws.
        If Me.DesignSurface.EnableDrawingLayers Then
            For i As Integer = 0 To Me.InnerList.Count - 1
                obj = Me.InnerList(i)
                If Me.DesignSurface.Layers.CreateLayerFromObjType(obj.TypeName.ToLower, True) Then
                    obj.Print(g)
                End If
            Next
        Else
            For i As Integer = 0 To Me.InnerList.Count - 1
                DirectCast(Me.InnerList(i), GraphicObject).Print(g)
            Next
        End If

        'return to the original transform matrix
        g.Transform = OldTransform2
        g.EndContainer(b)
    End Sub


    ''' <summary>
    ''' Returns the first object in list order with a matching Id, or Nothing.
    ''' </summary>
    Public Function FindObjectFromID(id As Integer) As GraphicObject
        For Each tmp As GraphicObject In Me.InnerList
            If tmp.Id = id Then Return tmp
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The match ignores case; objects whose FieldName is Nothing are skipped. A Nothing argument
    ''' throws at ToLower.
    ''' </summary>
    Public Function FindObjectFromFieldName(fldName As String) As GraphicObject
        fldName = fldName.ToLower
        For Each tmp As GraphicObject In Me.InnerList
            If Not IsNothing(tmp.FieldName) Then
                If tmp.FieldName.ToLower = fldName Then Return tmp
            End If
        Next
        Return Nothing
    End Function

    Public Function FindObjectAtPoint(pt As Point) As GraphicObject
        Dim res As GraphicObject
        If Not (Me.InnerList Is Nothing) AndAlso Me.InnerList.Count > 0 Then
            ' Walks from the end because later items are drawn last and so lie on top; the first
            ' non-Nothing HitTest result wins.
            For n As Integer = Me.InnerList.Count - 1 To 0 Step -1
                res = DirectCast(Me.InnerList(n), GraphicObject).HitTest(pt)
                If Not IsNothing(res) Then
                    Try
                        Return res
                    Catch ex As Exception

                    End Try
                End If
            Next
        End If
        Return Nothing
    End Function


    ''' <summary>
    ''' Picks the object with the smallest Y; with strict &lt; a tie keeps the earlier item, so Ys
    ''' 50, 20, 20 return the second object. An empty list returns Nothing.
    ''' </summary>
    Public Function FindFirstObjectFromTop() As GraphicObject
        Dim LastObj As GraphicObject = Nothing, lastY As Single = 0
        Dim b As Boolean = True
        For Each Obj As GraphicObject In Me.InnerList
            If b Then
                lastY = Obj.Y
                LastObj = Obj
                b = False
            Else
                If Obj.Y < lastY Then
                    lastY = Obj.Y
                    LastObj = Obj
                End If
            End If
        Next
        LastLeft = 0
        Return LastObj
    End Function

    ''' <summary>
    ''' Returns the next object in reading order: the nearest one to the right on the same row, else
    ''' the leftmost with X &gt; 0 on the next lower row. E.g. A(10,20), B(50,20), C(5,40): from A
    ''' the row at Y 20 holds B and LastLeft = 10, so B is returned. From B, A is not right of 50,
    ''' so y steps to 21, C's row is found, LastLeft = 0 and C is returned. From C nothing lies
    ''' lower, so Nothing is returned.
    ''' </summary>
    Public Function FindNextObjectFromTop(ThisObj As GraphicObject) As GraphicObject
        Dim CurrentObj As GraphicObject = Nothing, CurrentY As Single = 0, y As Single = 0
        ' A Nothing argument shows a message box and returns Nothing instead of throwing.
        If IsNothing(ThisObj) Then MsgBox("last object is empty") : Return Nothing
        y = ThisObj.Y
        CurrentY = ThisObj.Y

NewTry:
        'Step 1/ Find any objects below PrevY or = ThisObj.y
        Dim FoundObjs As New ArrayList
        For Each Obj As GraphicObject In Me.InnerList
            ' The >= keeps objects on ThisObj's own row, so same-row neighbours to its right can
            ' be found.
            If Obj.Y >= y Then
                If Obj IsNot ThisObj Then
                    FoundObjs.Add(Obj)
                End If
            End If
            'track the largest y, incase not found any below PrevY
            If Obj.Y > CurrentY Then
                ' After this loop CurrentY is at least the largest Y in the list, so the next loop
                ' starts from an upper bound and narrows it to the nearest row.
                CurrentY = Obj.Y
            End If
        Next

        'Step 2/ Find the next lowest y compared to ThisObj
        Dim TopObjs As New ArrayList
        For Each Obj As GraphicObject In FoundObjs
            If Obj.Y <= CurrentY Then
                ' A higher row found later drops the objects kept from lower rows.
                If Obj.Y < CurrentY Then TopObjs.Clear()
                CurrentY = Obj.Y
                TopObjs.Add(Obj) 'There could be more than one object at the same row
            End If
        Next

        If TopObjs.Count > 0 Then
            'check if previous top
            If ThisObj.Y = TopObjs(0).y Then
                ' On the same row only objects with X strictly greater than ThisObj.X count; on a
                ' lower row any X > 0 does.
                LastLeft = ThisObj.X
            Else
                LastLeft = 0
            End If
            'Step 3/ Find the next one to the right of Last left
            Dim RightOfCurX As Single, smallestRight As Single = 10000000
            For Each Obj As GraphicObject In TopObjs
                RightOfCurX = (Obj.X - LastLeft)
                'find the nearest one to the right
                If Obj.X > LastLeft And RightOfCurX < smallestRight Then
                    smallestRight = RightOfCurX
                    CurrentObj = Obj
                End If
            Next

            'Step 4/ Unless last was = ThisObj
            If Not IsNothing(CurrentObj) Then
                Return CurrentObj
            Else
                'Somehow the object exists below the current but to the left. Repeat step two again but with Y = PrevY + 1
                LastLeft = 0
                RightOfCurX = 0
                ' Moves the search start one unit down, which drops the current row on the next
                ' pass; the loop ends once no objects lie at or below y.
                y = y + 1
                GoTo NewTry
            End If
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Only the second loop is timed, because startTime is taken again just before it; the message
    ''' shows the elapsed ticks for enumerating List.
    ''' </summary>
    Public Sub TimeTest()
        Dim startTime As Long, i As Integer, obj As GraphicObject
        startTime = timeGetTime
        For i = 0 To Me.InnerList.Count - 1
            obj = Me.InnerList(i)
        Next
        startTime = timeGetTime
        For Each obj In List
        Next
        MsgBox("Time Test 2 ---- " & timeGetTime - startTime)
        startTime = timeGetTime
    End Sub

    Private Function timeGetTime() As Long
        ' Environment.TickCount is in milliseconds since system start.
        Return Environment.TickCount
    End Function


    ''' <summary>
    ''' Tries the CYRINO.VisualObjects assembly first, then CYRINO.DesignSurface, and the first
    ''' success is returned. If both fail, an exception names the assemblies tried.
    ''' </summary>
    Public Function CreateObjectFromName(strUniqueGraphicName As String) As GraphicObject
        Dim asmname As String
        Dim asmnames As String = ""
        Dim Msg As String
        Dim p1 As GraphicObject = Nothing
        Try
            asmname = "CYRINO.VisualObjects"
            asmnames = asmname
            p1 = Me.CreateObjectFromName(asmname, strUniqueGraphicName)
            Return p1
        Catch ex As Exception
            p1 = Nothing
            Msg = ex.Message
        End Try
        Try
            asmname = "CYRINO.DesignSurface"
            asmnames &= ", " & asmname
            p1 = Me.CreateObjectFromName(asmname, strUniqueGraphicName)
            Return p1
        Catch ex As Exception
            p1 = Nothing
            Msg &= ex.Message
        End Try
        ' Reached only when both lookups threw, so the raised message lists both assemblies tried.
        If p1 Is Nothing Then
            Throw New Exception("Cannot find graphic object '" & strUniqueGraphicName & "' in assemblies: " & asmnames)
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Assembly.Load throws if the assembly cannot be found. The argument is compared with the
    ''' lower-cased simple type name without lowering it, so the caller must pass it in lower case.
    ''' Only public, non-abstract types that implement the interface, matched by full name, qualify.
    ''' The DirectCast throws if the matched type does not derive from GraphicObject.
    ''' </summary>
    Public Function CreateObjectFromName(AssemblyName As String, strUniqueGraphicName As String) As GraphicObject
        Dim GraphicAssembly As System.Reflection.Assembly = System.Reflection.Assembly.Load(AssemblyName)

        Dim GraphicInterface As String = "CYRINO.GraphicObjects.IGraphicObject"
        Dim ty As Type
        Dim types As Type() = GraphicAssembly.GetTypes()
        Dim GraphicObject As CYRINO.GraphicObjects.GraphicObject
        For Each ty In types
            If ty.IsPublic AndAlso Not ((ty.Attributes And System.Reflection.TypeAttributes.Abstract) = System.Reflection.TypeAttributes.Abstract) Then
                If Not (ty.GetInterface(GraphicInterface, True) Is Nothing) Then
                    If ty.Name.ToLower = strUniqueGraphicName Then
                        ' This is then a valid graphic object class that implements the 
                        ' graphicobject interface, so create it.
                        GraphicObject = DirectCast(GraphicAssembly.CreateInstance(ty.FullName, True), CYRINO.GraphicObjects.GraphicObject)
                        Return GraphicObject
                    End If
                End If
            End If
        Next

        ' Thrown when no type in the assembly matches, which lets the one-argument overload try
        ' the next assembly.
        Throw New Exception("Cannot find graphic object '" & strUniqueGraphicName & "' in assembly '" & GraphicAssembly.FullName & "'")
    End Function

    ''' <summary>
    ''' Wraps around: from the last item it returns item 0. If Current is not in the list, IndexOf
    ''' gives -1, so item 0 is returned too.
    ''' </summary>
    Public Function FindNextObject(Current As GraphicObject) As GraphicObject
        If Not (Me.InnerList Is Nothing) AndAlso Me.InnerList.Count > 0 Then
            Try
                Dim indx As Integer = IndexOf(Current)
                If indx + 1 >= Me.InnerList.Count Then Return MyClass.Item(0)
                Return MyClass.Item(indx + 1)
            Catch ex As Exception
                Return MyClass.Item(0)
            End Try
        Else
            Return Nothing
        End If

    End Function

    Public Function SendToBack(Current As GraphicObject) As GraphicObject
        ' A clone takes the place of the original, so callers must use the returned instance from
        ' then on. Index 0 is drawn first and hit-tested last.
        Dim ret As GraphicObject = Current.Clone
        Insert(0, ret)
        Me.Remove(Current)

        Return ret
    End Function

    Public Function SendToFront(Current As GraphicObject) As GraphicObject
        ' Inserting at Count appends, so the clone is drawn last and hit-tested first. Insert
        ' bypasses Add, so this collection does not set the clone's ParentCollection or
        ' DesignSurface.
        Dim ret As GraphicObject = Current.Clone
        Insert(Me.Count, ret)
        Me.Remove(Current)

        Return ret
    End Function


    ''' <summary>
    ''' Stops at the first object that refuses and returns False, so later objects are not asked. An
    ''' empty collection returns True.
    ''' </summary>
    Public Function TaskRequested(cmd As String, ds As CYRINO.DesignSurface.DesignSurface, params As String) As Boolean
        For Each p As GraphicObject In Me
            If p.TaskRequested(cmd, ds, params) = False Then Return False
        Next
        Return True
    End Function
    ''' <summary>
    ''' Same short-circuit rule as TaskRequested, applied to completion.
    ''' </summary>
    Public Function TaskComplete(cmd As String, ds As CYRINO.DesignSurface.DesignSurface, params As String) As Boolean
        For Each p As GraphicObject In Me
            If p.TaskComplete(cmd, ds, params) = False Then Return False
        Next
        Return True
    End Function
#End Region

#Region " Constructors "

    Public Sub New(ByVal MyDesignSurface As CYRINO.DesignSurface.DesignSurface, ByVal MyContainerObject As GraphicObject)
        m_DesignSurface = MyDesignSurface
        m_Container = MyContainerObject
    End Sub


#End Region

#Region " Collection Interface "

    Default Public Property Item(ByVal index As Integer) As GraphicObject
        Get
            Try
                ' Any failure, such as an index out of range, returns Nothing rather than
                ' throwing; the setter does throw and does not set the object's ParentCollection.
                Return DirectCast(List(index), GraphicObject)
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
        Set(ByVal Value As GraphicObject)
            List(index) = Value
        End Set
    End Property

    Public Function Add(ByVal value As GraphicObject) As Integer
        ' Nothing is ignored, but the 0 returned is also the index of a first item. Duplicates are
        ' allowed.
        If IsNothing(value) Then Return 0
        value.ParentCollection = Me
        value.DesignSurface = Me.DesignSurface
        Add = List.Add(value)
    End Function

    Public Sub AddRange(ByVal value As GraphicObject())
        ' The properties are set here and again in Add; a Nothing element throws here before Add's
        ' check is reached.
        For i As Integer = 0 To value.Length - 1
            value(i).ParentCollection = Me
            value(i).DesignSurface = Me.DesignSurface
            Add(value(i))
        Next
    End Sub

    Public Sub AddRange(ByVal value As GraphicObjectCollection)
        ' The upper bound is read once, so passing this same collection appends each existing item
        ' a second time.
        For i As Integer = 0 To value.Count - 1
            value(i).DesignSurface = Me.DesignSurface
            value(i).ParentCollection = Me
            Add(value(i))
        Next
    End Sub

    Public Function Contains(ByVal value As GraphicObject) As Boolean
        Contains = List.Contains(value)
    End Function

    Public Sub CopyTo(ByVal array As GraphicObject(), ByVal index As Integer)
        List.CopyTo(array, index)
    End Sub

    Public Function IndexOf(ByVal value As GraphicObject) As Integer
        IndexOf = List.IndexOf(value)
    End Function

    Public Sub Insert(ByVal index As Integer, ByVal value As GraphicObject)
        List.Insert(index, value)
    End Sub

    ''' <summary>
    ''' Shadows the base enumerator so For Each over the collection, as in TaskRequested, yields
    ''' typed items through GraphicObjectEnumerator.
    ''' </summary>
    Public Shadows Function GetEnumerator() As GraphicObjectEnumerator
        Return New GraphicObjectEnumerator(Me)
    End Function

    Public Sub Remove(ByVal value As GraphicObject)
        List.Remove(value)
    End Sub

    Public Sub RemoveRange(value As SelectedObjsCollection)
        ' Each selected object is removed in turn through Remove.
        For i As Integer = 0 To value.Count - 1
            Remove(value.Item(i))
        Next
    End Sub

    Public Class GraphicObjectEnumerator
        Implements IEnumerator

        Private baseEnumerator As IEnumerator
        Private temp As IEnumerable

        Public Sub New(ByVal mappings As GraphicObjectCollection)

            Me.temp = mappings
            ' Going through the IEnumerable reference calls CollectionBase's own enumerator, not
            ' the shadowing GetEnumerator, which would create this class again.
            Me.baseEnumerator = temp.GetEnumerator()
        End Sub

        Public ReadOnly Property Current() As GraphicObject
            Get
                Return CType(baseEnumerator.Current, GraphicObject)
            End Get
        End Property

        Private ReadOnly Property IEnumerator_Current() As Object _
           Implements IEnumerator.Current
            Get
                Return baseEnumerator.Current
            End Get
        End Property

        Public Function MoveNext() As Boolean
            ' For Each here binds to this public MoveNext, so an exception, such as the list
            ' changing mid-loop, just ends the loop. The interface version below lets it
            ' propagate.
            Try
                Return baseEnumerator.MoveNext
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Function IEnumerator_MoveNext() As Boolean Implements IEnumerator.MoveNext
            Return baseEnumerator.MoveNext
        End Function

        Public Sub Reset()
            baseEnumerator.Reset()
        End Sub

        Public Sub IEnumerator_Reset() Implements IEnumerator.Reset
            baseEnumerator.Reset()
        End Sub

    End Class
#End Region

End Class

End Namespace
