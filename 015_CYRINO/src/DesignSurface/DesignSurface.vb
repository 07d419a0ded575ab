Imports System.Drawing.Drawing2D
Imports CYRINO.GraphicObjects
Imports CYRINO.GraphicObjects.Enums
Imports CYRINO.GraphicObjects.Utility
Imports System.ComponentModel
Imports CYRINO.DesignSurface.Drawing
Imports CYRINO.ApplicationHelper
Imports CYRINO.GraphicObjects.FocusObject
Imports CYRINO.CHelpers
Imports System ' so that Windows.Forms also resolves beside the namespace CYRINO.CHelpers.Windows

Namespace DesignSurface
''' <summary>
''' Interactive page-layout canvas control that holds a collection of graphic objects, draws them
''' scaled by a zoom factor and shifted by the page origin in SurfaceBounds, and turns mouse and
''' keyboard input into selection, moving, resizing, panning, rubber-band selection and zooming.
''' MouseDown chooses a drag mode in m_DragType from the gripper, object or button under the press;
''' MouseMove applies that mode, and MouseUp finishes it, commits undo points and resets the shared
''' drag fields. While the focused object is editing, its Editor sees mouse and key input first and
''' can consume it. Every zoom change restarts the tmrZoom countdown, which raises
''' ZoomChangedFinished once the changes stop. The host learns of selections, undo boundaries, zoom,
''' context-menu requests and file operations through StatusUpdate and the other events.
''' </summary>
<Serializable()> Public Class DesignSurface
#Region "   Fields"
    Private ErrorLog As New Logging(Logging.Scope.Module)
    Private mUseDrawData As Boolean = False
    ''' <summary>
    ''' Chooses the OnPaint path: when True the page is rendered into the cached bitmap _bmp and
    ''' rebuilt only after InvalidateCanvas; when False every paint redraws the page, margins and
    ''' objects directly.
    ''' </summary>
    Private UseBufferedSurface As Boolean = False
    ''' <summary>
    ''' Set by InvalidateCanvas; only the buffered paint path reads it, and that path clears it when
    ''' it rebuilds the cached bitmap.
    ''' </summary>
    Private m_InvalidateCanvas As Boolean = False
    Private m_DrawOnlyInView As Boolean = True
    Public PageProperties As New PageProps(Me)
    Public Surface As New SurfaceHelper(Me)
    Public DrawingHelper As New DrawGDIHelper()
    Protected m_SaveAs As SaveAsUtility
    Public Layers As New VSLLayers()
    Private NoCursor As Cursor
    Private HoverCursor As Cursor
    Private HoverCursor2 As Cursor
    Public AddCursor As Cursor
    Private LayoutReady As Boolean = False
    ''' <summary>
    ''' Paint statistics: pCount counts paints, DrawTimesSum adds up the milliseconds each paint
    ''' takes, and AverageDrawTime is their quotient, shown in the debug overlay.
    ''' </summary>
    Private pCount As Integer = 0
    Private DrawTimesSum As Double = 0
    Public AverageDrawTime As Double
    Private m_AllowDebug As Boolean = False
    Private _bmp As Bitmap
    ''' <summary>
    ''' Button of the most recent press that went through the normal hit-testing path of MouseDown.
    ''' </summary>
    Private _lstBtn As MouseButtons
    ''' <summary>
    ''' Last mouse position in control pixels; ShowToolTip places the tip 20 pixels below and right
    ''' of it, and MouseUp passes it with Done status updates.
    ''' </summary>
    Private _MousePT As Point
    ''' <summary>
    ''' SurfaceBounds origin recorded when a pan starts and again on every release; MouseUp compares
    ''' it with the current origin to tell a right-click from a right-drag pan.
    ''' </summary>
    Private startPoint As Point
    ''' <summary>
    ''' Modifier state kept by KeyDown and KeyUp; while Shift is held, a press on an object adds it
    ''' to the selection instead of replacing the selection.
    ''' </summary>
    Private _Shift As Boolean
    Private _Control As Boolean
    ''' <summary>
    ''' Set when Tab picks one of several overlapping objects; while it is True MouseDown skips
    ''' gripper and object hit testing so the Tab choice is kept, and every full MouseUp reset
    ''' clears it.
    ''' </summary>
    Private _IsTabSelected As Boolean
    ''' <summary>
    ''' Backs the Locked property; MouseDown also enters its object branch when this is True even if
    ''' nothing was hit.
    ''' </summary>
    Private _Locked As Boolean = False
    Private _CustomAction As String
    Private IsHovered As Boolean
    Private m_IsResizing As Boolean
    ''' <summary>
    ''' Milliseconds InvalidateNow spent asking every object to re-render for the current zoom;
    ''' shown in the debug overlay.
    ''' </summary>
    Private renderTime As Long
    Private Const MinimumGridSize As Single = 1
    ''' <summary>
    ''' Offset in page coordinates added to the cursor while dragging, so the grabbed point keeps
    ''' its distance from the object's origin or gripper; during a pan it instead holds the press
    ''' point minus the page origin in pixels.
    ''' </summary>
    Private dragOffset As Point = New Point(0, 0)
    Private lstPoint As Point
    Private m_FocusedObject As GraphicObject

    ''' <summary>
    ''' Milliseconds since system start from Environment.TickCount; used to time paints and to
    ''' measure how long the mouse button was held.
    ''' </summary>
    Private Function timeGetTime() As Long
        Return Environment.TickCount
    End Function
#End Region

#Region "   Initialize "
    ''' <summary>
    ''' Sets up double-buffered user painting, builds the pens and brushes for the selection band
    ''' and the page margin, and loads four custom cursors from resources.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' With AllPaintingInWmPaint, OptimizedDoubleBuffer and UserPaint, all drawing happens in
        ' OnPaint into an off-screen buffer, which avoids flicker while dragging; ResizeRedraw
        ' repaints the whole control on every resize.
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
        SetStyle(ControlStyles.UserPaint, True)
        SetStyle(ControlStyles.ResizeRedraw, True)
        ' Panning is done by shifting SurfaceBounds, not by scrolling the control.
        Me.AutoScroll = False
        ' The solid blue pen and blue fill draw an enclosing selection band; the dashed pen with
        ' green fill draws a crossing band, chosen by SelectionDragHitLine in
        ' DrawSelectionRectangle.
        selectPen = New Pen(Color.Blue, 1)
        selectPen2 = New Pen(Color.Blue, 1)
        selectPen2.DashStyle = DashStyle.Dash
        selectPen2.DashPattern = {4, 4}
        selectPen2.DashOffset = 4
        selectBrush = New SolidBrush(Color.FromArgb(60, Color.Blue))
        selectBrush2 = New SolidBrush(Color.FromArgb(60, Color.Green))
        ' Replaces the field initialiser's pen so the margin uses m_MarginLineWidth (1) instead of
        ' width 2, with a dash-dot-dot pattern.
        MarginPen = New Pen(m_MarginColor, m_MarginLineWidth)
        Dim dash() As Single = {2, 2}
        MarginPen.DashStyle = DashStyle.DashDotDot
        MarginPen.DashPattern = dash
        ' CustomCursor builds a Cursor from each resource image; AddCursor is public and is shown
        ' while an injected item follows the mouse.
        Dim cc As New CustomCursor
        Me.NoCursor = cc.CursorFromResource(My.Resources.Blank)
        Me.HoverCursor = cc.CursorFromResource(My.Resources.Hover)
        Me.HoverCursor2 = cc.CursorFromResource(My.Resources.Hover2)
        Me.AddCursor = cc.CursorFromResource(My.Resources.Add)
        cc = Nothing
    End Sub

#End Region

#Region "   TimerZoom "
    ''' <summary>
    ''' Zoom completion timer: the first tick comes after 50 ms, after which tmrZoom_Elapsed sets
    ''' the interval to 40 ms and counts ticks until the zoom has been quiet long enough.
    ''' </summary>
    Protected WithEvents tmrZoom As New Timers.Timer(50)
#End Region

#Region "   Events"
    Public Event SelectionChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs)
    Public Event StatusTextChanged(ByVal sender As Object, ByVal e As StatusTextEventArgs)
    Public Event StatusTextChanged2(ByVal sender As Object, ByVal e As StatusTextEventArgs)
    ''' <summary>
    ''' Main channel to the host: the StatusUpdateType tells it whether this is a selection, undo
    ''' boundary, zoom change, context-menu request, file load or save, deletion or cancel.
    ''' </summary>
    Public Event StatusUpdate(ByVal sender As Object, ByVal e As StatusUpdateEventArgs)
    Public Event RequestEditor(ByVal sender As Object, ByVal e As Object)
    Public Event ObjectEditorChanged(ByVal sender As Object, ByVal e As ObjectEditorChanged)
    Public Sub RaiseObjectEditorChanged(e As ObjectEditorChanged)
        RaiseEvent ObjectEditorChanged(Me, e)
    End Sub
    Public Sub RaiseSelectionChanged(ByVal obj As GraphicObject)
        RaiseEvent SelectionChanged(Me, New SelectionChangedEventArgs(obj))
    End Sub
    ''' <summary>
    ''' Read-once press duration: returns milliseconds since the stored press time and zeroes that
    ''' time. For example, a press at tick 10000 released at 10250 returns 250, below the 300 ms
    ''' limit MouseUp uses to treat a release as a click.
    ''' </summary>
    Public Function GetMouseDownTime() As Long
        GetMouseDownTime = timeGetTime - m_MouseDownTime
        m_MouseDownTime = 0
    End Function

    ''' <summary>
    ''' A right click cancels any drag mode except a pan, so the next move starts from a clean
    ''' state.
    ''' </summary>
    Private Sub DesignSurface_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
        Handles Me.MouseClick
        If e.Button = Windows.Forms.MouseButtons.Right Then
            If m_DragType <> GripTypes.Pan Then
                m_DragType = GripTypes.None
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the drag mode chosen by MouseDown: it grows the rubber band, reports placement,
    ''' pans, moves or resizes the selection, or forwards to the editor; with nothing to do it
    ''' updates the coordinate readout and hover state.
    ''' </summary>
    Private Sub DesignSurface_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
        Handles Me.MouseMove
        If IsUpdating Or IsLoading Then Exit Sub
        _MousePT = New Point(e.X, e.Y)
        Dim offsetPoint As Point
        ' Converts control pixels to page coordinates: divide by the zoom, then subtract the page
        ' origin in pixels (SurfaceBounds in hundredths times 0.96). At zoom 2, mouse (400,300)
        ' and origin (50,25) give (200,150) minus (48,24), which is (152,126).
        offsetPoint = gscTogoc(_MousePT)
        offsetPoint.X = offsetPoint.X - (m_SurfaceBounds.X * 0.96)
        offsetPoint.Y = offsetPoint.Y - (m_SurfaceBounds.Y * 0.96)
        m_CursorPos = _MousePT
        ' Rubber band in control pixels: the rectangle is normalised so width and height stay
        ' positive whichever way the mouse goes from SelectionStart.
        If selectionDragging Then
            SelectionDragHitLine = False
            Dim deltaY, deltaX As Single
            deltaY = e.Y - SelectionStart.Y
            deltaX = e.X - SelectionStart.X
            If deltaX < 0 Then
                selectionRect.Width = SelectionStart.X - e.X
                selectionRect.X = SelectionStart.X - selectionRect.Width
            Else
                selectionRect.Width = deltaX
                selectionRect.X = SelectionStart.X
            End If
            If deltaY <= 0 Then
                selectionRect.Y = e.Y
                selectionRect.Height = SelectionStart.Y - selectionRect.Y
            Else
                selectionRect.Height = deltaY
                selectionRect.Y = SelectionStart.Y
            End If
            ' Dragging leftwards switches to crossing mode: MouseUp then selects objects that
            ' merely intersect the band, and the band is drawn dashed in green.
            If deltaX < 0 Then SelectionDragHitLine = True
            ' Focus is dropped while the band is drawn, so no object decorations compete with it.
            SelectedObject = Nothing
            Dim gocPoint As Point = gscTogoc(e.X, e.Y)
            Dim gocSize As Size = gscTogoc(selectionRect.Width, selectionRect.Height)
            Dim t As String = "Selection -- X: " & Surface.GetScaleLabel_H(gocPoint.X) & ", Y: " & Surface.GetScaleLabel_V(gocPoint.Y) &
                "   Width: " & Surface.GetScaleLabel_V(gocSize.Width) & ", Height: " & Surface.GetScaleLabel_V(gocSize.Height)
            RaiseEvent StatusUpdate(Me, New StatusUpdateEventArgs(StatusUpdateType.Selecting, SelectedObject, t, Nothing, Nothing))
            Invalidate()
            ' Keeps OnPaint drawing the band until MouseUp clears it.
            IsAreaSelected = True
            Exit Sub
        End If
        ' During placement, movement only updates the status text; MouseDown is what drops the
        ' item at the cursor.
        If m_DragType = GripTypes.PlaceNew Then
            If Not IsNothing(m_NewObject) Then
                offsetPoint.Offset(dragOffset.X, dragOffset.Y)
                UpdateStatus(String.Format("Click to drop new {0} to {1}", m_NewObject.Name, Surface.GetScaleLabel_H(offsetPoint.X) & "' , " & Surface.GetScaleLabel_V(offsetPoint.Y)))
            End If
        ElseIf m_DragType = GripTypes.Pan And (e.Button = Windows.Forms.MouseButtons.Right Or e.Button = Windows.Forms.MouseButtons.Middle) Then
            If Math.Abs(m_MouseDownPoint.X - _MousePT.X) > 5 Or Math.Abs(m_MouseDownPoint.Y - _MousePT.Y) > 5 Then
                ' New origin is the cursor in page units minus the offset stored by MouseStartPan,
                ' divided by 0.965. At zoom 1, pressing at 200 with origin 100 stores 104; moving
                ' to 260 gives (260 − 104) / 0.965 ≈ 162.
                m_SurfaceBounds.X = (e.X / m_Zoom - dragOffset.X) / 0.965
                m_SurfaceBounds.Y = (e.Y / m_Zoom - dragOffset.Y) / 0.965
            End If
            Invalidate()
            Exit Sub
        End If
        ' A pending injected item is forced to be the focused object so it follows the cursor.
        If Not IsNothing(m_NewObject) Then SelectedObject = m_NewObject
        If Not SelectedObject Is Nothing Then
            ' An editing object's editor sees the move first; True means it handled it and nothing
            ' else runs.
            If IsEditing Then
                If SelectedObject.Editor.MouseMove(e, offsetPoint) Then
                    Exit Sub
                End If
            End If
            ' Moves the selection while the left button is held, or without any button while a
            ' freshly injected item is waiting to be dropped (m_NewItemAdded).
            If (m_DragType = GripTypes.Move Or m_DragType = GripTypes.PlaceNew) And (e.Button = Windows.Forms.MouseButtons.Left Or m_NewItemAdded) Then
                Surface.RecalcTextEditorLocation()
                ' The target for the focused object is cursor plus dragOffset, and the same delta
                ' is applied to every selected item so a group keeps its layout. Focused at
                ' (100,100), pressed at (110,105) so the offset is (−10,−5); cursor at (150,130)
                ' gives target (140,125) and a move of (40,25).
                offsetPoint.Offset(dragOffset.X, dragOffset.Y)
                Dim moveX As Single = offsetPoint.X - SelectedItems.FocusedObject.X
                Dim moveY As Single = offsetPoint.Y - SelectedItems.FocusedObject.Y
                For Each g As GraphicObject In SelectedItems
                    ' Locked items stay put while the rest of the selection moves.
                    If Not g.Locked Then
                        g.SetPosition(New Point(g.X + moveX, g.Y + moveY))
                        ' Lines also get both endpoints shifted by the same delta through the
                        ' two-point SetPosition overload.
                        If TypeOf (g) Is BaseLine Then
                            Dim ln As BaseLine = CType(g, BaseLine)
                            ln.SetPosition(New Point(ln.StartPoint.X + moveX, ln.StartPoint.Y + moveY), New Point(ln.EndPoint.X + moveX, ln.EndPoint.Y + moveY))
                        End If
                    End If
                Next
                Invalidate()
                Exit Sub
            ElseIf m_DragType = GripTypes.Size_N Or m_DragType = GripTypes.Size_S _
                Or m_DragType = GripTypes.Size_E Or m_DragType = GripTypes.Size_W _
                Or m_DragType = GripTypes.Size_NE Or m_DragType = GripTypes.Size_NW _
                Or m_DragType = GripTypes.Size_SE Or m_DragType = GripTypes.Size_SW _
                Or m_DragType = GripTypes.Move_Start Or m_DragType = GripTypes.Move_End Then
                ' Resizing acts only on the focused object. The bottom and right edges are
                ' captured before any change, so dragging a north or west gripper keeps the
                ' opposite edge fixed. Height 50 at Y 100 (bottom 150) dragged north to Y 80
                ' becomes Y 80, height 70.
                Dim obj As GraphicObject = SelectedItems.FocusedObject
                offsetPoint.Offset(dragOffset.X, dragOffset.Y)
                Dim offsetSize As New Size(offsetPoint.X - obj.X, offsetPoint.Y - obj.Y)
                Dim objBottom As Int32 = obj.Y + obj.Height
                Dim objRight As Int32 = obj.X + obj.Width
                If m_DragType = GripTypes.Size_E Then
                    obj.Width = offsetSize.Width
                ElseIf m_DragType = GripTypes.Size_S Then
                    obj.Height = offsetSize.Height
                ElseIf m_DragType = GripTypes.Size_SE Then
                    obj.SetSize(offsetSize)
                ElseIf m_DragType = GripTypes.Size_N Then
                    obj.SetPosition(New Point(obj.X, offsetPoint.Y))
                    obj.SetSize(New Size(obj.Width, objBottom - offsetPoint.Y))
                ElseIf m_DragType = GripTypes.Size_W Then
                    obj.SetPosition(New Point(offsetPoint.X, obj.Y))
                    obj.SetSize(New Size(objRight - offsetPoint.X, obj.Height))
                ElseIf m_DragType = GripTypes.Size_NW Then
                    obj.SetPosition(New Point(offsetPoint.X, offsetPoint.Y))
                    obj.SetSize(New Size(objRight - offsetPoint.X, objBottom - offsetPoint.Y))
                ElseIf m_DragType = GripTypes.Size_NE Then
                    obj.SetPosition(New Point(obj.X, offsetPoint.Y))
                    obj.SetSize(New Size(offsetSize.Width, objBottom - offsetPoint.Y))
                ElseIf m_DragType = GripTypes.Size_SW Then
                    obj.SetPosition(New Point(offsetPoint.X, obj.Y))
                    obj.Height = offsetSize.Height
                    obj.Width = objRight - offsetPoint.X
                    obj.SetSize(New Size(objRight - offsetPoint.X, offsetSize.Height))
                ElseIf m_DragType = GripTypes.Move_Start Then
                    ' Move_Start and Move_End drag a line's endpoints, so the focused object must
                    ' be a BaseLine for the cast to succeed.
                    CType(SelectedItems.FocusedObject, BaseLine).StartPoint = offsetPoint
                ElseIf m_DragType = GripTypes.Move_End Then
                    CType(SelectedItems.FocusedObject, BaseLine).EndPoint = offsetPoint
                End If
                Invalidate()
                Exit Sub
            ElseIf m_DragType = GripTypes.VerticalScroll Then
                ' The vertical scroll gripper hands the cursor position, shifted by the gripper's
                ' Y offset, to the editor as a command.
                SelectedItems.FocusedObject.Editor.Command("verticalscroll", True, New Point(offsetPoint.X, offsetPoint.Y + dragOffset.Y))
                Exit Sub
            End If
        End If
        ' The coordinate readout is only raised when the cursor actually moved since the previous
        ' event.
        If m_lstCursorPos.X <> m_CursorPos.X Or m_lstCursorPos.Y <> m_CursorPos.Y Then
            UpdateStatus2(String.Format("X    {0}            Y    {1}", Surface.GetScaleLabel_H(offsetPoint.X), Surface.GetScaleLabel_V(offsetPoint.Y)))
        End If
        m_lstCursorPos = m_CursorPos
        ' Hover errors are swallowed so a failing hit test never breaks mouse tracking.
        Try
            CheckForHover(offsetPoint)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Multi-hover state: set by CheckForHover when more than one object is under the cursor; Tab
    ''' in ProcessCmdKey then cycles the focus, with m_MultiHoverIndex as the current position in
    ''' Objects order.
    ''' </summary>
    Private m_MultiHover As Boolean
    Private m_MultiHoverPoint As Point
    Private m_MultiHoverIndex As Int32
    Private m_MultiHoverCount As Int32
    Private m_MouseButtonDown As Boolean
    ''' <summary>
    ''' Tick count taken at each press, read back and reset by GetMouseDownTime.
    ''' </summary>
    Private m_MouseDownTime As Single
    Private m_MouseClickTime As Single = 500
    ''' <summary>
    ''' Press position in control pixels, used for the 5-pixel pan dead zone.
    ''' </summary>
    Private m_MouseDownPoint As Point
    Private m_CursorPos As Point
    Private m_lstCursorPos As Point
    ''' <summary>
    ''' Focused object's position before a drag (its width and height when a resize starts); MouseUp
    ''' compares it with the current position to decide whether to commit an undo point, and
    ''' CancelAllActions restores it on a cancelled move.
    ''' </summary>
    Private m_MoveFrom As Point
    ''' <summary>
    ''' Focused object's size at the last editing release, compared on the next release to tell a
    ''' click from a resize.
    ''' </summary>
    Private m_lastSize As Size

    ''' <summary>
    ''' Decides what the press starts: dropping a pending item, a gripper action, selecting or
    ''' adding an object, handing the press to an editor, a pan, or a rubber band that begins at the
    ''' press point.
    ''' </summary>
    Private Sub GraphicsSurface_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
        Handles Me.MouseDown
        Dim IsCurrentObjFound As Boolean = False
        m_MouseButtonDown = True
        Dim srcObject As GraphicObject = SelectedObject
        ' Both conversions divide by the zoom; origLocation is then shifted to the page origin for
        ' hit testing, while gocNewLocation stays unshifted because MouseStartPan subtracts the
        ' origin itself.
        Dim origLocation As Point = gscTogoc(e.X, e.Y)
        m_MouseDownPoint = New Point(e.X, e.Y)
        Dim gocNewLocation As Point = gscTogoc(e.X, e.Y)
        Surface.CancelTextEditor(False)
        m_IsResizing = False
        'offset point for surface start of upper left
        origLocation.X = origLocation.X - (m_SurfaceBounds.X * 0.96)
        origLocation.Y = origLocation.Y - (m_SurfaceBounds.Y * 0.96)
        ' Placement drop: the pending item is put at the cursor with a zero offset. Lines then
        ' leave drag mode and other items switch to Move so they can still be adjusted; the add is
        ' committed as an undo step and a new one opened for the adjustments.
        If (m_DragType = GripTypes.PlaceNew Or m_NewItemAdded) And Not IsNothing(m_NewObject) Then
            dragOffset.X = 0
            dragOffset.Y = 0

            srcObject = m_NewObject
            srcObject.SetPosition(origLocation)
            If TypeOf (srcObject) Is BaseLine Then
                m_DragType = GripTypes.None
            Else
                m_DragType = GripTypes.Move
            End If
            RaiseEvent StatusUpdate(Me, New StatusUpdateEventArgs(StatusUpdateType.NewObjectsLocated, srcObject, "Add Object", Nothing, Nothing))
            Invalidate()

            Undo_CommitPoint("Page Item added")
            Undo_StartPoint("Modify Added Page Item")
            Exit Sub
        Else
            ' In zoom or selection rectangle mode a press after the first point was set is
            ' ignored; the first press falls through to the band start at the end of this handler.
            If m_DragType = GripTypes.ZoomRectangle Or m_DragType = GripTypes.SelectionRectangle Then
                If m_ZoomSelectionStarted Then
                    Exit Sub
                End If
            Else
                _lstBtn = e.Button
                m_DragType = GripTypes.None
                ' The focused object's grippers are tested before any object, so a gripper wins
                ' over whatever lies beneath it.
                If Not _IsTabSelected Then
                    Dim g As GripperItem = Nothing
                    If Not IsNothing(srcObject) Then g = srcObject.GripperItems.FindGripperAtPoint(origLocation)
                    If Not IsNothing(g) Then
                        Surface.CancelTextEditor(False)
                        _CustomAction = g.CustomAction
                        m_DragType = g.GripType
                        ' A gripper with a custom action runs that command on the editor and ends
                        ' the press without starting a drag.
                        If g.CustomAction <> "" Then
                            If Not srcObject.Editor Is Nothing Then
                                srcObject.Editor.Command(g.CustomAction, False, g.CustomID)
                            End If
                            m_DragType = GripTypes.None
                            Exit Sub
                        End If
                        ' Stores how far the gripper's corner is from the cursor, so MouseMove
                        ' sizes from the gripper position rather than the raw cursor.
                        dragOffset.X = g.Bounds.X - origLocation.X
                        dragOffset.Y = g.Bounds.Y - origLocation.Y
                    Else
                        Dim o As GraphicObject = Objects.FindObjectAtPoint(origLocation)
                        ' Remembers that the already focused object was clicked again; a left
                        ' press on it then opens its editor further down.
                        If o Is SelectedObject Then IsCurrentObjFound = True
                        If _Shift Then
                            SelectedItems.Add(o)
                            UpdateStatus2("Selections: " & CStr(SelectedItems.Count))
                        Else
                            ' Switching to a different object cancels the old one's edit and
                            ' records its position and size for the later move and resize checks.
                            If Not IsNothing(SelectedObject) AndAlso o IsNot SelectedObject Then
                                SelectedObject.CancelEdit()
                                m_MoveFrom = SelectedObject.GetPosition
                                m_lastSize = New Size(SelectedObject.Width, SelectedObject.Height)
                            End If
                            ' Pressing an object outside the current selection drops the
                            ' selection; pressing one inside it keeps the group so all of it moves
                            ' together.
                            If Not SelectedItems.Contains(o) Then SelectedItems.ClearSelections(False)
                            m_DragType = GripTypes.Move
                            ' A press on empty page clears every selection and reports that
                            ' nothing is selected.
                            If o Is Nothing Then
                                m_DragType = GripTypes.None
                                SelectedItems.ClearSelections(True)
                                RaiseSelectionChanged(Nothing)
                            End If
                        End If
                        SelectedObject = o
                        srcObject = o
                        If Not o Is Nothing Then
                            ' Objects that sit inside a container also tell the host that the
                            ' object editor is updating.
                            If Not o.ContainerObject Is Nothing Then
                                srcObject = o
                                RaiseObjectEditorChanged(New ObjectEditorChanged(CYRINO.DesignSurface.ObjectEditorChanged.StatusTypes.Updating, SelectedObject, "", False))
                            End If
                        End If
                    End If
                End If
                m_MouseDownTime = timeGetTime
                ' On a locked surface the branch is entered even when nothing was hit; the Catch
                ' below then ends the press, so no rubber band starts.
                If Not srcObject Is Nothing OrElse _Locked Then
                    Try
                        ' A locked object only reacts to its unlock gripper (GripTypes.Locked);
                        ' otherwise its editor may still take the press, and if it does not, the
                        ' host is told the page is locked.
                        If srcObject.Locked Then
                            If m_DragType = GripTypes.Locked Then
                                srcObject.Locked = False
                                Invalidate()
                            End If
                            If srcObject.Editor.MouseDown(e, origLocation) = True Then
                                Exit Sub
                            Else
                                RaiseEvent StatusUpdate(Me, New StatusUpdateEventArgs(StatusUpdateType.Done, srcObject, "Page is locked", Nothing, Nothing))
                                selectionDragging = False
                                Exit Sub
                            End If
                        End If
                    Catch ex As Exception
                        Exit Sub
                    End Try
                    If e.Button = Windows.Forms.MouseButtons.Left Then
                        If IsCurrentObjFound AndAlso Not IsNothing(srcObject) Then srcObject.ShowEditor()
                    End If
                    ' While editing, a press that is not on a resize gripper goes to the editor;
                    ' if the editor handles it the drag mode is cleared so MouseMove does not also
                    ' move the object.
                    If IsEditing = True Then
                        Try
                            If m_DragType = GripTypes.None Or m_DragType = GripTypes.Move Then
                                If srcObject.Editor.MouseDown(e, origLocation) = True Then
                                    m_DragType = GripTypes.None
                                    Exit Sub
                                End If
                            End If
                        Catch ex As Exception
                        End Try
                    End If
                    ' Right or middle button starts a pan even when the press lands on an object.
                    If e.Button = Windows.Forms.MouseButtons.Right OrElse _
                        e.Button = Windows.Forms.MouseButtons.Middle Then
                        MouseStartPan(gocNewLocation)
                    End If
                    If e.Button And Windows.Forms.MouseButtons.Left Then
                        ' Lines have no move gripper, so a left press on a focused line defaults
                        ' to moving it.
                        If m_DragType = GripTypes.None And TypeOf SelectedObject Is BaseLine Then
                            m_DragType = GripTypes.Move
                        End If
                        ' Checkbox grippers are hidden for the duration of the drag.
                        If Not IsNothing(SelectedObject) Then
                            For Each gp As GripperItem In SelectedObject.GripperItems
                                If gp.GripType = GripTypes.CheckBox Then gp.Visible = False
                            Next
                        End If

                        ' Resizing is flagged for IsMouseResizing, and m_MoveFrom holds the
                        ' starting width and height.
                        If m_DragType = GripTypes.Size_N Or m_DragType = GripTypes.Size_S _
                            Or m_DragType = GripTypes.Size_E Or m_DragType = GripTypes.Size_W _
                            Or m_DragType = GripTypes.Size_NE Or m_DragType = GripTypes.Size_NW _
                            Or m_DragType = GripTypes.Size_SE Or m_DragType = GripTypes.Size_SW Then
                            m_IsResizing = True
                            m_MoveFrom = New Point(SelectedObject.Width, SelectedObject.Height)
                            Cursor = Cursors.Hand
                        ElseIf m_DragType = GripTypes.Move Then
                            If Not IsNothing(SelectedObject) Then
                                m_MoveFrom = SelectedObject.GetPosition
                                Cursor = Cursors.NoMove2D
                                dragOffset.X = SelectedObject.X - origLocation.X
                                dragOffset.Y = SelectedObject.Y - origLocation.Y
                            End If
                        End If
                    End If
                    ' Processes pending messages so the new cursor and any repaint show before the
                    ' handler returns.
                    Application.DoEvents()
                    Exit Sub
                Else
                    If e.Button = Windows.Forms.MouseButtons.Right OrElse _
                        e.Button = Windows.Forms.MouseButtons.Middle Then
                        MouseStartPan(gocNewLocation)
                        Exit Sub
                    ElseIf e.Button = Windows.Forms.MouseButtons.Left Then
                        SelectedItems.Clear()
                    Else
                        Exit Sub
                    End If
                End If
            End If
            ' Rubber band starts at the press pixel with a 1×1 size; MouseMove grows it and
            ' MouseUp resolves it.
            selectionDragging = True
            selectionRect.X = e.X
            selectionRect.Y = e.Y
            SelectionStart = New Point(e.X, e.Y)
            selectionRect.Height = 1
            selectionRect.Width = 1
        End If
    End Sub

    ''' <summary>
    ''' Starts a pan: pt is the press in unshifted page units, so the offset stored is press minus
    ''' the page origin in pixels, and startPoint records the origin for MouseUp's distance check.
    ''' </summary>
    Private Sub MouseStartPan(ByVal pt As Point)
        dragOffset.X = pt.X - (m_SurfaceBounds.X * 0.96)
        dragOffset.Y = pt.Y - (m_SurfaceBounds.Y * 0.96)
        startPoint.X = SurfaceBounds.X
        startPoint.Y = SurfaceBounds.Y
        m_DragType = GripTypes.Pan
        UpdateStatus("Right-click and drag to pan the page")

    End Sub

    ''' <summary>
    ''' Clears the cursor position and the status text when the mouse leaves, unless an update is in
    ''' progress.
    ''' </summary>
    Private Sub DesignSurface_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles Me.MouseLeave
        If Not IsUpdating Then
            m_CursorPos = New Point(0, 0)
            RaiseEvent StatusUpdate(Me, New StatusUpdateEventArgs(StatusUpdateType.Done, SelectedObject, "", Nothing, Nothing))
        End If
    End Sub
    Public ReadOnly Property IsMouseButtonDown() As Boolean
        Get
            Return m_MouseButtonDown
        End Get
    End Property
    ''' <summary>
    ''' True only while a button is held and a resize gripper was pressed; setting it only changes
    ''' the resize flag.
    ''' </summary>
    Public Property IsMouseResizing() As Boolean
        Get
            Return m_MouseButtonDown AndAlso m_IsResizing
        End Get
        Set(ByVal value As Boolean)
            m_IsResizing = value
        End Set
    End Property
    Public Property DragType() As Enums.GripTypes
        Get
            Return m_DragType
        End Get
        Set(ByVal value As Enums.GripTypes)
            m_DragType = value
        End Set
    End Property
    ''' <summary>
    ''' Marks the focused object's grippers under the cursor as Hot and shows their status text and
    ''' cursor; when no gripper is hit it tracks the hovered object instead.
    ''' </summary>
    Private Sub CheckForHover(ByVal mousePT As Point)
        Dim stopLook As Boolean = False
        If Not IsNothing(SelectedObject) Then
            ' Every gripper is reset first so only those under the cursor stay Hot.
            For Each gpi As GripperItem In SelectedObject.GripperItems
                gpi.State = controlStates.Normal
            Next
            Try
                For Each gpi As GripperItem In SelectedObject.GripperItems
                    If gpi.HitTest(mousePT) Then
                        gpi.State = controlStates.Hot
                        UpdateStatus(gpi.StatusText)
                        Cursor = gpi.Cursor
                        Invalidate()
                        stopLook = True
                    End If
                Next
            Catch ex As Exception

            End Try
        End If
        ' Object hover: a change of hovered object triggers a repaint, and the focused object is
        ' never shown as hovered.
        If Not stopLook Then
            Dim o As GraphicObject = Objects.FindObjectAtPoint(mousePT)

            If o IsNot SelectedItems.HoveredObject Then
                SelectedItems.HoveredObject = o
                Invalidate()
            End If
            If Not IsNothing(SelectedItems.HoveredObject) Then
                If SelectedItems.HoveredObject Is SelectedObject Then
                    SelectedItems.HoveredObject = Nothing
                    IsHovered = False
                Else
                    IsHovered = True
                End If
                ' Counts every object whose HitTest hits the point; with more than one,
                ' multi-hover is enabled so Tab can cycle through them.
                Dim intCnt As Int32 = 0
                For Each obj As GraphicObject In Objects
                    Dim h As GraphicObject = obj.HitTest(mousePT)
                    If Not IsNothing(h) Then
                        intCnt += 1
                    End If
                Next
                If intCnt > 1 Then
                    m_MultiHover = True
                    m_MultiHoverPoint = mousePT
                    m_MultiHoverCount = intCnt
                Else
                    Cursor = Cursors.Default
                End If
            Else
                ' Leaving all objects resets the multi-hover state and its Tab position.
                If IsHovered Then
                    IsHovered = False
                    m_MultiHoverIndex = 0
                    m_MultiHover = False
                End If
                Cursor = Cursors.Default
            End If
        End If

    End Sub


    ''' <summary>
    ''' Ends the operation MouseDown started: context menu on a quick right release, editor handling
    ''' while editing, then placement, zoom window, band selection, resize, move or pan completion,
    ''' and finally a full reset of the drag fields.
    ''' </summary>
    Private Sub GraphicsSurface_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
    Handles Me.MouseUp
        Dim srcObject As GraphicObject = SelectedObject
        ' An item an editor injects on this release (a cropped view) keeps the placing InjectNewItem set up.
        Dim placing As GraphicObject = m_NewObject
        m_MouseButtonDown = False
        Dim delta As Point
        ' A release counts as quick when the page origin moved less than 10 units on each axis
        ' since the pan start, or when startPoint is still (0,0). A pan that moved the origin from
        ' 100 to 160 gives −60, so no context menu opens.
        delta.X = startPoint.X - SurfaceBounds.X
        delta.Y = startPoint.Y - SurfaceBounds.Y
        Dim quickRelease As Boolean = False
        If Math.Abs(delta.X) < 10 And Math.Abs(delta.Y) < 10 Then
            quickRelease = True
        End If
        If startPoint.X = 0 And startPoint.Y = 0 Then
            quickRelease = True
        End If
        ' A right release without a pan asks the host for the context menu at the release point
        ' and leaves all drag state as it is.
        If e.Button = Windows.Forms.MouseButtons.Right Then
            If quickRelease Then
                Application.DoEvents()
                RaiseEvent StatusUpdate(Me, New StatusUpdateEventArgs(StatusUpdateType.ContextMenuPopup, SelectedObject, "", e.Location, Nothing))
                Application.DoEvents()
                Exit Sub
            Else
                UpdateStatus("")
            End If
        End If
        ' Re-arms the pan reference for the next press.
        startPoint.X = SurfaceBounds.X
        startPoint.Y = SurfaceBounds.Y

        ' While editing, the editor decides the outcome. The release becomes a move when the
        ' object's position changed and it has no container, or when its width changed by 10 or
        ' more; otherwise it is a click or a long press.
        If IsEditing Then
            Dim intMouseDown As Single = GetMouseDownTime()
            Dim origLocation As Point = gscTogoc(e.Location)
            origLocation.X = origLocation.X - (m_SurfaceBounds.X * 0.96)
            origLocation.Y = origLocation.Y - (m_SurfaceBounds.Y * 0.96)
            Dim diffPoint As Point = srcObject.GetPosition
            Dim IsMove As Boolean
            ' Get difference between positions to see if this is a move or just a click
            If (Surface.GetCoordDiff(m_MoveFrom.X, diffPoint.X) > 0 Or Surface.GetCoordDiff(m_MoveFrom.Y, diffPoint.Y) > 0) AndAlso IsNothing(srcObject.ContainerObject) Then
                ' This is a move
                Dim newSize As New Size(srcObject.Width, srcObject.Height)
                IsMove = True
            Else
                Dim newSize As New Size(srcObject.Width, srcObject.Height)
                If Surface.GetCoordDiff(newSize.Width, m_lastSize.Width) < 10 Then
                    If intMouseDown < 300 Then
                        ' MouseUp is only called when MouseClick returns False; the reset runs
                        ' when MouseClick is False and MouseUp's state converts to a non-zero
                        ' number.
                        If Not (srcObject.Editor.MouseClick(e, origLocation) OrElse CInt(srcObject.Editor.MouseUp(e, origLocation)) = 0) Then
                            ' Leaves untouched the placement state InjectNewItem set up for an
                            ' item injected during this release.
                            If m_NewObject IsNot placing Then Exit Sub
                            m_DragType = GripTypes.None
                            m_MouseButtonDown = False
                            m_IsResizing = False
                            Cursor = Cursors.Default
                            _IsTabSelected = False
                            m_NewItemAdded = False
                            m_NewObject = Nothing
                            selectionDragging = False
                            IsAreaSelected = False
                            Exit Sub
                        End If
                    Else
                        ' A press held 300 ms or longer: OnGoing keeps every drag field for the
                        ' editor's next step, Finished resets them all.
                        Dim result As EditorStates = srcObject.Editor.MouseUp(e, origLocation)
                        If result = EditorStates.OnGoing Then
                            Exit Sub
                        End If
                        If result = EditorStates.Finished Then
                            m_DragType = GripTypes.None
                            m_MouseButtonDown = False
                            m_IsResizing = False
                            Cursor = Cursors.Default
                            _IsTabSelected = False
                            m_NewItemAdded = False
                            m_NewObject = Nothing
                            selectionDragging = False
                            IsAreaSelected = False
                            Exit Sub
                        End If
                    End If
                Else
                    IsMove = True
                End If
            End If
            ' For a move, the editor's MouseUp result decides: Finished resets everything, OnGoing
            ' keeps the state, and any other result falls through to the normal completion below.
            If IsMove Then
                Dim result As EditorStates = srcObject.Editor.MouseUp(e, origLocation)
                If result = EditorStates.Finished Then
                    m_DragType = GripTypes.None
                    m_MouseButtonDown = False
                    m_IsResizing = False
                    Cursor = Cursors.Default
                    _IsTabSelected = False
                    m_NewItemAdded = False
                    m_NewObject = Nothing
                    selectionDragging = False
                    IsAreaSelected = False
                    Exit Sub
                End If
                If result = EditorStates.OnGoing Then
                    Exit Sub
                End If
            End If
            ' Stores the size for the next release's click-or-resize comparison.
            m_lastSize = New Size(srcObject.Width, srcObject.Height)
            If m_NewObject IsNot placing Then Exit Sub
        End If
        ' Completes a placement with an undo commit labelled with the mode name, "PlaceNew".
        If m_DragType = GripTypes.PlaceNew Then
            RaiseEvent StatusUpdate(Me, New StatusUpdateEventArgs(StatusUpdateType.NewObjectsLocated, srcObject, "", e.Location, Nothing))
            Undo_CommitPoint("Item(s) " & m_DragType.ToString)
        ElseIf m_DragType = GripTypes.ZoomRectangle Then
            If Not m_ZoomSelectionStarted Then
                UpdateStatus("Select second point")
                m_ZoomSelectionStarted = True
                selectionDragging = True
                Exit Sub
            Else
                ZoomToSelection()
            End If
        ElseIf m_DragType = GripTypes.SelectionRectangle Or selectionDragging Then
            Dim rc As Rectangle = DeZoomRectangle(selectionRect)
            rc.X = rc.X - SurfaceBounds.X
            rc.Y = rc.Y - SurfaceBounds.Y
            If rc.Width < 5 Or rc.Height < 5 Then
                IsAreaSelected = False
                selectionDragging = False
                Invalidate()
                Exit Sub
            End If
            Dim os As GraphicObjectCollection = Objects
            ' An enclosing band selects objects inside it, a crossing band selects objects it
            ' intersects; every hit is added to the selection and marked focused.
            For Each gobj As GraphicObject In os
                Dim isHit As GraphicObject
                If SelectionDragHitLine = False Then
                    isHit = gobj.HitTest(rc)
                Else
                    isHit = gobj.HitTest_Intersects(rc)
                End If
                If Not IsNothing(isHit) Then
                    SelectedItems.Add(gobj)
                    gobj.IsFocused = True
                End If
            Next
            ' The last object added becomes the focused object reported to the host.
            SelectedObject = SelectedItems.Item(SelectedItems.Count - 1)
            RaiseEvent SelectionChanged(Me, New SelectionChangedEventArgs(SelectedObject))
            Invalidate()
            m_ZoomSelectionStarted = False
            IsAreaSelected = False
            selectionDragging = False
        ElseIf m_DragType = GripTypes.Editor Then
            If Not IsNothing(srcObject) Then
                srcObject.ShowEditor()
                Invalidate()
            End If
        ElseIf (m_DragType = GripTypes.Move Or m_DragType = GripTypes.Size_S _
                Or m_DragType = GripTypes.Size_E Or m_DragType = GripTypes.Size_SE) Then
            If srcObject Is Nothing Then
                RaiseEvent SelectionChanged(Me, New SelectionChangedEventArgs(Nothing))
            ElseIf m_DragType <> GripTypes.Move Then
                SelectedItems.InvalidateObjects()
                Undo_CommitPoint("Item(s) " & m_DragType.ToString)
            Else
                Dim diffPoint As Point = srcObject.GetPosition
                ' Get difference between positions to see if this is a move or just a click
                If Surface.GetCoordDiff(m_MoveFrom.X, diffPoint.X) > 0 Or Surface.GetCoordDiff(m_MoveFrom.Y, diffPoint.Y) > 0 Then
                    If Not srcObject.Locked Then Undo_CommitPoint("Item Move")
                End If
            End If
            RaiseEvent StatusUpdate(Me, New StatusUpdateEventArgs(StatusUpdateType.Done, srcObject, "", _MousePT, Nothing))
        ElseIf m_DragType = GripTypes.Pan Then
            RaiseEvent StatusUpdate(Me, New StatusUpdateEventArgs(StatusUpdateType.Done, srcObject, "", _MousePT, Nothing))
        Else
            ' Right and middle releases here just clear the mode; other drag types commit a move
            ' when the focused object's position changed.
            If e.Button And Windows.Forms.MouseButtons.Right Or _
                e.Button = Windows.Forms.MouseButtons.Middle Then
                m_DragType = GripTypes.None
                Exit Sub
            End If
            If Not srcObject Is Nothing Then
                Dim diffPoint As Point = srcObject.GetPosition
                ' Get difference between positions to see if this is a move or just a click
                If Surface.GetCoordDiff(m_MoveFrom.X, diffPoint.X) > 0 Or Surface.GetCoordDiff(m_MoveFrom.Y, diffPoint.Y) > 0 Then
                    Undo_CommitPoint("Item Move")
                End If
            Else
                RaiseEvent SelectionChanged(Me, New SelectionChangedEventArgs(Nothing))
            End If
        End If
        If e.Button And Windows.Forms.MouseButtons.Left Then
            RaiseEvent StatusUpdate(Me, New StatusUpdateEventArgs(StatusUpdateType.Done, srcObject, "", Nothing, Nothing))
        End If
        ' Clears every drag field so the next press starts from a clean state.
        m_DragType = GripTypes.None
        m_MouseButtonDown = False
        m_IsResizing = False
        Cursor = Cursors.Default
        _IsTabSelected = False
        m_NewItemAdded = False
        m_NewObject = Nothing
        selectionDragging = False
        IsAreaSelected = False
    End Sub

#End Region

#Region "   Key Events "
    ''' <summary>
    ''' Zoom computed by ResizePage to fit the page extents into the control.
    ''' </summary>
    Protected m_FitZoom As Single = 1

    ''' <summary>
    ''' Each wheel event scales the zoom by 1.1 up or 0.9 down, rounded to two decimals and clamped
    ''' to 0.1–4.0, while keeping the page point under the cursor in place. Zoom 1.0 up becomes 1.1;
    ''' 0.5 down becomes 0.45.
    ''' </summary>
    Protected Overrides Sub OnMouseWheel(ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Delta = 0 Then Exit Sub
        Dim Scrolls As Int32 = Math.Abs(e.Delta \ 120)
        Dim Up As Boolean = e.Delta > 0
        Dim nPct As Int32 = Me.Zoom * 100
        For i As Int32 = 1 To Scrolls
            If Up Then
                nPct += 20
            Else
                nPct -= 20
            End If
        Next
        Dim newZoom As Single = nPct / 100
        If Up Then newZoom = m_Zoom * 1.1 Else newZoom = m_Zoom * 0.9
        newZoom = Math.Round(newZoom, 2)
        If newZoom < m_ZoomMinimum Then
            newZoom = m_ZoomMinimum
        ElseIf newZoom > m_ZoomMaximum Then
            newZoom = m_ZoomMaximum
        End If
        ' At either limit nothing changes and no event is raised.
        If newZoom = m_Zoom Then Exit Sub
        m_ViewStyle = ViewStyles.Zoom

        ' The origin is shifted by how far the cursor's page point would move under the scale
        ' ratio. Zoom 1 to 1.1 with cursor at 500 and origin 100: the page point is 404, shift
        ' 40.4, new origin ≈ 52, and that point redraws at about 499.
        Dim diff As Single = newZoom / m_Zoom
        Dim ptZoomX, ptZoomY As Single
        ptZoomX = e.X / m_Zoom - (m_SurfaceBounds.X * 0.96)
        ptZoomY = e.Y / m_Zoom - (m_SurfaceBounds.Y * 0.96)

        If Up Then
            Dim newPtX, newPtY, ptDiffX, ptDiffY As Single
            newPtX = ptZoomX * diff
            newPtY = ptZoomY * diff
            ptDiffX = (newPtX) - ptZoomX
            ptDiffY = (newPtY) - ptZoomY
            m_SurfaceBounds.X = (m_SurfaceBounds.X / diff) - (ptDiffX) * 0.96
            m_SurfaceBounds.Y = (m_SurfaceBounds.Y / diff) - (ptDiffY) * 0.96
        Else
            ' Zooming out uses the inverse ratio. Zoom 1 to 0.9, same cursor: shift 44.9, new
            ' origin 100/0.9 + 44.9/0.96 ≈ 158, and the point redraws at about 500.
            Dim tdiff As Single = 1 / diff
            Dim newPtX, newPtY, ptDiffX, ptDiffY As Single
            newPtX = ptZoomX * tdiff
            newPtY = ptZoomY * (1 / diff)
            ptDiffX = (newPtX) - ptZoomX
            ptDiffY = (newPtY) - ptZoomY
            m_SurfaceBounds.X = (m_SurfaceBounds.X * (m_Zoom / newZoom)) + ptDiffX / 0.96
            m_SurfaceBounds.Y = (m_SurfaceBounds.Y * (m_Zoom / newZoom)) + ptDiffY / 0.96
        End If
        m_Zoom = Math.Round(newZoom, 2)
        If m_DragType = GripTypes.ZoomRectangle Or m_DragType = GripTypes.SelectionRectangle Then
            m_DragType = GripTypes.None
        End If
        ' Zeroing the tick count makes tmrZoom wait again after every wheel step, so
        ' ZoomChangedFinished fires once the wheel stops.
        m_ZoomChanged = True
        intTmrCount = 0
        If Not bTrmRunning Then
            bTrmRunning = True
            StartSurfaceUpdate()
        End If

        InvalidateCanvas()
        RaiseEvent StatusUpdate(Me, New StatusUpdateEventArgs(StatusUpdateType.SurfaceZoomChanged, SelectedObject, String.Format("Zoom set to {0}", Zoom * 100), Nothing, Zoom))
    End Sub

    Private Sub HiddenKeyFunction(ByVal key As String)
        Select Case key.ToUpper
            Case "S"

            Case "E"

        End Select
    End Sub

    ''' <summary>
    ''' An editing object's editor gets every key first. While the text editor is open the method
    ''' returns False, so the key goes on to normal processing; otherwise listed keys run surface
    ''' commands and return True, and the rest go to the base class.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
        If Not IsNothing(SelectedObject) Then
            If SelectedObject.IsEditing Then
                If SelectedObject.Editor.KeyPress(keyData) Then
                    Return True
                End If
            End If
        End If
        If Surface.IsTextEditing Then Exit Function

        Select Case keyData
            Case Keys.Escape
                CancelAllActions()
            Case Keys.PageDown
                ZoomIn()
            Case Keys.PageUp
                ZoomOut()
            Case Keys.Home
                ZoomToFit()
            Case Keys.End
                ' End toggles the zoom window mode, reporting 1 to the host when entering it and 0
                ' when leaving.
                Dim newDragType As Int32 = 1
                If m_DragType = GripTypes.ZoomRectangle Then
                    m_DragType = GripTypes.None
                    newDragType = 0
                Else
                    StartZoomSelection()
                End If
                RaiseEvent StatusUpdate(Me, New StatusUpdateEventArgs(StatusUpdateType.ZoomCommandChanged, Nothing, "Drag a window to zoom", Nothing, newDragType))
            Case Keys.Insert
                StartZoomSelection()
            Case Keys.Delete
                DeleteSelectedObject(True)
            ' With multi-hover, Tab walks Objects in collection order and focuses the first item
            ' whose position exceeds m_MultiHoverIndex, wrapping to the first item after the last.
            ' From index 0 it focuses item 1, then item 2, and so on.
            Case Keys.Tab
                If m_MultiHover Then
                    Dim o As GraphicObject
                    Dim intC As Int32
                    Dim alreadyH As Boolean
                    _IsTabSelected = True
                    For Each o In Objects
                        If intC > m_MultiHoverIndex Then
                            alreadyH = True
                            m_MultiHoverIndex = intC
                            SelectedItems.Clear()
                            SelectedObject = o
                            Exit For
                        End If
                        intC += 1
                    Next
                    If Not alreadyH Then
                        intC = 0
                        m_MultiHoverIndex = 0
                        For Each o In Objects
                            SelectedItems.Clear()
                            SelectedObject = o
                            alreadyH = True
                            m_MultiHoverIndex = 0
                            Exit For
                        Next
                    End If
                    Invalidate()
                Else
                    ' Without multi-hover, Tab focuses the first object from the top, then the
                    ' next on each press, wrapping to the first when none follows.
                    Try
                        If Objects.Count > 0 Then
                            SelectedItems.ClearSelectionsNotFocused()
                            If IsNothing(SelectedObject) Then
                                SelectedObject = Objects.FindFirstObjectFromTop
                            Else
                                SelectedObject = Objects.FindNextObjectFromTop(SelectedObject)
                                If IsNothing(SelectedObject) Then
                                    SelectedObject = Objects.FindFirstObjectFromTop
                                End If
                            End If
                        End If
                    Catch ex As Exception
                    End Try
                End If
            ' Arrow keys nudge the selection by the snap value when snapping is on, or by 0.2
            ' scale units otherwise; the Move methods convert the step to pixels.
            Case Keys.Left
                If Surface.SnapToGrid Then
                    MoveSelectedLeft(Surface.SnapValue)
                Else
                    MoveSelectedLeft(0.2)
                End If
            Case Keys.Right
                If Surface.SnapToGrid Then
                    MoveSelectedRight(Surface.SnapValue)
                Else
                    MoveSelectedRight(0.2)
                End If
            Case Keys.Up
                If Surface.SnapToGrid Then
                    MoveSelectedUp(Surface.SnapValue)
                Else
                    MoveSelectedUp(0.2)
                End If
            Case Keys.Down
                If Surface.SnapToGrid Then
                    MoveSelectedDown(Surface.SnapValue)
                Else
                    MoveSelectedDown(0.2)
                End If
            Case Keys.Apps ' menu key
                RaiseEvent StatusUpdate(Me, New StatusUpdateEventArgs(StatusUpdateType.ContextMenuPopup, Nothing, "", Nothing, Nothing))
            Case Keys.S
                HiddenKeyFunction("S")
            Case Keys.E
                HiddenKeyFunction("E")
            Case Else
                Return MyBase.ProcessCmdKey(msg, keyData)
        End Select
        Return True
    End Function

    Private Sub DesignSurface_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
        Handles Me.KeyDown
        _Shift = e.Shift
        _Control = e.Control
    End Sub
    Private Sub DesignSurface_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
    Handles Me.KeyUp
        _Shift = e.Shift
        _Control = e.Control
    End Sub

#End Region

#Region "   Load and Save "

    ''' <summary>
    ''' Replaces the whole object collection with the one read from the file and clears the focus;
    ''' any failure is rethrown as an ApplicationException with the original as its inner exception.
    ''' </summary>
    Public Overridable Sub LoadFromFile(ByVal fileName As String)
        Try
            Dim FileStr As String = fileName
            ' The binder limits which types the file may name.
            Dim binaryFormatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter() With {.Binder = New SurfaceFileBinder()}
            Using binaryStream As New System.IO.FileStream(FileStr, IO.FileMode.Open)
                m_drawingObjects = DirectCast(binaryFormatter.Deserialize(binaryStream), GraphicObjectCollection)
            End Using
            ' The surface itself is not serialized, so the loaded items are joined to it again.
            m_drawingObjects.DesignSurface = Me
            ' Each loaded item and the collection are given this surface again.
            For Each o As GraphicObject In m_drawingObjects : o.DesignSurface = Me : Next
            SelectedObject = Nothing
            RaiseEvent StatusUpdate(Me, New StatusUpdateEventArgs(StatusUpdateType.FileLoaded, Nothing, String.Format("file {0} loaded into the Graphic Surface", fileName), Nothing, Nothing))
            Me.Invalidate()
        Catch e As Exception
            Throw New ApplicationException("File failed to load.", e)
        End Try
    End Sub

    ''' <summary>
    ''' Writes only the Objects collection; FileMode.Create overwrites an existing file, and
    ''' exceptions reach the caller.
    ''' </summary>
    Public Overridable Sub SaveToFile(ByVal fileName As String)
        Dim FileStr As String = fileName
        Dim binaryFormatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
        Using binaryStream As New System.IO.FileStream(FileStr, IO.FileMode.Create)
            binaryFormatter.Serialize(binaryStream, Objects)
        End Using
        RaiseEvent StatusUpdate(Me, New StatusUpdateEventArgs(StatusUpdateType.FileSaved, SelectedObject, String.Format("Graphic Surface saved to file {0}", fileName), Nothing, Nothing))
    End Sub

    ''' <summary>
    ''' A surface file may name only this assembly's types and the framework types its items hold
    ''' (lists, pictures, fonts, colours and geometry); any other type stops the load.
    ''' </summary>
    Private Class SurfaceFileBinder
        Inherits System.Runtime.Serialization.SerializationBinder
        ''' <summary>
        ''' Framework types a surface file may contain; List(Of ) is the open generic definition,
        ''' matched against each list's GetGenericTypeDefinition.
        ''' </summary>
        Private Shared ReadOnly FrameworkTypes As Type() = {GetType(ArrayList), GetType(List(Of )), GetType(Bitmap), GetType(System.Drawing.Imaging.Metafile), GetType(Font), GetType(FontStyle), GetType(GraphicsUnit), GetType(Color), GetType(Point), GetType(PointF), GetType(Size), GetType(SizeF), GetType(Rectangle)}
        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            ' Resolves the assembly-qualified name; a name that cannot be resolved gives Nothing
            ' and is rejected like any other type.
            Dim t As Type = Type.GetType(typeName & ", " & assemblyName)
            If Not IsAllowed(t) Then Throw New System.Runtime.Serialization.SerializationException("A surface file may not hold the type " & typeName)
            Return t
        End Function
        Private Shared Function IsAllowed(ByVal t As Type) As Boolean
            If t Is Nothing Then Return False
            ' Arrays are judged by their element type. A generic type needs both its definition in
            ' the list and every type argument allowed, so List(Of Point) passes while a list of a
            ' type from another assembly does not.
            If t.IsArray Then Return IsAllowed(t.GetElementType())
            If t.IsGenericType Then Return Array.IndexOf(FrameworkTypes, t.GetGenericTypeDefinition()) >= 0 AndAlso t.GetGenericArguments().All(AddressOf IsAllowed)
            ' Accepts any type from this control's own assembly, primitive types, String and the
            ' listed framework types.
            Return t.Assembly Is GetType(DesignSurface).Assembly OrElse t.IsPrimitive OrElse t Is GetType(String) OrElse Array.IndexOf(FrameworkTypes, t) >= 0
        End Function
    End Class


#End Region

#Region "   Properties"
    Public Property ToolTipControl() As ToolTip
        Get
            Return ToolTip1
        End Get
        Set(ByVal Value As ToolTip)
            ToolTip1 = Value
        End Set
    End Property
    Protected m_WorkingDirectory As String
    Public Property WorkingDirectory() As String
        Set(ByVal Value As String)
            m_WorkingDirectory = Value
        End Set
        Get
            Return m_WorkingDirectory
        End Get
    End Property
    Protected m_ApplicationDirectory As String
    Public Property ApplicationDirectory() As String
        Set(ByVal Value As String)
            m_ApplicationDirectory = Value
        End Set
        Get
            Return m_ApplicationDirectory
        End Get
    End Property
    Protected m_InitialBrowseDir As String
    ''' <summary>
    ''' Also tells the host that the initial browse folder changed.
    ''' </summary>
    Public Property InitialBrowseDir() As String
        Get
            Return m_InitialBrowseDir
        End Get
        Set(ByVal Value As String)
            m_InitialBrowseDir = Value
            RaiseEvent StatusUpdate(Me, New StatusUpdateEventArgs(StatusUpdateType.ChangedInitialDir, SelectedObject, Value, Nothing, Nothing))
        End Set
    End Property
    Private m_drawingObjects As GraphicObjectCollection = New GraphicObjectCollection(Me, Nothing)
    Public Overridable Property Objects() As GraphicObjectCollection
        Get
            Return m_drawingObjects
        End Get
        Set(ByVal Value As GraphicObjectCollection)
            m_drawingObjects = Value
        End Set
    End Property

    ''' <summary>
    ''' Only the "pages" field is handled; its value goes through PageNumberString.
    ''' </summary>
    Public Sub FieldValueChanged(ByVal Name As String, ByVal Value As Object)
        If Name = "pages" Then
            Me.PageNumberString = Value
        End If
    End Sub

    Protected m_PageNumberString As String = "1 of 1"
    ''' <summary>
    ''' A new value is taken only when the current text is empty, or is "N of M" with a numeric N;
    ''' for example "1 of 1" can be replaced but "Draft" cannot. An accepted value is pushed to
    ''' every object as the "pages" field.
    ''' </summary>
    Public Property PageNumberString() As String
        Get
            Return m_PageNumberString
        End Get
        Set(ByVal Value As String)
            Dim cont As Boolean = False
            If Not String.IsNullOrEmpty(m_PageNumberString) Then
                Dim str As String = m_PageNumberString
                If str.ToLower.Contains(" of ") Then
                    Dim ndx As Int32 = str.IndexOf(" of")
                    If ndx > 0 Then
                        If Not IsNumeric(str.Substring(0, ndx).Trim) Then cont = True
                    End If
                Else
                    cont = True
                End If
            End If
            If Not cont Then
                m_PageNumberString = Value
                For Each g As GraphicObject In Me.Objects
                    g.SetFieldValue("pages", Value)
                Next
            End If
        End Set
    End Property

    ''' <summary>
    ''' MarginVisible and ShowPageMargins read and write the same field.
    ''' </summary>
    Public Property MarginVisible() As Boolean
        Set(ByVal Value As Boolean)
            m_MarginVisible = Value
        End Set
        Get
            Return m_MarginVisible
        End Get
    End Property
    Public Overridable Property ShowPageMargins() As Boolean
        Set(ByVal value As Boolean)
            m_MarginVisible = value
        End Set
        Get
            Return m_MarginVisible
        End Get
    End Property
    Protected m_ViewStyle As ViewStyles = ViewStyles.FitToPage
    ''' <summary>
    ''' Setting the style reruns ResizePage; FitToPage recomputes zoom and origin, while Zoom leaves
    ''' them unchanged.
    ''' </summary>
    Public Overridable Property ViewStyle() As ViewStyles
        Get
            Return m_ViewStyle
        End Get
        Set(ByVal Value As ViewStyles)
            m_ViewStyle = Value
            ResizePage()
        End Set
    End Property
    Public Enum ViewStyles
        FitToPage
        Zoom
    End Enum

    Public Property AllowDebug() As Boolean
        Get
            Return m_AllowDebug
        End Get
        Set(ByVal value As Boolean)
            m_AllowDebug = value
        End Set
    End Property

    Public Property AllowMultiSelect() As Boolean
        Get
            Return m_AllowMultiSelect
        End Get
        Set(ByVal Value As Boolean)
            m_AllowMultiSelect = Value
        End Set
    End Property

    Public Property AllowObjectResize() As Boolean
        Get
            Return m_AllowObjectResize
        End Get
        Set(ByVal Value As Boolean)
            m_AllowObjectResize = Value
        End Set
    End Property

    Public Property AllowObjectMove() As Boolean
        Get
            Return m_AllowObjectMove
        End Get
        Set(ByVal Value As Boolean)
            m_AllowObjectMove = Value
        End Set
    End Property

    Public Property AllowContainerMove() As Boolean
        Get
            Return m_AllowContainerMove
        End Get
        Set(ByVal Value As Boolean)
            m_AllowContainerMove = Value
        End Set
    End Property

    ''' <summary>
    ''' Locking the surface also turns off layout changes in Surface.
    ''' </summary>
    Public Overridable Property Locked() As Boolean
        Get
            Return _Locked
        End Get
        Set(ByVal Value As Boolean)
            _Locked = Value
            Surface.AllowLayoutChanges = Not Value
        End Set
    End Property

    Protected m_AllowObjectMove As Boolean = True
    Protected m_AllowObjectResize As Boolean = True
    Protected m_AllowContainerMove As Boolean = True
    Protected m_AllowMultiSelect As Boolean = True

    Public Property IsAreaSelected() As Boolean
        Set(ByVal Value As Boolean)
            m_IsSelectRect = Value
        End Set
        Get
            Return m_IsSelectRect
        End Get
    End Property
    Private m_NonPrintingAreaColor As Color = Color.FromArgb(209, 209, 209)
    Public Overridable Property NonPrintingAreaColor() As Color
        Get
            Return m_NonPrintingAreaColor
        End Get
        Set(ByVal Value As Color)
            m_NonPrintingAreaColor = Value
        End Set
    End Property
    ''' <summary>
    ''' Forces the buffered path to rebuild its bitmap on the next paint, then requests that paint.
    ''' </summary>
    Public Sub InvalidateCanvas()
        m_InvalidateCanvas = True
        Invalidate()
    End Sub
    ''' <summary>
    ''' While updating, painting, mouse moves, resize handling and zoom timer ticks do nothing;
    ''' EndUpdate also ends any zoom countdown and repaints.
    ''' </summary>
    Public Sub BeginUpdate()
        m_Updating = True
    End Sub
    Public Sub EndUpdate()
        m_Updating = False
        bTrmRunning = False
        Invalidate()
    End Sub
    Protected m_EnableDrawingLayers As Boolean = False
    Public Property EnableDrawingLayers() As Boolean
        Get
            Return m_EnableDrawingLayers
        End Get
        Set(ByVal Value As Boolean)
            m_EnableDrawingLayers = Value
        End Set
    End Property
    Public ReadOnly Property IsEditing() As Boolean
        Get
            If Not IsNothing(SelectedObject) Then
                Return SelectedObject.IsEditing
            End If
            Return False
        End Get
    End Property
    Protected m_Updating As Boolean = False
    Protected m_Loading As Boolean = False
    Public ReadOnly Property IsUpdating() As Boolean
        Get
            Return m_Updating
        End Get
    End Property
    Public Property IsLoading() As Boolean
        Get
            Return m_Loading
        End Get
        Set(ByVal Value As Boolean)
            m_Loading = Value
        End Set
    End Property
    ''' <summary>
    ''' Page origin and size in units ConvertToPixels turns into pixels as value / 100 × dpi, so
    ''' 1100×850 becomes 1056×816 at 96 dpi; X and Y are shifted to pan and zoom.
    ''' </summary>
    Private m_SurfaceBounds As Rectangle = New Rectangle(0, 0, 1100, 850)
    Private m_SurfaceMargins As Rectangle = New Rectangle(10, 10, 1090, 840)
    Public Overridable Property SurfaceBounds() As Rectangle
        Get
            Return m_SurfaceBounds
        End Get
        Set(ByVal Value As Rectangle)
            m_SurfaceBounds = Value
        End Set
    End Property
    Public Overridable Property SurfaceMargins() As Rectangle
        Get
            Return m_SurfaceMargins
        End Get
        Set(ByVal value As Rectangle)
            ' Surface also receives the margins in 96-dpi pixels: 10 becomes 9.6 and rounds to 10,
            ' 1090 becomes 1046.4 and rounds to 1046.
            Surface.InternalSurfaceMargins = New Rectangle(CInt(value.X * 96 / 100), CInt(value.Y * 96 / 100), CInt(value.Width * 96 / 100), CInt(value.Height * 96 / 100))
            m_SurfaceMargins = value
        End Set
    End Property
#End Region

#Region "   Zoom Related Methods "

    ''' <summary>
    ''' Steps go through the Zoom setter, so they are clamped, move the origin and start the
    ''' completion timer.
    ''' </summary>
    Public Sub ZoomIn()
        Zoom += 0.05
    End Sub
    Public Sub ZoomOut()
        Zoom -= 0.05
    End Sub

    Private m_Zoom As Single = 1.0
    Private Const m_ZoomMinimum As Single = 0.1
    Private Const m_ZoomMaximum As Single = 4.0
    Private m_ZoomChanged As Boolean = False
    ''' <summary>
    ''' Clamps to 0.1–4.0 (4.2 becomes 4.0) and shifts the origin by how far the page centre moves
    ''' under the scale ratio: growth divides that shift by 1.08, shrinking divides it by 0.96 after
    ''' scaling the origin by old/new zoom.
    ''' </summary>
    Public Property Zoom() As Single
        Get
            Return m_Zoom
        End Get
        Set(ByVal Value As Single)
            If Value < m_ZoomMinimum Then Value = m_ZoomMinimum
            If Value > m_ZoomMaximum Then Value = m_ZoomMaximum
            Dim final As Single = Value
            GetPageExtents()

            Dim newZoom As Single = Value
            Dim diff As Single = newZoom / m_Zoom
            Dim rect As Rectangle = ConvertToPixels(SurfaceBounds)
            rect = ZoomRectangle(rect)
            Dim XOff As Single = rect.X + rect.Width / 2
            Dim YOff As Single = rect.Y + rect.Height / 2
            Dim ptZoomX, ptZoomY As Single
            ptZoomX = XOff / m_Zoom - (m_SurfaceBounds.X / 0.96)
            ptZoomY = YOff / m_Zoom - (m_SurfaceBounds.Y / 0.96)

            If diff >= 1 Then
                Dim newPtX, newPtY, ptDiffX, ptDiffY As Single
                newPtX = ptZoomX * diff
                newPtY = ptZoomY * diff
                ptDiffX = (newPtX) - ptZoomX
                ptDiffY = (newPtY) - ptZoomY
                m_SurfaceBounds.X = (m_SurfaceBounds.X / diff) - (ptDiffX) / 1.08
                m_SurfaceBounds.Y = (m_SurfaceBounds.Y / diff) - (ptDiffY) / 1.08
            Else
                Dim tdiff As Single = 1 / diff
                Dim newPtX, newPtY, ptDiffX, ptDiffY As Single
                newPtX = ptZoomX * tdiff
                newPtY = ptZoomY * (1 / diff)
                ptDiffX = (newPtX) - ptZoomX
                ptDiffY = (newPtY) - ptZoomY

                m_SurfaceBounds.X = (m_SurfaceBounds.X * (m_Zoom / final)) + ptDiffX / 0.96

                m_SurfaceBounds.Y = (m_SurfaceBounds.Y * (m_Zoom / final)) + ptDiffY / 0.96
            End If
            ' Stored to two decimals, so 0.333 becomes 0.33.
            m_Zoom = Math.Round(value, 2)
            If m_DragType = GripTypes.ZoomRectangle Then
                m_DragType = GripTypes.None
            End If
            ' The first change of a burst also closes the text editor and starts the completion
            ' timer.
            If Not bTrmRunning Then
                bTrmRunning = True
                Surface.CancelTextEditor(False)
                StartSurfaceUpdate()
            End If
            ' Setting Zoom style runs ResizePage, whose Zoom case leaves zoom and origin
            ' unchanged.
            ViewStyle = ViewStyles.Zoom
            m_ZoomChanged = True
            intTmrCount = 0

            InvalidateCanvas()
            RaiseEvent StatusUpdate(Me, New StatusUpdateEventArgs(StatusUpdateType.SurfaceZoomChanged, SelectedObject, String.Format("Zoom set to {0}%", CInt(m_Zoom * 100)), Nothing, m_Zoom))
        End Set
    End Property

    Public ReadOnly Property ZoomWindowRectangle() As Rectangle
        Get
            ' Width from the page's right edge to the control's right edge, with a height of 80
            ' scaled by the zoom.
            Dim windowWidth As Single = Me.Width - ((SurfaceBounds.X * 0.96) + (SurfaceBounds.Width))
            Return New Rectangle(Math.Abs(SurfaceBounds.X) * 0.96, Math.Abs(SurfaceBounds.Y) * 0.96, windowWidth, 80 * Zoom)
        End Get
    End Property
    ''' <summary>
    ''' Sets the zoom without moving the origin or raising StatusUpdate, capped at 2.0 instead of
    ''' 4.0, and starts the completion timer directly.
    ''' </summary>
    Public Property ZoomNoEvent() As Single
        Get
            Return m_Zoom
        End Get
        Set(ByVal Value As Single)
            If Value < m_ZoomMinimum Then Value = m_ZoomMinimum
            If Value > 2.0 Then Value = 2.0
            m_Zoom = Math.Round(value, 2)
            m_ZoomChanged = True
            ViewStyle = ViewStyles.Zoom
            ResizePage()
            intTmrCount = 0
            bTrmRunning = True
            tmrZoom.Enabled = True
            InvalidateCanvas()
        End Set
    End Property
    Public Sub StartSurfaceUpdate()
        bTrmRunning = True
        tmrZoom.Enabled = True
    End Sub

#End Region


#Region "   Selected Object "
    Private m_SelectedObjects As SelectedObjsCollection = New SelectedObjsCollection(Me)

    ''' <summary>
    ''' The focused object of SelectedItems; assigning the current value does nothing.
    ''' </summary>
    Public Property SelectedObject() As GraphicObject
        Get
            Return SelectedItems.FocusedObject
        End Get
        Set(ByVal Value As GraphicObject)
            If Value Is SelectedObject Then Exit Property
            SelectedItems.FocusedObject = Value
        End Set
    End Property
    Public Property SelectedItems() As SelectedObjsCollection
        Get
            Return m_SelectedObjects
        End Get
        Set(ByVal Value As SelectedObjsCollection)
            m_SelectedObjects = Value
        End Set
    End Property

    ''' <summary>
    ''' Created on first read.
    ''' </summary>
    Public Property SaveAsUtility() As SaveAsUtility
        Get
            If IsNothing(m_SaveAs) Then
                m_SaveAs = New GraphicObjects.Utility.SaveAsUtility()
            End If
            Return m_SaveAs
        End Get
        Set(ByVal Value As SaveAsUtility)
            m_SaveAs = Value
        End Set
    End Property
    ''' <summary>
    ''' MemberwiseClone makes a shallow copy, so every field except Objects, including SelectedItems
    ''' and the helpers, still refers to the original's instances; Objects gets a new collection
    ''' filled with clones of each object.
    ''' </summary>
    Public Overridable Function Clone() As Object
        Dim new_surface As DesignSurface
        new_surface = DirectCast(Me.MemberwiseClone, DesignSurface)
        new_surface.Objects = New GraphicObjectCollection(new_surface, Nothing)
        For Each graphic_object As GraphicObject In Me.Objects
            new_surface.Objects.Add(DirectCast(graphic_object.Clone(), GraphicObject))
        Next
        Return new_surface
    End Function

    ''' <summary>
    ''' The collection returns the object to focus; focus is cleared first so the setter's
    ''' same-object check cannot skip the reassignment. Errors are swallowed.
    ''' </summary>
    Public Sub SelectedSendFront()
        Try
            Dim newobj As GraphicObject = Objects.SendToFront(SelectedObject)
            SelectedItems.Clear()
            SelectedObject = Nothing
            SelectedObject = newobj
            Invalidate()
        Catch ex As Exception

        End Try
    End Sub
    Public Sub SelectedSendBack()
        Try
            Dim newobj As GraphicObject = Objects.SendToBack(SelectedObject)
            SelectedItems.Clear()
            SelectedObject = Nothing
            SelectedObject = newobj
            Invalidate()
        Catch ex As Exception

        End Try
    End Sub
    Private Function AngleToPoint(ByVal Origin As Point, ByVal Target As Point) As Single
        Target.X = Target.X - Origin.X
        Target.Y = Target.Y - Origin.Y
        Return Math.Atan2(Target.Y, Target.X) / RadConvert
    End Function

#End Region

#Region "   Static Members "
    ''' <summary>
    ''' Screen scaling of a rectangle by the current zoom; DeZoomRectangle divides instead.
    ''' </summary>
    Public Function ZoomRectangle(ByVal originalRect As Rectangle) As Rectangle
        Return New Rectangle(originalRect.X * Zoom, _
                              originalRect.Y * Zoom, _
                              originalRect.Width * Zoom, _
                              originalRect.Height * Zoom)
    End Function
    Public Function DeZoomRectangle(ByVal originalRect As Rectangle) As Rectangle
        Return New Rectangle(originalRect.X / Zoom, _
                                          originalRect.Y / Zoom, _
                              originalRect.Width / Zoom, _
                              originalRect.Height / Zoom)
    End Function
    ''' <summary>
    ''' Screen pixels to unzoomed page units; Single results are rounded into the Point, so X 100 at
    ''' zoom 1.5 becomes 67.
    ''' </summary>
    Public Function gscTogoc(ByVal gsPT As Point) As Point
        Dim rPt As Point
        rPt.X = gsPT.X / Zoom
        rPt.Y = gsPT.Y / Zoom
        Return rPt
    End Function
    Public Function gscTogoc(ByVal X As Int32, ByVal Y As Int32) As Point
        Dim rPt As Point
        rPt.X = X / Zoom
        rPt.Y = Y / Zoom
        Return rPt
    End Function
    Public Function gocTogsc(ByVal goPT As Point) As Point
        Dim rPt As Point
        rPt.X = goPT.X * Zoom
        rPt.Y = goPT.Y * Zoom
        Return rPt
    End Function
    Public Function gocTogsc(ByVal X As Int32, ByVal Y As Int32) As Point
        Dim rPt As Point
        rPt.X = X * Zoom
        rPt.Y = Y * Zoom
        Return rPt
    End Function

    ''' <summary>
    ''' Shows the tip 20 pixels below and right of the last mouse position for 2 seconds.
    ''' </summary>
    Public Sub ShowToolTip(ByVal str As String)
        ToolTip1.Show(str, Me, _MousePT.X + 20, _MousePT.Y + 20, 2000)
    End Sub
    ''' <summary>
    ''' Skipped while the control is hidden; the event is raised with no sender.
    ''' </summary>
    Public Sub UpdateStatus(ByVal str As String)
        If Not Me.Visible Then Exit Sub
        RaiseEvent StatusTextChanged(Nothing, New StatusTextEventArgs(str))
    End Sub
    Public Sub UpdateStatus2(ByVal str As String)
        If Not Me.Visible Then Exit Sub
        RaiseEvent StatusTextChanged2(Nothing, New StatusTextEventArgs(str))
    End Sub
    ''' <summary>
    ''' Uses m_HorizRes, which OnPaint sets to 96 and PrintObjects sets to the printer's DPI.
    ''' </summary>
    Public Function ConvertToHPixels(ByVal value As Single) As Single
        Return value * m_HorizRes
    End Function
    Public Function ConvertToVPixels(ByVal value As Single) As Single
        Return value * m_VertRes
    End Function
    Public Function MultiplyRectangle(ByVal rect As Rectangle, ByVal scale As Single) As Rectangle
        Return New Rectangle(rect.X * scale, rect.Y * scale, rect.Width * scale, rect.Height * scale)
    End Function
    Public Function DivideRectangle(ByVal rect As Rectangle, ByVal scale As Single) As Rectangle
        Return New Rectangle(rect.X / scale, rect.Y / scale, rect.Width / scale, rect.Height / scale)
    End Function

    ''' <summary>
    ''' Treats the values as hundredths and converts them with the current resolution: at 96 dpi,
    ''' 1100 becomes 1056.
    ''' </summary>
    Public Function ConvertToPixels(ByVal rect As Rectangle) As Rectangle
        Return New Rectangle(ConvertToHPixels(rect.X / 100), _
                             ConvertToVPixels(rect.Y / 100), _
                             ConvertToHPixels(rect.Width / 100), _
                             ConvertToVPixels(rect.Height / 100))
    End Function

    ''' <summary>
    ''' Shifts the system cursor one pixel down and right.
    ''' </summary>
    Public Sub NodgeMouse()
        Cursor.Position = New Point(Cursor.Position.X + 1, Cursor.Position.Y + 1)
    End Sub

#End Region

#Region "   Draw Objects "

    Private selectPen, selectPen2 As Pen
    Private selectBrush, selectBrush2 As SolidBrush
    Private m_DragType As GraphicObjects.Enums.GripTypes = GripTypes.None

    ''' <summary>
    ''' Crossing bands are drawn dashed with a green fill, enclosing bands solid with a blue fill.
    ''' </summary>
    Private Sub DrawSelectionRectangle(ByVal g As Graphics, ByVal selectionRect As Rectangle)
        Dim NewRect As Rectangle
        NewRect.Size = selectionRect.Size
        NewRect.X = selectionRect.X
        NewRect.Y = selectionRect.Y
        If SelectionDragHitLine Then
            g.FillRectangle(selectBrush2, NewRect)
            g.DrawRectangle(selectPen2, NewRect)
        Else
            g.FillRectangle(selectBrush, NewRect)
            g.DrawRectangle(selectPen, NewRect)

        End If
    End Sub

    Private m_MarginLineWidth As Integer = 1
    Private m_MarginColor As Color = Color.LightGray
    Private m_MarginVisible As Boolean = True
    Protected MarginPen As Pen = New Pen(m_MarginColor, 2)

    ''' <summary>
    ''' Draws the page sheet: its pixel rectangle filled with BackColor, outlined in black and given
    ''' a drop shadow. The sheet is skipped when its top-left is off-screen and its right and bottom
    ''' edges both lie beyond the control.
    ''' </summary>
    Protected Overridable Sub DrawGrid(ByVal g As Graphics)
        Dim rect As Rectangle = ConvertToPixels(SurfaceBounds)
        rect = ZoomRectangle(rect)

        Dim sw As Single = SurfaceBounds.Width * m_Zoom * 0.96 + SurfaceBounds.X * m_Zoom
        Dim sh As Single = SurfaceBounds.Height * m_Zoom * 0.96 + SurfaceBounds.Y * m_Zoom
        Dim DrawPage As Boolean = True
        If rect.X < 0 And rect.Y < 0 Then
            If sw > Me.Bounds.Width Then
                If sh > Me.Bounds.Height Then
                    DrawPage = False
                End If
            End If
        End If
        If DrawPage Then
            g.FillRectangle(New SolidBrush(Me.BackColor), rect)
            g.DrawRectangle(Pens.Black, rect)
            DrawDropShadow(g, rect)
        End If

    End Sub
    ''' <summary>
    ''' Tiles the two shadow textures along the bottom and right edges, translating each brush so
    ''' its tile lines up with the edge, then places the three corner images.
    ''' </summary>
    Public Sub DrawDropShadow(ByVal g As Graphics, ByVal bounds As Rectangle)
        ' a texture brush, repeating the shadow region bottom
        shadowDownBrush.ResetTransform()
        shadowRightBrush.ResetTransform()
        shadowDownBrush.TranslateTransform(0, bounds.Y + bounds.Height - shadowSize)
        shadowRightBrush.TranslateTransform(bounds.X + bounds.Width - shadowSize, 0)
        Dim bottomRect As New Rectangle(bounds.X + shadowSize + shadowMargin, bounds.Y + bounds.Height, bounds.Width - (shadowSize + shadowMargin), shadowSize)
        Dim rightRect As New Rectangle(bounds.X + bounds.Width, bounds.Y + shadowSize + shadowMargin, shadowSize, bounds.Height - (shadowSize + shadowMargin))

        g.FillRectangle(shadowDownBrush, bottomRect)
        g.FillRectangle(shadowRightBrush, rightRect)
        g.DrawImage(shadowTopRight, New Rectangle(bounds.X + bounds.Width, bounds.Y + shadowMargin, shadowSize, shadowSize))
        g.DrawImage(shadowDownRight, New Rectangle(bounds.X + bounds.Width, bounds.Y + bounds.Height, shadowSize, shadowSize))
        g.DrawImage(shadowDownLeft, New Rectangle(bounds.X + shadowMargin, bounds.Y + bounds.Height, shadowSize, shadowSize))

    End Sub

    Private shadowSize As Int32 = 5
    Private shadowMargin As Int32 = 2

    Private shadowDownRight As Image = My.Resources.tshadowdownright
    Private shadowDownLeft As Image = My.Resources.tshadowdownleft
    Private shadowDown As Image = My.Resources.tshadowdown
    Private shadowRight As Image = My.Resources.tshadowright
    Private shadowTopRight As Image = My.Resources.tshadowtopright
    Private shadowRightBrush As New TextureBrush(shadowRight, WrapMode.Tile)
    Private shadowDownBrush As New TextureBrush(shadowDown, WrapMode.Tile)
    ''' <summary>
    ''' Zoom countdown state: bTrmRunning is True while a zoom burst is in progress, and intTmrCount
    ''' counts timer ticks up to intTmrTotalCount before the finish events fire.
    ''' </summary>
    Protected bTrmRunning As Boolean = False 'True = zoom started, False = no zoom
    Protected intTmrCount As Int32 = 0
    Protected intTmrTotalCount As Int32 = 5

    ''' <summary>
    ''' Margins are moved by the page origin, converted to pixels and scaled by the zoom, so they
    ''' follow the page while panning and zooming.
    ''' </summary>
    Protected Overridable Sub DrawMargins(ByVal g As Graphics, ByVal scale As Single)
        If m_MarginVisible Then
            Dim r As Rectangle = SurfaceMargins
            r.X = r.X + SurfaceBounds.X
            r.Y = r.Y + SurfaceBounds.Y
            r = ConvertToPixels(r)
            r = ZoomRectangle(r)
            g.DrawRectangle(MarginPen, r)
        End If
    End Sub
    ''' <summary>
    ''' Draws the stored margins divided by the scale, without origin offset or pixel conversion.
    ''' </summary>
    Protected Overridable Sub DrawMargins2(ByVal g As Graphics, ByVal scale As Single)
        If m_MarginVisible Then
            Dim r As Rectangle = New Rectangle(m_SurfaceMargins.X / scale, m_SurfaceMargins.Y / scale, m_SurfaceMargins.Width / scale, m_SurfaceMargins.Height / scale)
            g.DrawRectangle(MarginPen, r)
        End If
    End Sub

    ''' <summary>
    ''' Printing takes its resolution from the printer graphics so pixel conversions match the
    ''' device, then hands the objects the scale, 1.04 by default.
    ''' </summary>
    Public Sub PrintObjects(ByVal g As Graphics, Optional ByVal Scale As Single = 1.04)
        m_HorizRes = CInt(g.DpiX)
        m_VertRes = CInt(g.DpiY)
        g.SmoothingMode = SmoothingMode.HighQuality
        g.CompositingQuality = CompositingQuality.AssumeLinear
        g.InterpolationMode = InterpolationMode.NearestNeighbor
        g.PixelOffsetMode = PixelOffsetMode.None
        Objects.PrintObjects(g, Scale)
    End Sub

    ''' <summary>
    ''' Freezes drawing of the window, paints synchronously through CreateGraphics, and unlocks with
    ''' 0 even if painting fails.
    ''' </summary>
    Public Sub ThrowPaintEvent()

        LockWindowUpdate(Me.Handle.ToInt32)
        Try
            OnPaint(New PaintEventArgs(Me.CreateGraphics, Me.Bounds))
        Catch ex As Exception

        End Try
        LockWindowUpdate(0)

    End Sub
    Public Sub ThrowDoneEvent(ByVal StatusText As String)
        RaiseEvent StatusUpdate(Me, New StatusUpdateEventArgs(StatusUpdateType.Done, SelectedObject, StatusText, Nothing, Nothing))
    End Sub

    Private m_HorizRes As Int32 = 300
    Private m_VertRes As Int32 = 300
    Private Const RadConvert As Double = Math.PI / 180

    ''' <summary>
    ''' True after the first release in zoom window mode, meaning the next release performs the
    ''' zoom.
    ''' </summary>
    Private m_ZoomSelectionStarted As Boolean
    Private selectionDragging As Boolean = False
    Private selectionDraggingEnd As Boolean = False
    ''' <summary>
    ''' Rubber band rectangle in control pixels, drawn while selectionDragging or IsAreaSelected is
    ''' set.
    ''' </summary>
    Private selectionRect As Rectangle

    Private SelectionStart As Point
    Private SelectionDragHitLine As Boolean

    Private Declare Function LockWindowUpdateWin32 Lib "user32" Alias "LockWindowUpdate" (ByVal hwndLock As IntPtr) As Integer
    ''' <summary>
    ''' Calls the Win32 function only on Windows NT platforms and returns 0 elsewhere.
    ''' </summary>
    Public Function LockWindowUpdate(ByVal hwndLock As Long) As Long
        If Environment.OSVersion.Platform <> PlatformID.Win32NT Then Return 0
        Return LockWindowUpdateWin32(hwndLock)
    End Function

    ''' <summary>
    ''' Paints the page, margins and objects either through the cached bitmap or directly, then the
    ''' selection decorations, the rubber band and, when enabled, the debug overlay.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        If m_Updating Then Exit Sub

        Dim startTime As Long = timeGetTime
        Dim grS As Graphics = e.Graphics

        Try
            ' Screen drawing always converts at 96 dpi; PrintObjects sets printer resolution
            ' instead.
            m_HorizRes = 96
            m_VertRes = 96
            Dim oCount As Int32 = 0
            Dim offsetRect As Rectangle = New Rectangle(HorizontalScroll.Value, VerticalScroll.Value, Width, Height)

            ' The bitmap is rebuilt only after InvalidateCanvas: the page is drawn at scroll
            ' offset plus control size and the visible part copied into _bmp, which later paints
            ' reuse. The focused object is then drawn live on top, so it updates while the cache
            ' stays unchanged.
            If UseBufferedSurface Then
                If m_InvalidateCanvas Then
                    m_InvalidateCanvas = False
                    LayoutReady = True
                    Dim fullBitmap As Bitmap = New Bitmap(offsetRect.X + Me.Width, offsetRect.Y + Me.Height)
                    Dim fullGraphics As Graphics = Graphics.FromImage(fullBitmap)
                    fullGraphics.Clear(Color.White)
                    DrawGrid(fullGraphics)
                    Dim SourceRect As Rectangle = New Rectangle(0, 0, offsetRect.Width, offsetRect.Height)
                    DrawMargins(fullGraphics, m_Zoom)
                    Objects.DrawObjects2(fullGraphics, m_Zoom, SelectedItems.FocusedObject, SurfaceBounds)
                    _bmp = New Bitmap(offsetRect.Width, offsetRect.Height)
                    Dim bufferGraphics As Graphics = Graphics.FromImage(_bmp)
                    bufferGraphics.DrawImage(fullBitmap, SourceRect, offsetRect, GraphicsUnit.Pixel)
                End If
                If Not _bmp Is Nothing Then
                    grS.DrawImageUnscaled(_bmp, offsetRect.X, offsetRect.Y)
                End If
            Else
                LayoutReady = False
                DrawGrid(grS)
                DrawMargins(grS, Zoom)
                If m_Zoom = 0 Then m_Zoom = 1
                oCount = Objects.DrawObjects(grS, m_Zoom, mUseDrawData, SurfaceBounds)
                m_ZoomChanged = False
            End If

            If UseBufferedSurface Then
                If Not IsNothing(SelectedItems.FocusedObject) Then
                    Objects.DrawOneObjects(grS, m_Zoom, SelectedItems.FocusedObject, SurfaceBounds)
                End If
            End If

            ' Selection decorations are drawn after the objects so they stay on top, with the band
            ' above them.
            SelectedItems.DrawSelectedObjects(grS, m_Zoom, SurfaceBounds)

            If selectionDragging Or IsAreaSelected Then
                DrawSelectionRectangle(grS, selectionRect)
            End If
            ' The paint counter wraps back to 1 after 9999.
            If pCount > 9999 Then pCount = 1
            pCount += 1
            DrawTimesSum += timeGetTime - startTime
            AverageDrawTime = DrawTimesSum / pCount
            ' The statistics overlay is drawn only when debugging is allowed and margins are
            ' visible.
            If m_AllowDebug AndAlso m_MarginVisible Then
                Dim t As String = String.Format("Stats: {0} ms | {1} ave ms | {2} render ms | count: {3} | buffered: {4}", (timeGetTime - startTime).ToString("000"), AverageDrawTime.ToString("000"), renderTime.ToString("000"), pCount.ToString("0000"), _
                                                m_InvalidateCanvas.ToString.ToUpper & " | " & m_DragType.ToString & " | Zoom: " & (m_Zoom * 100)) & " | " & m_SurfaceBounds.ToString & " | " & zoomMode & " | " & Zoom & "Page Objects: " & oCount
                If Not String.IsNullOrEmpty(_logs) Then
                    t &= vbCrLf & vbCrLf & "Log:" & vbCrLf & _logs
                End If
                grS.DrawString(t, SystemFonts.DefaultFont, New SolidBrush(Color.Black), offsetRect.X + 2, offsetRect.Y + 2)
            End If

        Catch exx As Exception
            Dim exstring As String = "ERROR DS.PAINT: " & vbCrLf & exx.Message & vbCrLf & exx.StackTrace
            If m_AllowDebug Then
                grS.DrawString(exstring, SystemFonts.DefaultFont, New SolidBrush(Color.DarkRed), 2, 2)
            End If
        End Try

    End Sub

    Private _logs As String
    ''' <summary>
    ''' Puts the newest message first and turns on debugging and margins so the log shows in the
    ''' overlay.
    ''' </summary>
    Public Sub AddLog(message As String)
        _logs = message & vbCrLf & _logs
        m_AllowDebug = True
        m_MarginVisible = True
    End Sub
    ''' <summary>
    ''' Set by ZoomToFit(Boolean) and consumed by the next ResizePage, which then re-renders
    ''' immediately instead of starting the zoom timer and event.
    ''' </summary>
    Private _noEventFire As Boolean = False

#End Region

#Region "   Inject New Item"
    ''' <summary>
    ''' Adds the item to Objects at (0,0), focuses it and opens an undo step. An unlocked item
    ''' enters placement mode and follows the cursor until MouseDown drops it; a locked item stays
    ''' at the origin and its undo step is committed at once. Errors are swallowed.
    ''' </summary>
    Public Sub InjectNewItem(ByVal NewObject As GraphicObject)
        Try
            If Not IsNothing(NewObject) Then
                Surface.CancelTextEditor(False)
                SelectedItems.ClearSelections(True)
                Undo_StartPoint(NewObject.Name & " added")
                Objects.Add(NewObject)
                dragOffset.X = 0
                dragOffset.Y = 0

                NewObject.SetPosition(New Point(0, 0))
                NewObject.InvalidateObject()
                m_DragType = GripTypes.PlaceNew
                m_NewObject = NewObject
                SelectedItems.FocusedObject = NewObject
                If Not NewObject.Locked Then
                    m_DragType = GripTypes.Move
                    m_NewItemAdded = True
                    Cursor = AddCursor
                Else
                    m_DragType = GripTypes.None
                    m_NewItemAdded = False
                    NewObject.InvalidateObject()
                    Invalidate()
                    Application.DoEvents()
                    Undo_CommitPoint(NewObject.Name & " added")
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Pasting several items: each is added at (0,0) and selected, the last one focused, then
    ''' NewItemAdded puts the group into placement mode. The undo step is committed straight away,
    ''' not on the drop.
    ''' </summary>
    Public Sub InjectNewItem(ByVal objs() As GraphicObject)
        If Not IsNothing(objs) Then
            If objs.Length > 0 Then
                Surface.CancelTextEditor(False)
                SelectedItems.ClearSelections(True)
                Undo_StartPoint("Pasted Items")
                For Each NewObject As GraphicObject In objs
                    Objects.Add(NewObject)
                    dragOffset.X = 0
                    dragOffset.Y = 0

                    NewObject.SetPosition(New Point(0, 0))
                    NewObject.InvalidateObject()
                    m_DragType = GripTypes.PlaceNew
                    m_NewObject = NewObject
                    SelectedItems.Add(NewObject)
                    SelectedItems.FocusedObject = NewObject
                    SelectedObject = NewObject

                Next
                m_DragType = GripTypes.None
                NewItemAdded = True
                UpdateStatus2(String.Format("Selections: {0}", SelectedItems.Count))
                objs(0).InvalidateObject()
                Invalidate()
                Application.DoEvents()
                Undo_CommitPoint("Items added")
            End If
        End If
    End Sub

#End Region

#Region "   ZoomTo"
    Private m_IsSelectRect As Boolean
    ''' <summary>
    ''' Setting True needs a focused object: placement starts, its position is stored in m_MoveFrom
    ''' and becomes the drag offset. Setting False ends placement and forgets the pending item.
    ''' </summary>
    Public Overridable Property NewItemAdded() As Boolean
        Get
            Return m_NewItemAdded
        End Get
        Set(ByVal Value As Boolean)
            m_NewItemAdded = Value
            If m_NewItemAdded Then
                m_DragType = GripTypes.PlaceNew
                m_MoveFrom = gocTogsc(SelectedObject.GetPosition)
                dragOffset.X = SelectedObject.X
                dragOffset.Y = SelectedObject.Y
            Else
                m_DragType = GripTypes.None
                m_NewObject = Nothing
            End If
        End Set
    End Property

    ''' <summary>
    ''' The next press starts a band; the first release arms the second point and the second release
    ''' zooms to it.
    ''' </summary>
    Public Sub StartZoomSelection()
        m_ZoomSelectionStarted = False
        m_DragType = GripTypes.ZoomRectangle
    End Sub
    ''' <summary>
    ''' Without a selected area this only arms zoom window mode. Otherwise it picks the zoom that
    ''' fits the band's longer side to the control and moves the origin so the band's top-left lands
    ''' at the control's top-left.
    ''' </summary>
    Public Function ZoomToSelection() As Rectangle
        If Not IsAreaSelected Then
            m_DragType = GripTypes.ZoomRectangle
            Exit Function
        End If

        Dim newSRect As Rectangle = New Rectangle(selectionRect.X / m_Zoom, _
                                                                    selectionRect.Y / m_Zoom, _
                                        selectionRect.Width / m_Zoom, _
                                        selectionRect.Height / m_Zoom)


        Dim newzoom As Single = m_Zoom
        ' A band 250 pixels wide at zoom 1 in a 1000-pixel-wide control gives 1000 / 250 × 1 =
        ' 4.0; a taller band uses the heights instead.
        If newSRect.Width >= newSRect.Height Then
            newzoom = Me.Width / selectionRect.Width
            newzoom = newzoom * m_Zoom
        Else
            newzoom = Me.Height / (selectionRect.Height)
            newzoom = newzoom * m_Zoom
        End If
        Dim rat As Single = newzoom / m_Zoom
        Dim ptZoomX As Single = selectionRect.X / m_Zoom - (m_SurfaceBounds.X * 0.96)
        Dim ptZoomY As Single = selectionRect.Y / m_Zoom - (m_SurfaceBounds.Y * 0.96)
        Dim newPtX = ptZoomX
        Dim newPtY = ptZoomY

        ' This path has its own upper limit of 6 instead of the 0.1–4.0 clamp of the Zoom
        ' property; above 6 the zoom and origin stay as they were.
        If newzoom <= 6 Then
            m_Zoom = Math.Round(newzoom, 2)
            ' The first term is always zero, so the origin becomes the band corner's page position
            ' negated and divided by 0.96. A band at X 200 with zoom 1 and origin 100 gives page
            ' point 104 and a new origin of −108, which draws that point at the control's left
            ' edge.
            m_SurfaceBounds.X = ((m_SurfaceBounds.X - m_SurfaceBounds.X) / rat) - (newPtX / (0.96 * 1))
            m_SurfaceBounds.Y = ((m_SurfaceBounds.Y - m_SurfaceBounds.Y) / rat) - (newPtY / (0.96 * 1))
        End If

        IsAreaSelected = False
        ViewStyle = ViewStyles.Zoom
        selectionDragging = False
        m_DragType = GripTypes.None
        m_ZoomChanged = True
        intTmrCount = 0
        bTrmRunning = True
        StartSurfaceUpdate()
        InvalidateCanvas()
        RaiseEvent StatusUpdate(Me, New StatusUpdateEventArgs(StatusUpdateType.SurfaceZoomChanged, SelectedObject, String.Format("Zoom set to {0}%", CInt(m_Zoom * 100)), Nothing, m_Zoom))
    End Function

    ''' <summary>
    ''' Same as ZoomToFit(), but flags ResizePage to re-render the objects immediately without the
    ''' timer or zoom event.
    ''' </summary>
    Public Function ZoomToFit(ByVal noEventFire As Boolean) As Rectangle
        _noEventFire = True
        ViewStyle = ViewStyles.FitToPage
        InvalidateCanvas()

    End Function
    Public Function ZoomToFit() As Rectangle
        ViewStyle = ViewStyles.FitToPage
        InvalidateCanvas()

    End Function
    Public ReadOnly Property ZoomIsWaitingForComplete() As Boolean
        Get
            Return bTrmRunning
        End Get
    End Property
    Public ReadOnly Property ZoomChanged() As Boolean
        Get
            Return m_ZoomChanged
        End Get
    End Property
    Public Property DrawOnlyInView As Boolean
        Get
            Return m_DrawOnlyInView
        End Get
        Set(ByVal value As Boolean)
            m_DrawOnlyInView = value
        End Set
    End Property
#End Region

#Region "   Object Actions "

    ''' <summary>
    ''' Lets the collection veto the delete and asks for confirmation when several items are
    ''' selected. The focused object and every selected item found in Objects are disposed inside an
    ''' undo step, then the selection is cleared and the host told.
    ''' </summary>
    Public Sub DeleteSelectedObject(ByVal Prompted As Boolean)
        If Not Objects.TaskRequested("delete", Me, "") Then
            Exit Sub
        End If
        Dim statusText As String = "Object deleted"
        Dim intObjects As Int32 = SelectedItems.Count
        ' Deleting multiple items, display warning message
        If intObjects > 1 And Prompted = True Then
            If MessageBox.Show("Are you sure you want to delete " & SelectedItems.Count & " page items.", "Page Item Delete", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) <> Windows.Forms.DialogResult.Yes Then
                Exit Sub
            End If
        End If
        Undo_StartPoint("Delete Item(s)")

        Try
            SelectedObject.Dispose()

        Catch ex As Exception

        End Try
        For Each o As GraphicObject In SelectedItems
            Dim i As Int32
            For i = 0 To Objects.Count - 1

                If Objects.Item(i) Is o Then
                    Objects.Item(i).Dispose()
                    Exit For
                End If
            Next
        Next
        VScrollBar1.Visible = False
        Surface.CancelTextEditor(False)
        SelectedObject = Nothing
        SelectedItems.ClearSelections(True)
        Me.Invalidate()
        Undo_CommitPoint("Delete " & CStr(intObjects) & " items")
        RaiseEvent StatusUpdate(Me, New StatusUpdateEventArgs(StatusUpdateType.ObjectDeleted, Nothing, statusText, Nothing, Nothing))
        RaiseEvent SelectionChanged(Me, New SelectionChangedEventArgs(Nothing))
        Objects.TaskComplete("delete", Me, "")
    End Sub

    ''' <summary>
    ''' Lets the collection veto, clears every selection, removes all objects and cancels pending
    ''' actions; the undo step and status event happen only when RaiseUpdateEvent is True.
    ''' </summary>
    Public Sub ClearAllObjects(Optional ByVal RaiseUpdateEvent As Boolean = True)
        Dim statusText As String = "All page items cleared"
        If Not Objects.TaskRequested("delete", Me, "") Then
            Exit Sub
        End If
        Surface.CancelTextEditor(False)

        IsAreaSelected = False
        SelectedItems.ClearSelections(True)
        SelectAll(False)
        If RaiseUpdateEvent Then Undo_StartPoint(statusText)
        Objects.Clear()
        CancelAllActions()
        Invalidate()
        If RaiseUpdateEvent Then
            Undo_CommitPoint(statusText)
            RaiseEvent StatusUpdate(Me, New StatusUpdateEventArgs(StatusUpdateType.ObjectDeleted, Nothing, statusText, Nothing, Nothing))
        End If
        Objects.TaskComplete("delete", Me, "")
    End Sub
    Public Sub ClearAllControls()
        VScrollBar1.Visible = False
    End Sub
    ''' <summary>
    ''' Replaces the selection with every object; repainting and the host events happen only when
    ''' RaiseSelectEvent is True.
    ''' </summary>
    Public Sub SelectAll(Optional ByVal RaiseSelectEvent As Boolean = True)
        SelectedItems.ClearSelections(True)
        For Each gbj As GraphicObject In Objects
            SelectedItems.Add(gbj)
        Next
        If RaiseSelectEvent Then
            Invalidate()
            RaiseEvent StatusUpdate(Me, New StatusUpdateEventArgs(StatusUpdateType.Done, SelectedObject, "Selected all " & Objects.Count & " page items", Nothing, Nothing))
            RaiseEvent SelectionChanged(Me, New SelectionChangedEventArgs(Nothing))
        End If
    End Sub

    ' Give correct behavior for both screen and print objects
    Public Sub MoveSelectedUp(ByVal Increment As Single)
        ' The increment is in scale units and is converted to pixels by Surface; locked items stay
        ' in place and positions are rounded to whole units.
        If SelectedItems.Count > 0 Then
            Dim dist As Single
            dist = Surface.GetScaleToPixel_V(Increment)
            For Each graphicObject As GraphicObject In SelectedItems
                If Not graphicObject.Locked Then
                    graphicObject.SetPosition(New Point(CInt(graphicObject.X), CInt(graphicObject.Y + -dist)))
                End If
            Next
            Me.Invalidate()
        End If
    End Sub
    Public Sub MoveSelectedDown(ByVal Increment As Single)
        If SelectedItems.Count > 0 Then
            Dim dist As Single
            dist = Surface.GetScaleToPixel_V(Increment)
            For Each graphicObject As GraphicObject In SelectedItems
                If Not graphicObject.Locked Then
                    graphicObject.SetPosition(New Point(CInt(graphicObject.X), CInt(graphicObject.Y + dist)))
                End If
            Next
            Me.Invalidate()
        End If
    End Sub
    Public Sub MoveSelectedLeft(ByVal Increment As Single)
        If SelectedItems.Count > 0 Then
            Dim dist As Single
            dist = Surface.GetScaleToPixel_H(Increment)
            For Each graphicObject As GraphicObject In SelectedItems
                If Not graphicObject.Locked Then
                    graphicObject.SetPosition(New Point(CInt(graphicObject.X + -dist), CInt(graphicObject.Y)))
                End If
            Next
            Me.Invalidate()
        End If
    End Sub
    Public Sub MoveSelectedRight(ByVal Increment As Single)
        If SelectedItems.Count > 0 Then
            Dim dist As Single
            dist = Surface.GetScaleToPixel_H(Increment)
            For Each graphicObject As GraphicObject In SelectedItems
                If Not graphicObject.Locked Then
                    graphicObject.SetPosition(New Point(CInt(graphicObject.X + dist), CInt(graphicObject.Y)))
                End If
            Next
            Me.Invalidate()
        End If
    End Sub
    Private Function ShowEditor(ByVal ThisObject As GraphicObject) As Boolean
        RaiseEvent RequestEditor(Me, ThisObject)
    End Function

#End Region

#Region "   Cancel / Actions"
    ''' <summary>
    ''' Item being placed after InjectNewItem; MouseMove keeps it focused and CancelAllActions
    ''' removes it from Objects.
    ''' </summary>
    Private m_NewObject As GraphicObject
    Public m_NewItemAdded As Boolean
    Public AllowSecondStepMove As Boolean = False
    ''' <summary>
    ''' Cancels the focused edit and forgets any pending placement, leaving the placed item in
    ''' Objects.
    ''' </summary>
    Public Sub CancelEditing()
        If Me.IsEditing Then
            Try
                Me.SelectedObject.CancelEdit()

            Catch ex As Exception

            End Try
        End If
        m_NewObject = Nothing
        m_NewItemAdded = False
    End Sub

    ''' <summary>
    ''' Lets the collection veto, then cancels editing, removes a pending item, puts a moved object
    ''' back at m_MoveFrom and resets every mode. DeleteSelectedObject runs only when the placement
    ''' flag was set without a pending item, because removing a pending item already clears the
    ''' flag.
    ''' </summary>
    Public Sub CancelAllActions()


        If Not Objects.TaskRequested("cancel", Me, "") Then
            Exit Sub
        End If
        If Me.IsEditing Then
            Me.SelectedObject.CancelEdit()
        End If
        If Not IsNothing(m_NewObject) Then
            Try
                Objects.Remove(m_NewObject)

            Catch ex As Exception

            End Try
            m_NewItemAdded = False
        End If
        If m_DragType = GripTypes.Move Then
            If Not IsNothing(SelectedObject) Then
                SelectedObject.X = m_MoveFrom.X
                SelectedObject.Y = m_MoveFrom.Y
            End If
        End If
        m_DragType = GripTypes.None
        m_ZoomSelectionStarted = False
        selectionDragging = False
        IsAreaSelected = False
        m_NewObject = Nothing
        If m_NewItemAdded Then
            DeleteSelectedObject(False)
        End If
        m_MultiHover = False
        ' Through the property, clearing the flag also resets the drag mode and pending item.
        NewItemAdded = False
        SelectedItems.ClearSelections(True)
        ClearAllControls()
        Invalidate()
        Cursor = Cursors.Default

        RaiseEvent StatusUpdate(Me, New StatusUpdateEventArgs(StatusUpdateType.CancelAll, Nothing, "", Nothing, Nothing))
        Objects.TaskComplete("cancel", Me, "")

    End Sub

    ''' <summary>
    ''' The copy gets a new id so it is distinct from the original, then enters placement mode like
    ''' any injected item.
    ''' </summary>
    Public Sub CopyAndPlaceObject()
        If Not IsNothing(SelectedObject) Then
            Dim cg As GraphicObject = SelectedObject.Clone
            cg.Id = cg.CreateNewId
            InjectNewItem(cg)
        End If
    End Sub
#End Region

#Region "  KeyDown and Double-Click"
    ''' <summary>
    ''' A double click goes only to an editing object's editor; its errors are swallowed.
    ''' </summary>
    Private Sub DesignSurface_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles Me.DoubleClick
        If IsEditing Then
            Try
                SelectedObject.Editor.DoubleClick()
            Catch ex As Exception

            End Try
        End If
    End Sub
    ''' <summary>
    ''' The scrollbar's new value is sent to the focused editor; errors, including having no focused
    ''' object, are swallowed.
    ''' </summary>
    Private Sub VScrollBar1_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) _
        Handles VScrollBar1.Scroll
        Try
            SelectedObject.Editor.Command("verticalscroll", True, e.NewValue)

        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "   Undo Methods"
    ''' <summary>
    ''' Undo boundaries are kept by the host: StartPoint before a change, CommitPoint
    ''' (Undo_SavePoint) after it, both with the focused object and a label.
    ''' </summary>
    Public Sub Undo_StartPoint(ByVal message As String)
        RaiseEvent StatusUpdate(Me, New StatusUpdateEventArgs(StatusUpdateType.Undo_StartPoint, SelectedObject, message, Nothing, Nothing))
    End Sub
    Public Sub Undo_CommitPoint(ByVal message As String)
        RaiseEvent StatusUpdate(Me, New StatusUpdateEventArgs(StatusUpdateType.Undo_SavePoint, SelectedObject, message, Nothing, Nothing))
    End Sub
#End Region

#Region "   Timer for Zoom"
    ''' <summary>
    ''' Every zoom change zeroes intTmrCount; each tick adds one until it reaches intTmrTotalCount,
    ''' then the timer stops and ZoomHistoryClear and ZoomChangedFinished are raised. With 5 ticks
    ''' the finish comes about 250 ms (50 + 5 × 40) after the last change.
    ''' </summary>
    Private Sub tmrZoom_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles tmrZoom.Elapsed
        Try
            tmrZoom.Interval = 40
        Catch ex As Exception
            Exit Sub
        End Try
        ' Stops the countdown without raising the finish events while an update is in progress.
        If m_Updating Then
            tmrZoom.Enabled = False
            Exit Sub
        End If
        If bTrmRunning And intTmrCount >= intTmrTotalCount Then
            tmrZoom.Enabled = False
            intTmrCount = 0
            UpdateStatus("Zoom complete")
            If bTrmRunning Then
                bTrmRunning = False 'stop
                RaiseEvent StatusUpdate(Me, New StatusUpdateEventArgs(StatusUpdateType.ZoomHistoryClear, SelectedObject, "", Nothing, Nothing))
                RaiseEvent StatusUpdate(Me, New StatusUpdateEventArgs(StatusUpdateType.ZoomChangedFinished, SelectedObject, "", Nothing, Nothing))
            End If
        Else
            intTmrCount += 1
        End If

    End Sub
    ''' <summary>
    ''' Asks each object to re-render for the current zoom and repaints only if any reports a
    ''' change; it also ends the zoom burst without the finish events and records the time taken.
    ''' </summary>
    Public Sub InvalidateNow()
        Dim startTime As Long = timeGetTime
        Dim needsRefresh As Boolean = False
        For Each go As GraphicObject In Objects
            If go.InvalidateZoom(m_Zoom) Then
                needsRefresh = True
            End If
        Next
        renderTime = timeGetTime - startTime
        intTmrCount = 0
        bTrmRunning = False
        If needsRefresh Then Invalidate()
    End Sub

#End Region

#Region " Resize Page / Get Page Extents "
    Private Sub DesignSurface_Resize(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles Me.Resize
        If m_Updating Then Exit Sub
    End Sub
    ''' <summary>
    ''' Page extents in pixels: the sheet (size × 0.96) grown to cover every visible object,
    ''' including those at negative coordinates, then enlarged by 4%. Page 1100×850 becomes
    ''' 1056×816; an object at X −50 width 100 gives width 1106 × 1.04 ≈ 1150 and X −52.
    ''' </summary>
    Public Function GetPageExtents() As Rectangle
        Dim r As Rectangle = New Rectangle(0, 0, SurfaceBounds.Width * 0.96, SurfaceBounds.Height * 0.96)
        Dim intLeft As Int32 = 0
        Dim intTop As Int32 = 0
        For Each gp As GraphicObject In Objects
            If gp.Visible Then
                If (gp.X + gp.Width) > r.Width Then
                    r.Width = CInt(gp.X + gp.Width)
                End If
                If gp.X < 0 Then
                    If Math.Abs(gp.X) > intLeft Then intLeft = CInt(Math.Abs(gp.X))
                End If
                If (gp.Y + gp.Height) > r.Height Then
                    r.Height = CInt(gp.Y + gp.Height)
                End If
                If gp.Y < 0 Then
                    If Math.Abs(gp.Y) > intTop Then intTop = CInt(Math.Abs(gp.Y))
                End If
            End If
        Next
        r.Width = r.Width + Math.Abs(intLeft)
        r.Height = r.Height + Math.Abs(intTop)
        r.X = -intLeft * 1.04
        r.Y = -intTop * 1.04
        r.Width = r.Width * 1.04
        r.Height = r.Height * 1.04

        Return r
    End Function
    ''' <summary>
    ''' In FitToPage style, chooses the zoom that fits the extents into the control less a 20-pixel
    ''' border, centres the page and sets the origin; in Zoom style zoom and origin are kept.
    ''' Control 1000×800 with extents 1098×849 gives zoom 0.93 and origin about (11,24).
    ''' </summary>
    Public Sub ResizePage()


        Dim newx As Int32 = 10
        Dim newy As Int32 = 10
        Dim allowUpdate As Boolean = False
        Dim r As Rectangle = GetPageExtents()

        Dim pageWidth As Int32 = r.Width
        Dim pageHeight As Int32 = r.Height
        Select Case m_ViewStyle
            Case ViewStyles.FitToPage
                ' The wider dimension fits first; if the resulting height would overflow, the
                ' height decides instead.
                If pageWidth >= pageHeight Then
                    zoomMode = "Width"
                    m_FitZoom = CSng((Me.Width - 20) / 0.96 / (pageWidth))
                    If m_FitZoom * r.Height >= (Me.Height - 20) / 0.96 Then
                        m_FitZoom = CSng((Me.Height - 20) / 0.96 / r.Height)
                        zoomMode = "Width (2)"
                    End If
                Else
                    zoomMode = "Height"
                    m_FitZoom = CSng((Me.Height - 20) / 0.96 / (pageHeight))
                End If
                newx = CInt(((((Me.Width - 20) / 0.96) - (r.Width * m_FitZoom)) + 20) / 2)
                newx = CInt(newx + (Math.Abs(r.X) * (m_FitZoom)))
                If newx < 0 Then newx = CInt(Math.Abs(newx) / 2)
                newy = (CInt((((Me.Height - 20) / 0.96) - (r.Height * m_FitZoom) + 20) / 2))
                If r.Y <> 0 Then
                    newy = CInt(newy + (Math.Abs(r.Y) * m_FitZoom))
                End If
                zoomMode &= " - " & r.ToString
                m_SurfaceBounds.X = CInt(newx / m_FitZoom)
                m_SurfaceBounds.Y = CInt(newy / m_FitZoom)
                m_Zoom = Math.Round(m_FitZoom, 2)
                allowUpdate = True
            Case ViewStyles.Zoom
        End Select

        ' Immediate re-render path used by ZoomToFit(Boolean): no timer, no text-editor cancel and
        ' no zoom event.
        If _noEventFire Then
            _noEventFire = False
            Dim needsRefresh As Boolean = False
            Dim os As GraphicObjectCollection
            os = Objects
            Dim cnt As Int32
            For Each gobj As GraphicObject In os
                If gobj.InvalidateZoom(m_Zoom) Then
                    needsRefresh = True
                End If
                cnt += 1
            Next
            intTmrCount = 0
            bTrmRunning = False
            If needsRefresh Then Invalidate()
        ElseIf allowUpdate AndAlso Not m_Updating Then

            m_ZoomChanged = True
            intTmrCount = 0
            bTrmRunning = True
            tmrZoom.Enabled = True

            Surface.CancelTextEditor(False)
            InvalidateCanvas()
            RaiseEvent StatusUpdate(Me, New StatusUpdateEventArgs(StatusUpdateType.SurfaceZoomChanged, SelectedObject, String.Format("Zoom set to {0}%", CInt(m_Zoom * 100)), Nothing, m_Zoom))

        End If
    End Sub
    ''' <summary>
    ''' Which dimension decided the fit zoom, with the extents, shown in the debug overlay.
    ''' </summary>
    Private zoomMode As String = ""
#End Region

#Region "   Multi Hover"

    ''' <summary>
    ''' Escape calls CancelTextEditor(True); Shift+Enter calls it with False and marks the key
    ''' handled.
    ''' </summary>
    Private Sub TextBox1_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
 Handles TextBox1.KeyUp
        Try
            If e.KeyCode = Keys.Escape Then
                Surface.CancelTextEditor(True)
            ElseIf e.KeyCode = Keys.Enter AndAlso e.Shift Then
                Surface.CancelTextEditor(False)
                e.Handled = True
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Calls CancelTextEditor(True), like Escape in the text boxes.
    ''' </summary>
    Private Sub LinkLabel1_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) _
        Handles LinkLabel1.LinkClicked
        Surface.CancelTextEditor(True)
    End Sub

    ''' <summary>
    ''' Calls CancelTextEditor(False), like Shift+Enter in the text boxes.
    ''' </summary>
    Private Sub LinkLabel2_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) _
        Handles LinkLabel2.LinkClicked
        Surface.CancelTextEditor(False)
    End Sub

    ''' <summary>
    ''' Same keys as the first text box: Escape passes True, Shift+Enter passes False and marks the
    ''' key handled.
    ''' </summary>
    Private Sub TextBox2_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
    Handles TextBox2.KeyUp
        Try
            If e.KeyCode = Keys.Escape Then
                Surface.CancelTextEditor(True)
            ElseIf e.KeyCode = Keys.Enter AndAlso e.Shift Then
                Surface.CancelTextEditor(False)
                e.Handled = True
            End If

        Catch ex As Exception

        End Try
    End Sub
#End Region


End Class
End Namespace
