' Declares 3D point and geometry record types, with per-kind counts and arrays, and keeps a
' reference to the IllustrationGraphic being worked on. Loading a geometry file passes the file
' name to DrawDataFileOpen. That reader fills the graphic's DrawData collection, not this class's
' arrays.
Namespace GraphicObjects
Public Class Illustration3D
    Public Structure type_3D
        Public X, Y, Z As Double
    End Structure

    Public Enum GeometryTypes
        Arc
        Circle
        PolyLine
        Polygon
    End Enum

    Public Structure GeometryStruct
        Public Layer As Int32
        Public Type As GeometryTypes
        Public NumVertices As Int32
        Public Vertices() As type_3D
    End Structure

    Public Structure GeometryTextStruct
        Public Layer As Int32
        Public Type As GeometryTypes
        Public NumVertices As Int32
        Public Vertices() As type_3D
    End Structure

    Protected m_ArcCount As Int32
    Protected m_CircleCount As Int32
    Protected m_PolylineCount As Int32
    Protected m_PolygonCount As Int32
    Protected m_TextCount As Int32

    Protected m_Arcs() As GeometryStruct
    Protected m_Circles() As GeometryStruct
    Protected m_Polylines() As GeometryStruct
    Protected m_PolyGons() As GeometryStruct
    Protected m_Text() As GeometryStruct
    Protected m_Obj As IllustrationGraphic

    Public Property Illustration() As IllustrationGraphic
        Get
            Return m_Obj
        End Get
        Set(ByVal Value As IllustrationGraphic)
            m_Obj = Value
        End Set
    End Property

    Public Sub LoadGeometryFile(FileName As String, obj As IllustrationGraphic)
        ' The reference is stored before the load starts, so Illustration returns the new graphic
        ' even when the load throws.
        m_Obj = obj
        Try
            Dim dfo As New DesignSurface.Drawing.DrawDataFileOpen
            dfo.LoadGeometryFile(obj.DrawData, FileName, Nothing, Nothing)
        Catch ex As Exception
            ' Any load failure comes out as a plain Exception whose message holds the original
            ' message followed by its stack trace text.
            Throw New Exception("Error at LoadGeometryFile: " & ex.Message & " " & ex.StackTrace)
        End Try
    End Sub

End Class
End Namespace
