Namespace DesignSurface.Drawing
    ''' <summary>
    ''' Shared drawing types: 2D and 3D points, polygons and crop data, with their helpers.
    ''' </summary>
    Public Module Common
        ''' <summary>
        ''' A class, so assigning a POINTAPI shares one object rather than copying it. isVisible
        ''' starts as True, and the parameterless constructor leaves X and Y at 0.
        ''' </summary>
        <Serializable()> Public Class POINTAPI
            Public X As Single
            Public Y As Single
            Public isVisible As Boolean = True
            Public Sub New()
            End Sub
            Public Sub New(ByVal X As Single, ByVal Y As Single)
                Me.X = X
                Me.Y = Y
            End Sub
        End Class
        ''' <summary>
        ''' type_2D and type_3D are structures, so assignment copies the values.
        ''' </summary>
        <Serializable()> Public Structure type_2D
            Public X As Single
            Public Y As Single
        End Structure
        <Serializable()> Public Structure type_3D
            Public X As Single
            Public Y As Single
            Public Z As Single
        End Structure
        ''' <summary>
        ''' l_NumberVertices is the number of entries that are used, and udt_Vertex must hold at
        ''' least that many. AddCollectionFromPolyLine copies exactly l_NumberVertices points from
        ''' it.
        ''' </summary>
        <Serializable()> Public Structure type_Polygon
            Public l_NumberVertices As Integer
            Public udt_Vertex() As type_3D
        End Structure
        <Serializable()> Public Class cropData
            Public isCropped As Boolean
            Public rect As Rectangle
            Public ClippingRegion As Rectangle
            Public InitialWidth As Single
            Public ParentID As Single
            ''' <summary>
            ''' ScaleFactor starts at 1 rather than 0.
            ''' </summary>
            Public ScaleFactor As Single = 1
        End Class
        ''' <summary>
        ''' Assign2D and Assign3D use the function name as the implicit return variable, so the
        ''' fields set on it are what the caller receives.
        ''' </summary>
        Public Function Assign2D(ByVal X As Single, ByVal Y As Single) As type_2D
            Assign2D.X = X : Assign2D.Y = Y
        End Function
        Public Function Assign3D(ByVal X As Single, ByVal Y As Single, ByVal Z As Single) As type_3D
            Assign3D.X = X : Assign3D.Y = Y : Assign3D.Z = Z
        End Function
    End Module
End Namespace
