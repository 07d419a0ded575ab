Namespace CYRINO006
    ''' <summary>
    ''' Writes small geometry files in the layout DrawDataFileOpen.LoadGeometryFile reads: Int32
    ''' counts and colours, Single coordinates, strings as an Int32 length and one byte a character.
    ''' </summary>
    Public Class GeoFileWriter
        Implements IDisposable
        Private ReadOnly w As BinaryWriter
        Public Sub New(path As String, moduleType As Integer)
            w = New BinaryWriter(File.Create(path))
            w.Write(moduleType)
        End Sub
        Public Sub Ints(ParamArray v As Integer())
            For Each i In v : w.Write(i) : Next
        End Sub
        Public Sub Singles(ParamArray v As Single())
            For Each s In v : w.Write(s) : Next
        End Sub
        Public Sub Str(s As String)
            w.Write(s.Length) : w.Write(s.Select(Function(c) CByte(AscW(c))).ToArray())
        End Sub
        ''' <summary>One shape: its vertex count, then X, Y, Z of each vertex.</summary>
        Public Sub Shape(ParamArray xyz As Single())
            w.Write(xyz.Length \ 3) : Singles(xyz)
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            w.Dispose()
        End Sub

        ''' <summary>
        ''' A project file (type 0) of a room wd × dp × ht on layer 1: grid axis "A", a polyline on
        ''' layer 2, the floor and four walls as polygons, a level calc zone at 2.5 with one point
        ''' labelled "30.0", source "A1" with a footprint; no model elements or background images.
        ''' </summary>
        Public Shared Sub WriteRoom(path As String, wd As Single, dp As Single, ht As Single)
            Using g As New GeoFileWriter(path, 0)
                g.Ints(1, 1, 0, 1, 0) : g.Singles(0, -2, 0, wd, -2, 0) ' axis: type, colour, fill type, fill colour, ends
                g.Ints(1) : g.Singles(0, -2, 0, -1, -2, 0) : g.Str("A")
                g.Ints(0, 0) ' arcs, circles
                g.Ints(1, 2, 0, 1, 0) : g.Shape(0, 0, ht, wd, dp, ht) ' polyline on layer 2
                Dim x = {0, wd, wd, 0}, y = {0, 0, dp, dp}
                g.Ints(5, 1, 0, 1, 0) : g.Shape(0, 0, 0, wd, 0, 0, wd, dp, 0, 0, dp, 0) ' floor, then the walls
                For k = 0 To 3
                    Dim n = (k + 1) Mod 4
                    g.Ints(1, 0, 1, 0) : g.Shape(x(k), y(k), 0, x(n), y(n), 0, x(n), y(n), ht, x(k), y(k), ht)
                Next
                g.Ints(0, 0) ' text, solids
                g.Ints(1, 1, 1) : g.Singles(0, 0, 1) : g.Ints(&HFF, 1, 0) : g.Shape(1, 1, 2.5, wd - 1, 1, 2.5, wd - 1, dp - 1, 2.5, 1, dp - 1, 2.5) ' calc zone, normal up
                g.Ints(1, 1, &HFF, 16, 0) : g.Str("Arial") : g.Singles(10) : g.Ints(0, &HFFFFFF, 0) : g.Singles(0) : g.Ints(0, 0)
                g.Singles(wd / 2, dp / 2, 2.5) : g.Str("30.0") : g.Shape(wd / 2 - 0.2F, dp / 2, 2.5, wd / 2 + 0.2F, dp / 2, 2.5)
                g.Ints(0, 0, 0, 0) ' surfaces, exterior bases, temperature points, event groups
                g.Ints(1, 1) : g.Str("A1") : g.Ints(0, 1, &HFF0000, 1, 0) ' source: type, name, centre type, parts; part: colour, fill type, fill colour
                g.Ints(1) : g.Shape(wd / 2 - 1, dp / 2 - 0.5F, ht, wd / 2 + 1, dp / 2 - 0.5F, ht, wd / 2 + 1, dp / 2 + 0.5F, ht, wd / 2 - 1, dp / 2 + 0.5F, ht)
                g.Ints(0, 0, 0, 0, 0, 0, 0) ' filled outlines, polylines, centreline, (unused), elements, node, paths
                g.Ints(0, 0, 0) ' model elements, background images, zone boundaries
            End Using
        End Sub
    End Class
End Namespace
