Namespace GraphicObjects
    ''' <summary>
    ''' A strongly typed collection of <see cref="GripperItem">Gripper.GripperItem objects</see>
    ''' </summary>
    ''' <remarks>
    ''' GripperCollection objects provide a strongly typed collection of GripperItem objects
    ''' </remarks>
    <Serializable()> Public Class GripperCollection
        Inherits System.Collections.CollectionBase


        ''' <summary>
        ''' Collection Consstructor
        ''' </summary>
        Public Sub New()
            MyBase.New()

        End Sub

        Public Sub DrawGrippers(ByVal g As Graphics, ByVal Scale As Single)
            For Each item As GripperItem In Me
                item.DrawgGripper(g, Scale)
            Next

        End Sub
        ''' <summary>
        ''' The first item in list order whose hit test passes wins, so where grippers overlap, the
        ''' one added earlier is returned. An empty list returns Nothing.
        ''' </summary>
        Public Function FindGripperAtPoint(ByVal pt As Point) As GripperItem
            If Not InnerList Is Nothing Then
                If InnerList.Count > 0 Then
                    Dim item As GripperItem
                    For i As Integer = 0 To InnerList.Count - 1
                        item = CType(InnerList(i), GripperItem)
                        ' Every item tested before the hit is reset to Normal and the hit is set
                        ' to Down. Items after the hit keep whatever state they had.
                        item.State = Enums.controlStates.Normal
                        If item.HitTest(pt) Then
                            item.State = Enums.controlStates.Down
                            Return item
                        End If
                    Next
                End If
            End If
            Return Nothing
        End Function
        ''' -----------------------------------------------------------------------------
        ''' <param name="index">Index of the gripper to get or set</param>
        ''' <value>Gets or sets a GripperItem at a specific index in this GripperCollection</value>
        ''' <exception cref="ArgumentOutOfRangeException">If <paramref name="index"/> is less
        ''' than zero or <paramref name="index"/> is equal to or greater than 
        ''' <see cref="System.Collections.CollectionBase.Count">Count</see>.</exception>
        ''' <summary>
        ''' Gets or Sets the GripperItem at the given index in this GripperCollection
        ''' </summary>
        Public Default Property Item(ByVal index As Integer) As GripperItem
            Get
                Return CType(List(index), GripperItem)
            End Get
            Set(ByVal Value As GripperItem)
                ' Setting by index stores the value without the lock and permission checks of Add.
                List(index) = Value
            End Set
        End Property

        '-----------------------------------------------------------------------------
        ' <param name="value">A GripperItem to add to this GripperCollectioon</param>
        ' <returns>The GripperItem added</returns>
        ' <summary>
        ' Adds an object of type GripperItem to the end of this GripperCollection.
        ' </summary>
        Public Shadows Function Add(ByVal value As GripperItem) As GripperItem
            'cannot add resize (or move) if locked
            If value.GraphObj.Locked Then
                ' A gripper of a locked object is never added, whether or not the list is empty,
                ' and Nothing is returned.
                If List.Count = 0 Then

                    With value.GraphObj
                        Dim aCont As BaseContainer = value.GraphObj.ContainerObject


                    End With

                    Return Nothing
                End If
                Return Nothing
            End If


            'check to make sure allow object resize
            Try

                ' The eight Size_ grip types are dropped when the surface disallows resizing. An
                ' exception while reading the surface is swallowed, and the gripper then passes
                ' this check.
                If Not value.GraphObj.DesignSurface.AllowObjectResize Then
                    If value.GripType = Enums.GripTypes.Size_E _
                      Or value.GripType = Enums.GripTypes.Size_N _
                      Or value.GripType = Enums.GripTypes.Size_NE _
                      Or value.GripType = Enums.GripTypes.Size_NW _
                      Or value.GripType = Enums.GripTypes.Size_S _
                      Or value.GripType = Enums.GripTypes.Size_SE _
                      Or value.GripType = Enums.GripTypes.Size_SW _
                      Or value.GripType = Enums.GripTypes.Size_W Then
                        Return Nothing
                    End If
                End If
            Catch ex As Exception

            End Try
            'check to make sure allow object move

            If value.GripType = Enums.GripTypes.Move Then
                ' With object moving off, only a BaseContainer keeps its Move gripper. These move
                ' checks are outside the Try, so a Move gripper whose object has no DesignSurface
                ' throws here.
                If Not value.GraphObj.DesignSurface.AllowObjectMove Then
                    If Not TypeOf value.GraphObj Is BaseContainer Then
                        Return Nothing
                    End If
                End If
            End If


            ' A container's Move gripper also needs AllowContainerMove. A non-container needs
            ' only AllowObjectMove.
            If value.GripType = Enums.GripTypes.Move AndAlso TypeOf value.GraphObj Is BaseContainer Then
                If Not value.GraphObj.DesignSurface.AllowContainerMove Then

                    Return Nothing
                End If
            End If

            ' A rejected gripper is not stored, and callers get Nothing back instead of the item.
            List.Add(value)
            Return value
        End Function
        ''' <summary>
        ''' Unlike Add, this skips the lock and permission checks and always appends.
        ''' </summary>
        Public Function AddCustom(SelectedObj As GraphicObject, _
        CustomAction As String, CustomID As String, Text As String, Status As String, Image As Image, _
       GripType As Enums.GripTypes, Renderer As GripperItem.renderTypes) As GripperItem
            Dim gr As New GripperItem(SelectedObj, GripType)
            With gr
                .CustomText = Text
                .StatusText = Status
                .Image = Image
                .CustomID = CustomID
                .CustomAction = CustomAction
                .GripType = GripType
                .Renderer = Renderer
                .IsCustom = True
                ' The square text or image renderer gets fixed 10 by 10 bounds at the origin.
                If Renderer = GripperItem.renderTypes.TextOrImage_Square Then
                    .Bounds = New Rectangle(0, 0, 10, 10)
                End If
            End With


            List.Add(gr)
            Return gr
        End Function
        '-----------------------------------------------------------------------------
        ' <param name="value">An array of GripperItem objects to add to the GripperCollection</param>
        ' <summary>
        ' Adds the elements of an GripperItem array to the end of this GripperCollection.
        ' </summary>
        Public Sub AddRange(ByVal value As GripperItem())
            ' Each element goes through Add, so rejected grippers are left out without error. A
            ' Nothing element throws when its GraphObj is read.
            For i As Integer = 0 To value.Length - 1
                Me.Add(value(i))
            Next i
        End Sub

        '-----------------------------------------------------------------------------
        ' <param name="value">An GripperCollection to add to this GripperCollection</param>
        ' <summary>
        ' Adds the elements of an GripperCollection to the end of this GripperCollection.
        ' </summary>
        Public Sub AddRange(ByVal value As GripperCollection)
            For i As Integer = 0 To value.Count - 1
                Me.Add(value(i))
            Next i
        End Sub

        '-----------------------------------------------------------------------------
        ' <param name="value">A GripperItem to locate in this GripperCollection</param>
        ' <returns>true if this GripperCollection contains the specified GripperItem; otherwise, false.</returns>
        ' <summary>
        ' Gets a value indicating whether the GripperCollection contains a specific GripperItem.
        ' </summary>
        Public Function Contains(ByVal value As GripperItem) As Boolean
            Return List.Contains(value)
        End Function

        '-----------------------------------------------------------------------------
        ' <param name="value">A GripperItem to locate in this GripperCollection.</param>
        ' <returns>The index of the Gripper object if found in this GripperCollection; otherwise, -1.</returns>
        ' <summary>
        ' Returns the index of a Gripper object in this GripperCollection.
        ' </summary>
        Public Function IndexOf(ByVal value As GripperItem) As Integer
            Return List.IndexOf(value)
        End Function

        '-----------------------------------------------------------------------------
        ' <param name="index">The zero-based index at which value should be inserted.</param>
        ' <param name="value">A GripperItem to insert into this GripperCollection</param>
        ' <exception cref="ArgumentOutOfRangeException"><paramref name="index"/> is
        ' less than zero.
        ' <para>-or-</para>
        ' <paramref name="index"/> Is greater than 
        ' <see cref="System.Collections.CollectionBase.Count">Count</see>.</exception>
        ' <summary>
        ' Inserts an GripperItem into this GripperCollection at the specified index.
        ' </summary>
        Public Sub Insert(ByVal index As Integer, ByVal value As GripperItem)
            ' Inserting also bypasses the checks in Add.
            List.Insert(index, value)
        End Sub

        '-----------------------------------------------------------------------------
        ' <param name="value">The GripperItem to remove from this GripperCollection</param>
        ' <exception cref="ArgumentException">The specified GripperItem was not
        ' found In the collection.</exception>
        ' <Summary>
        ' Removes the first occurrence of a specific GripperItem from this GripperCollection.
        ' </Summary>
        Public Sub Remove(ByVal value As GripperItem)
            List.Remove(value)
        End Sub

    End Class
End Namespace
