Imports System.Drawing
Imports System.Windows.Forms
Imports CYRINO.GraphicObjects

Namespace CYRINO015
    ''' <summary>A design surface whose mouse and key handling the tests can drive.</summary>
    Public Class TestSurface
        Inherits CYRINO.DesignSurface.DesignSurface
        ''' <summary>
        ''' Each surface gets its own temporary folder named by a new GUID and ending in a
        ''' separator, so tests can join file names to it with &amp;.
        ''' </summary>
        Public Sub New()
            WorkingDirectory = Path.Combine(Path.GetTempPath(), "ds015_" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
            Directory.CreateDirectory(WorkingDirectory)
        End Sub
        ''' <summary>
        ''' Down then up at the same point, with the button chosen by the caller.
        ''' </summary>
        Public Sub Click(x As Integer, y As Integer, Optional button As MouseButtons = MouseButtons.Left)
            OnMouseDown(New MouseEventArgs(button, 1, x, y, 0))
            OnMouseUp(New MouseEventArgs(button, 1, x, y, 0))
        End Sub
        ''' <summary>
        ''' Sends only the down event, leaving the press unfinished for the test to inspect.
        ''' </summary>
        Public Sub Press(x As Integer, y As Integer)
            OnMouseDown(New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
        End Sub
        ''' <summary>
        ''' A single move between down and up, so the surface sees one step from the start point to
        ''' the end point.
        ''' </summary>
        Public Sub Drag(x1 As Integer, y1 As Integer, x2 As Integer, y2 As Integer)
            OnMouseDown(New MouseEventArgs(MouseButtons.Left, 1, x1, y1, 0))
            OnMouseMove(New MouseEventArgs(MouseButtons.Left, 0, x2, y2, 0))
            OnMouseUp(New MouseEventArgs(MouseButtons.Left, 1, x2, y2, 0))
        End Sub
        ''' <summary>
        ''' Sends the key through ProcessCmdKey with an empty message and returns whether the
        ''' surface handled it.
        ''' </summary>
        Public Function Key(k As Keys) As Boolean
            Dim m As New Message
            Return ProcessCmdKey(m, k)
        End Function
        Public Sub TestKeyDown(k As Keys)
            OnKeyDown(New KeyEventArgs(k))
        End Sub
        Public Sub Wheel(delta As Integer)
            OnMouseWheel(New MouseEventArgs(MouseButtons.None, 0, 10, 10, delta))
        End Sub
        ''' <summary>Adds an item at a place on the page, as a loaded page holds it.</summary>
        Public Function Place(Of T As GraphicObject)(item As T, x As Integer, y As Integer) As T
            ' The item joins the surface's object list before it is positioned, and is returned as
            ' its own type so callers keep typed access to it.
            Objects.Add(item)
            item.SetPosition(New Point(x, y), True)
            Return item
        End Function
    End Class

    Module Support
        ''' <summary>A two-column table (keys "a" and "b") bound to data.xml in the surface folder.</summary>
        Public Function BoundTable(ds As TestSurface, datasetXml As String) As TableGraphic
            ' The data file is written into the surface folder under the name that the table's
            ' DataSource refers to.
            File.WriteAllText(ds.WorkingDirectory & "data.xml", datasetXml)
            Dim t As New TableGraphic With {.DesignSurface = ds, .DataSource = "data.xml"}
            t.Columns.Add(New TableColumn With {.HeaderText = "Name", .ColumnKey = "a", .ColumnWidth = 120})
            t.Columns.Add(New TableColumn With {.HeaderText = "Qty", .ColumnKey = "b", .ColumnWidth = 60})
            ' A single row template named default, with two cells, one per column.
            t.RowTemplates.Add(New TableRow(2, t.TextFont, t.Rows) With {.Template = "default"})
            ds.Place(t, 288, 48)
            ' Loading runs after the table is placed, so the table is already on the surface when
            ' its data is read.
            t.LoadDataSet(True)
            Return t
        End Function

        Public Function Render(item As GraphicObject) As Bitmap
            Dim bmp As New Bitmap(1100, 850)
            Using g = Graphics.FromImage(bmp)
                ' Invalidating first makes Draw lay the item out again instead of reusing earlier
                ' drawing data; the caller owns the returned bitmap and disposes it.
                item.InvalidateObject()
                item.Draw(g)
            End Using
            Return bmp
        End Function
    End Module
End Namespace
