' Rebuilds graphic objects from XML whose root element is "objects", read from a file, a pasted
' string or an existing node. The file and string entry points load an XmlDocument and hand the
' root to ObjectsFromXMLNode. That method creates each child by element name through the surface's
' object factory, lets the object read itself through FromXMLNode with one shared FromXMLUtility,
' and places it in the selected container or on the surface. It then loads the object's data
' source and collects it. GetObjectFromXMLFile reads a single object, optionally into an instance
' the caller supplies. Progress is reported through StatusTextChanged.
Imports CYRINO.CHelpers.OStrings
Imports System.Reflection
Imports System.Drawing.Drawing2D
Imports CYRINO.GraphicObjects

Namespace GraphicObjects.Utility

    Public Class ObjectsFromXML

        ''' <summary>
        ''' Raised once before each object is read and again before its data source loads.
        ''' </summary>
        Public Event StatusTextChanged(ByVal sender As Object, ByVal e As DesignSurface.StatusTextEventArgs)

        ''' <summary>
        ''' When g is supplied, the first child under the root is read into it and it keeps its Id.
        ''' Otherwise an object is created from the lowercased element name and given a new Id. In
        ''' both cases the object is added to no collection here.
        ''' </summary>
        Public Function GetObjectFromXMLFile(ByVal ds As DesignSurface.DesignSurface, ByVal g As GraphicObject, ByVal FileName As String) As GraphicObject
            If Not IO.File.Exists(FileName) Then Throw New Exception("Schema file does not exist. File: " & FileName)
            Dim d As System.Xml.XmlDocument
            Dim f As System.Xml.XmlNode
            d = New System.Xml.XmlDocument
            d.Load(FileName)
            f = d.SelectSingleNode("/objects")
            If IsNothing(g) Then
                Dim objName As String = f.FirstChild.Name
                g = ds.Objects.CreateObjectFromName(LCase(objName))
                g.DesignSurface = ds
                g.Id = g.CreateNewId
            End If
            g.FromXMLNode(f.FirstChild, New Utility.FromXMLUtility)
            f = Nothing
            Return g
        End Function

        ''' <summary>
        ''' The file's existence is checked before loading, so a missing file fails with its path in
        ''' the message.
        ''' </summary>
        Public Function ObjectsFromXMLFile(ByVal DS As DesignSurface.DesignSurface, ByVal MouseLocate As Boolean, _
            ByVal FileName As String, Optional ByVal AddToSurface As Boolean = True) As GraphicObject()

            Dim a() As GraphicObject = Nothing
            Dim d As System.Xml.XmlDocument
            Dim o As System.Xml.XmlNode
            d = New System.Xml.XmlDocument
            If Not IO.File.Exists(FileName) Then Throw New Exception("File does not exist. File: " & FileName)
            d.Load(FileName)
            o = d.SelectSingleNode("/objects")
            a = ObjectsFromXMLNode(DS, MouseLocate, o, AddToSurface)
            o = Nothing
            d = Nothing
            Return a
        End Function

        ''' <summary>
        ''' Malformed XML or a missing root shows a message and returns Nothing instead of throwing.
        ''' </summary>
        Public Function ObjectsFromXMLString(ByVal DS As DesignSurface.DesignSurface, ByVal MouseLocate As Boolean, ByVal xml As String) As GraphicObject()

            Dim d As New System.Xml.XmlDocument
            Try
                d.LoadXml(xml)
            Catch ex As Exception
                d = Nothing
                MessageBox.Show("Cannot paste objects. Clipboard data is not of the correct format.", "Paste", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return Nothing
            End Try

            Dim f As Xml.XmlNode = d.SelectSingleNode("/objects")
            If f Is Nothing Then
                MessageBox.Show("Cannot paste objects. Clipboard data is not of the correct format.", "Paste", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return Nothing
            End If
            ' Pasted objects are always read in mouse-placement mode, so they reach the surface
            ' through InjectNewItem rather than being added during the loop.
            Dim o As GraphicObject() = ObjectsFromXMLNode(DS, True, f)
            f = Nothing
            d = Nothing

            Return o

        End Function

        Public Function ObjectsFromXMLNode(ByVal DS As DesignSurface.DesignSurface, ByVal MouseLocate As Boolean, ByVal sN As System.Xml.XmlNode, _
            Optional ByVal AddToSurface As Boolean = True, Optional ByVal ReplaceExisting As Boolean = False) As GraphicObject()

            Dim oName As String
            Dim objectNode As System.Xml.XmlNode
            Dim fx As New FromXMLUtility
            fx.WorkingDirectory = DS.WorkingDirectory
            fx.ApplicationDirectory = DS.ApplicationDirectory
            Dim r As Rectangle
            Dim g As GraphicObject
            Dim b As BaseContainer = Nothing
            Dim cnt As Integer = 0
            Dim NewObjects() As GraphicObject = Nothing

            ' The selected container is read before the deselect below, so it is still known as
            ' the target for new objects.
            If TypeOf (DS.SelectedObject) Is BaseContainer Then
                b = CType(DS.SelectedObject, BaseContainer)
            End If

            'Deselect all objects
            DS.CancelAllActions()

            g = Nothing
            For Each objectNode In sN.ChildNodes
                ' Every other child element is treated as an object type name. Unlike
                ' GetObjectFromXMLFile, the name is passed to the factory without lowercasing.
                If objectNode.Name <> "previewimage" Then
                    Try
                        g = DS.Objects.CreateObjectFromName(objectNode.Name)
                        If Not IsNothing(g) Then
                            oName = g.Name
                            g.DesignSurface = DS
                            RaiseStatusEvent(oName & " - Create...")
                            g.FromXMLNode(objectNode, fx)
                            r = New Rectangle(g.X, g.Y, g.Width, g.Height)
                            Dim gId As Integer = g.Id
                            ' The Id is only known after FromXMLNode has run. Only top-level
                            ' surface objects are searched, and the loop exits right after Remove
                            ' so enumeration does not continue over the changed collection.
                            If ReplaceExisting Then
                                For Each gO As GraphicObject In DS.Objects
                                    If gO.Id = gId Then
                                        DS.Objects.Remove(gO)
                                        Exit For
                                    End If
                                Next
                            End If
                            ' A selected container takes precedence over AddToSurface. With no
                            ' container and AddToSurface False, the object is returned but added
                            ' to no collection. Mouse-placed objects are added by InjectNewItem.
                            If Not IsNothing(b) Then
                                g.ParentCollection = b.ObjectCollection
                                g.ContainerObject = b
                                b.ObjectCollection.Add(g)
                            Else
                                If AddToSurface AndAlso Not MouseLocate Then
                                    g.ParentCollection = DS.Objects
                                    DS.Objects.Add(g)
                                End If
                            End If
                            ' A data source failure is rethrown here, then wrapped again by the
                            ' outer handler. This aborts the whole load, while objects already
                            ' added stay in their collections.
                            If g.DataSource <> "" Then
                                RaiseStatusEvent(oName & " - Loading data source...")
                                Try
                                    g.LoadDataSet(False)
                                Catch ex As Exception
                                    Throw New Exception("Cannot load dataset. " & ex.Message)
                                End Try
                            End If
                            g.InvalidateObject()
                            g.InvalidateObject()
                            ' The array grows by one slot per object. If no object element is
                            ' present, NewObjects stays Nothing and Nothing is returned instead of
                            ' an empty array.
                            ReDim Preserve NewObjects(cnt)
                            NewObjects(cnt) = g
                            cnt += 1
                            ' Mouse-placed objects are selected here and handed over together to
                            ' InjectNewItem after the loop.
                            If MouseLocate Then
                                DS.SelectedItems.Add(g)
                            End If
                        Else
                            ' A Nothing result from the factory becomes an exception, which the
                            ' handler below wraps once more with the element name.
                            Throw New Exception(String.Format("Could not load graphic object(s) '{0}' from {1}.", objectNode.Name, "Assembly"))
                        End If
                    Catch ex As Exception
                        Dim s As String
                        ' The element name is read inside its own guard so that building the error
                        ' message cannot raise a second exception.
                        Try
                            s = objectNode.Name
                        Catch ex2 As Exception
                            s = "<missing>"
                        End Try

                        Throw New Exception(String.Format("Could not load graphic object(s) '{0}' from {1}.", s, "Assembly"), ex)
                    End Try

                End If

            Next

            ' InjectNewItem receives Nothing when no objects were created.
            If MouseLocate Then
                DS.InjectNewItem(NewObjects)
            End If

            Return NewObjects

        End Function

        Private Sub RaiseStatusEvent(ByVal txt As String)
            RaiseEvent StatusTextChanged(Me, New DesignSurface.StatusTextEventArgs(txt))
        End Sub

    End Class

End Namespace
