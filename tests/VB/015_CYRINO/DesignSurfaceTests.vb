Imports System.Drawing
Imports System.Windows.Forms
Imports CYRINO.DesignSurface
Imports CYRINO.GraphicObjects

Namespace CYRINO015
    ''' <summary>
    ''' All design surface tests share one xUnit collection and so run one after another.
    ''' </summary>
    <Collection("CYRINO015")>
    Public Class DesignSurfaceTests
        ''' <summary>
        ''' "one" is placed at (96, 96) and "two" at (96, 240), so clicks at (100, 100) and (100,
        ''' 245) land on them.
        ''' </summary>
        Private Shared Function TwoLabels(ds As TestSurface) As LabelGraphic()
            Return {ds.Place(New LabelGraphic With {.Text = "one"}, 96, 96), ds.Place(New LabelGraphic With {.Text = "two"}, 96, 240)}
        End Function

        <Fact>
        Public Sub ClickSelectsAnItemAndShiftClickAddsTheNext()
            Dim ds As New TestSurface()
            Dim l = TwoLabels(ds)
            Dim changed As New List(Of GraphicObject)
            ' Records the selected object of each selection change; clearing the selection records
            ' Nothing.
            AddHandler ds.SelectionChanged, Sub(s, e) changed.Add(e.SelectedObject)
            ds.Click(100, 100)
            Assert.Same(l(0), ds.SelectedObject)
            ds.Click(100, 245)
            Assert.Same(l(1), ds.SelectedObject)
            Assert.Equal(1, ds.SelectedItems.Count)
            ' With Shift held, the next click adds to the selection instead of replacing it.
            ds.TestKeyDown(Keys.ShiftKey Or Keys.Shift)
            ds.Click(100, 100)
            Assert.Equal(2, ds.SelectedItems.Count)
            ' A click on empty space clears the selection.
            ds.Click(600, 600)
            Assert.Equal(0, ds.SelectedItems.Count)
            Assert.Null(changed.Last())
        End Sub

        <Fact>
        Public Sub RubberBandLeftToRightNeedsWholeItemsRightToLeftTakesTouchedOnes()
            Dim ds As New TestSurface()
            Dim l = TwoLabels(ds)
            ' Dragging left to right from (80, 80) to (400, 200) encloses "one" whole, but "two"
            ' at y 240 lies outside the band.
            ds.Drag(80, 80, 400, 200)
            Assert.Equal({l(0)}, ds.SelectedItems.Cast(Of GraphicObject).ToArray())
            ds.Click(600, 600)
            ' Dragging right to left from (300, 260) to (120, 110) only touches each label, and
            ' both are selected.
            ds.Drag(300, 260, 120, 110)
            Assert.Equal(2, ds.SelectedItems.Count)
        End Sub

        <Fact>
        Public Sub CloneCopiesTheItemsAndLeavesTheOriginalItsOwn()
            Dim ds As New TestSurface()
            Dim l = TwoLabels(ds)
            Dim c = DirectCast(ds.Clone(), CYRINO.DesignSurface.DesignSurface)
            ' The cloned list is separate, so removing "one" from it leaves the surface's own
            ' Objects unchanged.
            Dim list = ds.Objects.Clone()
            list.Remove(l(0))
            Assert.Equal({l(1)}, list.Cast(Of GraphicObject).ToArray())
            Assert.Equal(l, ds.Objects.Cast(Of GraphicObject).ToArray())
            Assert.Equal({"one", "two"}, c.Objects.Cast(Of LabelGraphic).Select(Function(o) o.Text).ToArray())
            ' The cloned surface holds copies with the same texts, not the original labels.
            Assert.DoesNotContain(l(0), c.Objects.Cast(Of GraphicObject))
        End Sub

        <Fact>
        Public Sub RemoveRangeTakesOutTheSelectedItems()
            Dim ds As New TestSurface()
            Dim l = TwoLabels(ds)
            ' The third label is put straight into SelectedItems, so only it should be removed.
            ds.SelectedItems.Add(ds.Place(New LabelGraphic With {.Text = "three"}, 96, 400))
            ds.Objects.RemoveRange(ds.SelectedItems)
            Assert.Equal(l, ds.Objects.Cast(Of GraphicObject).ToArray())
        End Sub

        <Fact>
        Public Sub ZoomKeysWheelAndFitChangeTheZoomAndReportIt()
            Dim ds As New TestSurface()
            Dim zooms As New List(Of Single)
            AddHandler ds.StatusUpdate, Sub(s, e) If e.Type = StatusUpdateType.SurfaceZoomChanged Then zooms.Add(e.Amount)
            ' PageDown raises the zoom by 0.05, from 1.0 to 1.05.
            ds.Key(Keys.PageDown)
            Assert.Equal(1.05F, ds.Zoom)
            ds.Key(Keys.PageUp)
            ' PageUp returns the zoom to 1.0, then a wheel delta of 120 raises it to 1.1.
            ds.Wheel(120)
            Assert.Equal(1.1F, ds.Zoom)
            ' Too small a zoom is held at 0.1.
            ds.Zoom = 0.01F
            Assert.Equal(0.1F, ds.Zoom)
            ds.Key(Keys.Home)
            Assert.Equal(CYRINO.DesignSurface.DesignSurface.ViewStyles.FitToPage, ds.ViewStyle)
            ' The first four reports follow the changes in order: 1.05, 1.0, 1.1 and 0.1.
            Assert.Equal({1.05F, 1.0F, 1.1F, 0.1F}, zooms.Take(4).ToArray())
        End Sub

        <Fact>
        Public Sub ArrowKeysNudgeTabMovesOnEscapeClearsAndDeleteRemoves()
            Dim ds As New TestSurface()
            Dim l = TwoLabels(ds)
            Dim img = ds.Place(New ImageGraphic With {.Image = New Bitmap(10, 10)}, 480, 96)
            ' The image is sized to 96 × 96 from (480, 96), so a click at (500, 120) falls inside
            ' it.
            img.SetSize(New Size(96, 96), True)
            ds.Click(500, 120)
            ' Key returns True when it handles the key, and Right moves the image 12 units, from
            ' 480 to 492.
            Assert.True(ds.Key(Keys.Right))
            Assert.Equal(492.0F, img.X)
            ' Tab makes the label "two" the selected object while the image stays in
            ' SelectedItems.
            Assert.True(ds.Key(Keys.Tab))
            Assert.Same(l(1), ds.SelectedObject)
            Assert.Contains(img, ds.SelectedItems.Cast(Of GraphicObject))
            ds.Key(Keys.Escape)
            Assert.Equal(0, ds.SelectedItems.Count)
            Dim deleted As Integer = 0
            AddHandler ds.StatusUpdate, Sub(s, e) If e.Type = StatusUpdateType.ObjectDeleted Then deleted += 1
            ds.Click(500, 120)
            ' Delete removes only the selected image, leaving the two labels and raising one
            ' ObjectDeleted update.
            ds.Key(Keys.Delete)
            Assert.Equal(2, ds.Objects.Count)
            Assert.Equal(1, deleted)
            ds.SelectAll()
            Assert.Equal(2, ds.SelectedItems.Count)
        End Sub

        <Fact>
        Public Sub EscapeDuringAMoveAtAZoomPutsTheItemBack()
            Dim ds As New TestSurface()
            Dim img = ds.Place(New ImageGraphic With {.Image = New Bitmap(10, 10)}, 480, 96)
            img.SetSize(New Size(96, 96), True)
            ds.Zoom = 2
            ' Maps the surface point (500, 120) to control pixels. The bounds offset is scaled by
            ' 0.96 and added, and the sum is doubled for zoom 2. The press lands on the image and
            ' starts a move.
            ds.Press(CInt((500 + ds.SurfaceBounds.X * 0.96) * 2), CInt((120 + ds.SurfaceBounds.Y * 0.96) * 2))
            Assert.Equal(Enums.GripTypes.Move, ds.DragType)
            img.SetPosition(New Point(600, 300), True)
            ds.Key(Keys.Escape)
            ' Escape puts the image back at (480, 96), where the move began, even though it was
            ' moved to (600, 300) during the drag.
            Assert.Equal(New Point(480, 96), img.GetPosition())
        End Sub

        <Fact>
        Public Sub TabStepsDownThePageRowByRow()
            Dim ds As New TestSurface()
            ' Tab order goes by rows: "top" at y 96, then "mid" at y 240 even though its x is 480,
            ' then "low" at y 480 even though it is furthest left.
            Dim top = ds.Place(New LabelGraphic With {.Text = "top"}, 96, 96)
            Dim low = ds.Place(New LabelGraphic With {.Text = "low"}, 48, 480)
            Dim mid = ds.Place(New LabelGraphic With {.Text = "mid"}, 480, 240)
            ds.Click(100, 100)
            ds.Key(Keys.Tab)
            Assert.Same(mid, ds.SelectedObject)
            ds.Key(Keys.Tab)
            Assert.Same(low, ds.SelectedObject)
        End Sub

        <Fact>
        Public Sub AnImageWithNoPictureYetShowsItsScaleWhileMouseResized()
            Dim ds As New TestSurface()
            Dim img = ds.Place(New ImageGraphic, 480, 96)
            img.SetSize(New Size(96, 96), True)
            ds.Click(500, 120)
            ' The image has no picture yet. The test passes if drawing during the resize does not
            ' throw.
            Using bmp As New Bitmap(1100, 850), g = Graphics.FromImage(bmp)
                img.GripperItems.DrawGrippers(g, 1)
                ' The Size_SE gripper's bounds are read after the grippers are drawn; pressing
                ' their centre starts a mouse resize.
                Dim grip = img.GripperItems.Cast(Of GripperItem).First(Function(gi) gi.GripType = Enums.GripTypes.Size_SE).Bounds
                ds.Press(grip.X + grip.Width \ 2, grip.Y + grip.Height \ 2)
                Assert.True(ds.IsMouseResizing)
                img.Draw(g)
            End Using
        End Sub

        <Fact>
        Public Sub InPlaceTextEditorWritesTheTypedTextIntoTheLabel()
            ' The surface sits in a shown form so that its in-place text box can become visible.
            Using f As New Form With {.Width = 900, .Height = 700}
                Dim ds As New TestSurface With {.Dock = DockStyle.Fill}
                f.Controls.Add(ds)
                f.Show()
                Dim l = TwoLabels(ds)
                ds.Click(100, 100)
                l(0).Editor.ForceEditStart()
                Assert.True(ds.TextBox1.Visible)
                Assert.Equal("one", ds.TextBox1.Text)
                ds.TextBox1.Text = "typed"
                ' Closing the editor with False writes the typed text into the label and hides the
                ' box.
                ds.Surface.CancelTextEditor(False)
                Assert.Equal("typed", l(0).Text)
                Assert.False(ds.TextBox1.Visible)
            End Using
        End Sub

        <Fact>
        Public Sub InjectedItemIsDroppedByAClickWithUndoPoints()
            Dim ds As New TestSurface()
            Dim kinds As New List(Of StatusUpdateType)
            AddHandler ds.StatusUpdate, Sub(s, e) kinds.Add(e.Type)
            Dim lbl As New LabelGraphic
            ds.InjectNewItem(lbl)
            Assert.Same(lbl, ds.Objects(0))
            ds.Click(200, 300)
            ' The click at (200, 300) drops the injected label at (204, 300).
            Assert.Equal(New Point(204, 300), lbl.GetPosition())
            ' The drop is wrapped in undo points: start, then located, then save.
            Assert.Equal({StatusUpdateType.Undo_StartPoint, StatusUpdateType.NewObjectsLocated, StatusUpdateType.Undo_SavePoint}, kinds.Take(3).ToArray())
            ds.CopyAndPlaceObject()
            Assert.Equal(2, ds.Objects.Count)
            ' The placed copy gets an Id of its own.
            Assert.NotEqual(lbl.Id, ds.Objects(1).Id)
            ds.SelectedObject = lbl
            ds.SelectedSendFront()
            Assert.Same(ds.SelectedObject, ds.Objects(1))
            ' After the send to front, the selected object is at index 1 and the original label
            ' instance is no longer in the list.
            Assert.DoesNotContain(lbl, ds.Objects.Cast(Of GraphicObject))
            ds.ClearAllObjects()
            Assert.Equal(0, ds.Objects.Count)
        End Sub

        <Fact>
        Public Sub SelectingWithMultiSelectOffFocusesTheItem()
            Dim ds As New TestSurface With {.AllowMultiSelect = False}
            Dim l = TwoLabels(ds)
            ds.SelectedObject = l(0)
            Assert.Same(l(0), ds.SelectedObject)
            ' With multi-select off, setting the selected object also focuses it.
            Assert.True(l(0).IsFocused)
        End Sub

        <Fact>
        Public Sub SnapTakesTheNearestGridLineForAFractionalValue()
            ' 24.3 snaps to the nearer grid line at 24.0.
            Assert.Equal(24.0F, New TestSurface().Surface.FindSnap(24.3F))
        End Sub
    End Class
End Namespace
