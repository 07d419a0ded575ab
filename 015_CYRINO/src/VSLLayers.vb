''' <summary>
''' Keeps a serializable list of named drawing layers and tracks which one is current. The
''' constructor clears the list, then adds eighteen layers, each with its own name and layer type,
''' all visible. CreateLayerFromObjType lowercases an object type name and maps it to a layer type;
''' unknown names such as "ArrowGraphic" fall to Markup. It then either only tests visibility or,
''' through AddLayerAddIsVisible, makes the first visible layer of that type current. Lookups scan
''' m_LayersList in order, and GetLayer compares names case-sensitively, returning Nothing when none
''' match. CurrentLayer starts as a blank Layer.
''' </summary>
<Serializable()> Public Class VSLLayers

    <Serializable()> Public Class Layer
        Public Name As String
        Public Type As CYRINO.DesignSurface.Drawing.DrawData.LayerTypes
        Public Visible As Boolean = True
        Public objHANDLE As Object
    End Class

    Public CurrentLayer As Layer = New Layer

    Public m_LayersList As List(Of Layer) = New List(Of Layer)
    Public Sub New()
        'setup source groups
        CreateLayerNames()
    End Sub


    Private Sub CreateLayerNames()
        Dim LayersList As List(Of Layer) = m_LayersList
        LayersList.Clear()
        Dim newLayer As Layer
        newLayer = New Layer
        newLayer.Name = "VSL-Illustration"
        newLayer.Type = CYRINO.DesignSurface.Drawing.DrawData.LayerTypes.Illustration
        LayersList.Add(newLayer)
        newLayer = New Layer
        newLayer.Name = "VSL-Illustration-BackGround"
        newLayer.Type = CYRINO.DesignSurface.Drawing.DrawData.LayerTypes.IllBackGround
        LayersList.Add(newLayer)
        newLayer = New Layer
        newLayer.Name = "VSL-Illustration-Calculation Points"
        newLayer.Type = CYRINO.DesignSurface.Drawing.DrawData.LayerTypes.IllCalcPoints
        LayersList.Add(newLayer)
        newLayer = New Layer
        newLayer.Name = "VSL-Illustration-Calculation Values"
        newLayer.Type = CYRINO.DesignSurface.Drawing.DrawData.LayerTypes.IllCalcValues
        LayersList.Add(newLayer)
        newLayer = New Layer
        newLayer.Name = "VSL-Illustration-Contours"
        newLayer.Type = CYRINO.DesignSurface.Drawing.DrawData.LayerTypes.IllContours
        LayersList.Add(newLayer)
        newLayer = New Layer
        newLayer.Name = "VSL-Illustration-Luminaires"
        newLayer.Type = CYRINO.DesignSurface.Drawing.DrawData.LayerTypes.IllLuminaires
        LayersList.Add(newLayer)
        newLayer = New Layer
        newLayer.Name = "VSL-Illustration-Solids"
        newLayer.Type = CYRINO.DesignSurface.Drawing.DrawData.LayerTypes.IllSolids
        LayersList.Add(newLayer)
        newLayer = New Layer
        newLayer.Name = "VSL-Illustration-Templates"
        newLayer.Type = CYRINO.DesignSurface.Drawing.DrawData.LayerTypes.IllTemplates
        LayersList.Add(newLayer)
        newLayer = New Layer
        newLayer.Name = "VSL-Illustration-Photometric Webs"
        newLayer.Type = CYRINO.DesignSurface.Drawing.DrawData.LayerTypes.IllPhotomWebs
        LayersList.Add(newLayer)
        newLayer = New Layer
        newLayer.Name = "VSL-Image"
        newLayer.Type = CYRINO.DesignSurface.Drawing.DrawData.LayerTypes.Images
        LayersList.Add(newLayer)
        newLayer = New Layer
        newLayer.Name = "VSL-LuminaireSchedule"
        newLayer.Type = CYRINO.DesignSurface.Drawing.DrawData.LayerTypes.Luminaireschedule
        LayersList.Add(newLayer)
        newLayer = New Layer
        newLayer.Name = "VSL-LuminaireLocations"
        newLayer.Type = CYRINO.DesignSurface.Drawing.DrawData.LayerTypes.Luminairelocations
        LayersList.Add(newLayer)
        newLayer = New Layer
        newLayer.Name = "VSL-LightLevelStatistics"
        newLayer.Type = CYRINO.DesignSurface.Drawing.DrawData.LayerTypes.Lightlevelstatistics
        LayersList.Add(newLayer)
        newLayer = New Layer
        newLayer.Name = "VSL-PowerStatistics"
        newLayer.Type = CYRINO.DesignSurface.Drawing.DrawData.LayerTypes.Powerstatistics
        LayersList.Add(newLayer)
        newLayer = New Layer
        newLayer.Name = "VSL-SurfaceSchedule"
        newLayer.Type = CYRINO.DesignSurface.Drawing.DrawData.LayerTypes.Surfaceschedule
        LayersList.Add(newLayer)
        newLayer = New Layer
        newLayer.Name = "VSL-Markup"
        newLayer.Type = CYRINO.DesignSurface.Drawing.DrawData.LayerTypes.Markup
        LayersList.Add(newLayer)
        newLayer = New Layer
        newLayer.Name = "VSL-Notes"
        newLayer.Type = CYRINO.DesignSurface.Drawing.DrawData.LayerTypes.Notes

        LayersList.Add(newLayer)
        newLayer = New Layer
        newLayer.Name = "VSL-TitleBlock"
        newLayer.Type = CYRINO.DesignSurface.Drawing.DrawData.LayerTypes.Titleblock
        LayersList.Add(newLayer)
        For Each l As Layer In m_LayersList
            l.Visible = True
        Next
    End Sub

    Public Function CreateLayerFromObjType(strObjType As String) As Boolean
        Return CreateLayerFromObjType(strObjType, False)
    End Function
    Public Function CreateLayerFromObjType(strObjType As String, ByVal JustATest As Boolean) As Boolean
        Dim layerType As CYRINO.DesignSurface.Drawing.DrawData.LayerTypes = CYRINO.DesignSurface.Drawing.DrawData.LayerTypes.Markup
        Select Case strObjType.ToLower
            Case "titleblockgraphic"
                layerType = CYRINO.DesignSurface.Drawing.DrawData.LayerTypes.Titleblock
            Case "notegraphic"
                layerType = CYRINO.DesignSurface.Drawing.DrawData.LayerTypes.Notes
            Case "linegraphic", "linecalloutgraphic", "labelgraphic", "tablegraphic"
                layerType = CYRINO.DesignSurface.Drawing.DrawData.LayerTypes.Markup
            Case "luminairelocations"
                layerType = CYRINO.DesignSurface.Drawing.DrawData.LayerTypes.Luminairelocations
            Case "luminaireschedule"
                layerType = CYRINO.DesignSurface.Drawing.DrawData.LayerTypes.Luminaireschedule
            Case "surfaceschedule"
                layerType = CYRINO.DesignSurface.Drawing.DrawData.LayerTypes.Surfaceschedule
            Case "lightlevelstatistics"
                layerType = CYRINO.DesignSurface.Drawing.DrawData.LayerTypes.Lightlevelstatistics
            Case "powerstatistics"
                layerType = CYRINO.DesignSurface.Drawing.DrawData.LayerTypes.Powerstatistics
            Case "illustrationgraphic"
                layerType = CYRINO.DesignSurface.Drawing.DrawData.LayerTypes.Illustration
            Case "imagegraphic", "snapshotgraphic"
                layerType = CYRINO.DesignSurface.Drawing.DrawData.LayerTypes.Images
        End Select
        If JustATest = True Then
            Return IsLayerVisible(layerType)
        Else
            Return AddLayerAddIsVisible(layerType)
        End If
    End Function
    Public Function AddLayerAddIsVisible(ByVal layerType As CYRINO.DesignSurface.Drawing.DrawData.LayerTypes) As Boolean
        Dim IsVisible As Boolean = False
        For Each myLayer As VSLLayers.Layer In m_LayersList
            If myLayer.Type = layerType Then
                If myLayer.Visible Then
                    CurrentLayer = myLayer
                    IsVisible = True
                    SetCurrentLayer(layerType)
                    Exit For
                End If
            End If
        Next

        Return IsVisible
    End Function
    Public Function IsLayerVisible(ByVal layerType As CYRINO.DesignSurface.Drawing.DrawData.LayerTypes) As Boolean
        Dim IsVisible As Boolean = False
        For i As Integer = 0 To (m_LayersList.Count - 1)
            Dim myLayer As VSLLayers.Layer = m_LayersList.Item(i)
            If myLayer.Type = layerType Then
                If myLayer.Visible Then
                    Return True
                End If
            End If
        Next
        Return IsVisible
    End Function
    Public Function SetCurrentLayer(ByVal objName As String) As CYRINO.DesignSurface.Drawing.DrawData.LayerTypes
        objName = objName.ToLower
        For i As Integer = 0 To (m_LayersList.Count - 1)
            Dim myLayer As VSLLayers.Layer = m_LayersList.Item(i)
            If myLayer.Type.ToString.ToLower = objName Then
                CurrentLayer = myLayer
                Return True
            End If
        Next
    End Function
    Public Function SetCurrentLayer(ByVal mylayerType As CYRINO.DesignSurface.Drawing.DrawData.LayerTypes) As CYRINO.DesignSurface.Drawing.DrawData.LayerTypes
        If mylayerType = CurrentLayer.Type Then
            Return Nothing
        End If
        For i As Integer = 0 To (m_LayersList.Count - 1)
            Dim myLayer As VSLLayers.Layer = m_LayersList.Item(i)
            If myLayer.Type = mylayerType Then
                CurrentLayer = myLayer
                Return True
            End If
        Next
    End Function
    Public Function GetLayer(ByVal name As String) As Layer
        For i As Integer = 0 To (m_LayersList.Count - 1)
            Dim myLayer As VSLLayers.Layer = m_LayersList.Item(i)
            If myLayer.Name = name Then
                Return myLayer
            End If
        Next
        Return Nothing
    End Function

End Class
