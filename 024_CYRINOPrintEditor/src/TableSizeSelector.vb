#Region " TableSizeEventArgs class "
'**************************************************************
'** TableSizeEventArgs class section - define a class for the
'** custom event argument
'**************************************************************
Public Class TableSizeEventArgs
    Inherits System.EventArgs

    ''' <summary>
    ''' The size handed to handlers, taken once in the constructor and only read after that; in this
    ''' control Width counts columns and Height counts rows.
    ''' </summary>
    Private m_newTableSize As Drawing.Size

    Public Sub New(ByVal newTableSize As Drawing.Size)
        m_newTableSize = newTableSize
    End Sub

    Public ReadOnly Property NewTableSize() As Drawing.Size
        Get
            Return m_newTableSize
        End Get
    End Property

End Class
#End Region

Public Class TableSizeSelector
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Cleared by CalcLocation when the control does not fit to the right of the anchor; the grid
    ''' then grows leftward and the selection is anchored to the right edge. The shown code never
    ''' sets it back to True.
    ''' </summary>
    Private DrawLeftToRight As Boolean = True
    ''' <summary>
    ''' Cleared by CalcLocation when the control does not fit below the anchor; the caption strip
    ''' then moves to the top and rows are counted upward from the bottom.
    ''' </summary>
    Private DrawTopToBottom As Boolean = True
    ''' <summary>
    ''' Set by any arrow key in ProcessCmdKey; while it is True, mouse moves and mouse leave no
    ''' longer change the selection, and the caption shows the size wherever the pointer is.
    ''' </summary>
    Private SelectingByKeyboard As Boolean = False
    ''' <summary>
    ''' Pixel height of the caption strip, set in UpdateSizingInfo to the font height plus one
    ''' spacing above and one below.
    ''' </summary>
    Private TextDisplayHeight As Integer = 0
    Private StartLocation As New Point(0, 0)
    ''' <summary>
    ''' Upper limit, in cells, for growing the grid. It stays (-1,-1) until CalcMaxSize runs, and
    ''' while it does CheckDisplaySizeIs rejects every size.
    ''' </summary>
    Private maxDisplaySize As New Size(-1, -1)
    ''' <summary>
    ''' Screen rectangle the control is placed against: CalcLocation puts the control at its Bottom,
    ''' or above its Y, and both CalcLocation and CalcMaxSize pick the screen from its bottom-left
    ''' corner.
    ''' </summary>
    Private ParentRectangle As Drawing.Rectangle

    Private m_cellSpacing As Integer = 4
    Private m_displayCellSize As Integer = 16
    ''' <summary>
    ''' Grid shown, in cells (columns by rows); the control's pixel size is derived from it by
    ''' CalcWidth and CalcHeight.
    ''' </summary>
    Private m_displaySize As New Size(8, 8)
    ''' <summary>
    ''' Current selection in cells; 0x0 means nothing is selected and the caption reads "Cancel".
    ''' </summary>
    Private m_tableSize As New Size(0, 0)
    ''' <summary>
    ''' Cap on grid growth. The default 0x0 counts as empty, which means no cap.
    ''' </summary>
    Private m_maxTableSize As New Size(0, 0)
    Private m_selectedRectColor As Color = SystemColors.Highlight
    Private m_textColor As Color = SystemColors.ControlText
    Private m_outlineRectColor As Color = SystemColors.ControlDark

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Runs after InitializeComponent so that the font is set when the caption height is
        ' measured.
        UpdateSizingInfo()
    End Sub

    Public Property CellSpacing() As Integer
        Get
            Return m_cellSpacing
        End Get
        Set(ByVal Value As Integer)
            ' Only stores the value; the caption height and the grid limit are not recomputed, and
            ' the next repaint or resize uses the new value.
            m_cellSpacing = Value
        End Set
    End Property

    Public Property DisplayCellSize() As Integer
        Get
            Return m_displayCellSize
        End Get
        Set(ByVal Value As Integer)
            m_displayCellSize = Value
        End Set
    End Property

    Public Property DisplaySize() As Drawing.Size
        Get
            Return m_displaySize
        End Get
        Set(ByVal Value As Drawing.Size)
            ' Only stores the value; UpdateDisplayAndSelectedSize resizes the control after it
            ' sets this.
            m_displaySize = Value
        End Set
    End Property

    ''' <summary>
    ''' Changed only through UpdateTableSize and UpdateDisplayAndSelectedSize, which never let it
    ''' exceed DisplaySize.
    ''' </summary>
    Public ReadOnly Property TableSize() As Drawing.Size
        Get
            Return m_tableSize
        End Get
    End Property

    Public Property MaxTableSize() As Drawing.Size
        Get
            Return m_maxTableSize
        End Get
        Set(ByVal Value As Drawing.Size)
            m_maxTableSize = Value
            ' Re-clamps maxDisplaySize right away, so the new cap applies to the next attempt to
            ' grow the grid.
            CalcMaxSize()
        End Set
    End Property

    Public Property SelectedRectColor() As Color
        Get
            Return m_selectedRectColor
        End Get
        Set(ByVal Value As Color)
            m_selectedRectColor = Value
        End Set
    End Property

    Public Property TextColor() As Color
        Get
            Return m_textColor
        End Get
        Set(ByVal Value As Color)
            m_textColor = Value
        End Set
    End Property

    Public Property OutlineRectColor() As Color
        Get
            Return m_outlineRectColor
        End Get
        Set(ByVal Value As Color)
            m_outlineRectColor = Value
        End Set
    End Property

#Region " 'TableSizeChanged', 'TableSizeSelectedOK' and  'TableSizeSelectedCancel' events (select sub-section for hot-keys) "
    'NOTE: all of these events need to be called in their respective 'Onxxxx'
    'member (described in the event-calling methods region)
    'Remember to use the Shadows keyword when adding this event to a form!
    'When a change is made to the events, remember to update the help file!

    'define the event handler delegates

    Public Delegate Sub TableSizeChangedEventHandler(ByVal sender As Object, ByVal e As TableSizeEventArgs)

    Public Delegate Sub TableSizeSelectedOKEventHandler(ByVal sender As Object, ByVal e As TableSizeEventArgs)

    Public Delegate Sub TableSizeSelectedCancelEventHandler(ByVal sender As Object, ByVal e As EventArgs)

    'define the events that use the delegates

    Public Event TableSizeChanged As TableSizeChangedEventHandler

    Public Event TableSizeSelectedOK As TableSizeSelectedOKEventHandler

    Public Event TableSizeSelectedCancel As TableSizeSelectedCancelEventHandler

#End Region

#Region " Event-calling methods "

    ''' <summary>
    ''' The argument is built from m_tableSize when the event is raised, so handlers see the size
    ''' that was just accepted.
    ''' </summary>
    Protected Overridable Sub OnTableSizeChanged()
        'Invokes the delegates
        RaiseEvent TableSizeChanged(Me, New TableSizeEventArgs(m_tableSize))
    End Sub

    Protected Overridable Sub OnTableSizeSelectedOK()
        'Invokes the delegates
        RaiseEvent TableSizeSelectedOK(Me, New TableSizeEventArgs(m_tableSize))
    End Sub

    Protected Overridable Sub OnTableSizeSelectedCancel()
        'Invokes the delegates
        RaiseEvent TableSizeSelectedCancel(Me, New EventArgs)
    End Sub

#End Region

    Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
        ' Leaving the control clears the selection so the caption falls back to "Cancel", unless
        ' the keyboard is driving the selection.
        If (SelectingByKeyboard = False) Then
            UpdateTableSize(New Drawing.Size(0, 0))
        End If
    End Sub

    ''' <summary>
    ''' Dragging with a button held past the grid's growing edge adds one cell per move event; after
    ''' that, the cell under the pointer sets the selection. Both candidates go to
    ''' UpdateDisplayAndSelectedSize, which accepts or rejects them.
    ''' </summary>
    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
        If (SelectingByKeyboard) Then
            Exit Sub
        End If

        ' A working copy; growth past maxDisplaySize is refused later by CheckDisplaySizeIs, not
        ' here.
        Dim displaySz As Drawing.Size = DisplaySize

        If e.Button = MouseButtons.Left OrElse e.Button = MouseButtons.Right Then

            If DrawLeftToRight Then

                ' The pixel where the last column's pitch ends, e.g. 8 columns × 20 = 160 with the
                ' default sizes.
                If e.X >= ((DisplaySize.Width * (DisplayCellSize + CellSpacing))) Then
                    displaySz.Width = displaySz.Width + 1
                End If
            ElseIf e.X <= CellSpacing Then
                displaySz.Width = displaySz.Width + 1
            End If

            If DrawTopToBottom Then

                If e.Y >= ((DisplaySize.Height * (DisplayCellSize + CellSpacing))) Then
                    displaySz.Height = displaySz.Height + 1
                End If
            ElseIf (Not OverCancelRect(e.Y)) AndAlso (e.Y <= (TextDisplayHeight + CellSpacing)) Then
                displaySz.Height = displaySz.Height + 1
            End If
        End If

        ' Stays 0x0 when the pointer is over the caption, so hovering there clears the selection.
        Dim tblSz As New Drawing.Size(0, 0)

        If (Not OverCancelRect(e.Y)) Then

            If DrawLeftToRight Then
                ' With spacing 4 and cell 16, X=30 gives 30\20 = 1, and the remainder 10 is past
                ' the spacing, so 2 columns.
                tblSz.Width = (e.X \ (CellSpacing + DisplayCellSize)) + CInt(IIf((((e.X Mod (CellSpacing + DisplayCellSize)) - CellSpacing) > 0), 1, 0))
            Else
                ' The mirrored case measures from the right edge with the same rule, e.g. a width
                ' of 165 and X=135 give 30\20 = 1 plus 1 for the remainder 10, so 2 columns.
                tblSz.Width = ((Me.ClientRectangle.Width - e.X) \ (CellSpacing + DisplayCellSize)) + CInt(IIf((((Me.ClientRectangle.Width - e.X) Mod (CellSpacing + DisplayCellSize) - CellSpacing) > 0), 1, 0))
            End If

            If DrawTopToBottom Then
                ' Same rule as the columns: the count of whole pitches, plus one when the pointer
                ' is past the spacing into the next cell.
                tblSz.Height = (e.Y \ (CellSpacing + DisplayCellSize)) + CInt(IIf((((e.Y Mod (CellSpacing + DisplayCellSize)) - CellSpacing) > 0), 1, 0))
            Else
                ' Rows are counted up from the bottom edge, e.g. bottom 200 and Y=170 give 30\20 =
                ' 1.
                Dim cellNum As Integer = (Me.ClientRectangle.Bottom - e.Y) \ (CellSpacing + DisplayCellSize)
                ' Here any nonzero remainder adds a row, without subtracting the spacing first.
                Dim remainder As Integer = CInt(IIf((((Me.ClientRectangle.Bottom - e.Y) Mod (CellSpacing + DisplayCellSize)) > 0), 1, 0))
                tblSz.Height = cellNum + remainder
            End If

        End If

        UpdateDisplayAndSelectedSize(displaySz, tblSz)
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseUp(e)

        ' Releasing over the caption strip cancels. Elsewhere a release with any button except the
        ' right one confirms.
        If OverCancelRect(e.Y) Then
            'call the event
            Debug.WriteLine("size picker: CANCELLED!")
            OnTableSizeSelectedCancel()
        Else
            'call the event
            Debug.WriteLine("size picker: OK!")
            If e.Button <> MouseButtons.Right Then
                OnTableSizeSelectedOK()
            End If
        End If
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' With no columns or no rows there is nothing to draw, so the background is left as it is.
        If DisplaySize.Width <= 0 Then
            Exit Sub
        End If

        If DisplaySize.Height <= 0 Then
            Exit Sub
        End If

        Dim outlinePen As New Pen(OutlineRectColor)
        Dim selectedBrush As New SolidBrush(SelectedRectColor)
        Dim textBrush As New SolidBrush(TextColor)

        Dim g As Graphics = e.Graphics
        ' The frame is drawn into an off-screen bitmap and copied to the screen in one DrawImage
        ' call.
        Dim bmp As Bitmap = New Bitmap(Me.ClientRectangle.Width, Me.ClientRectangle.Height)

        'Get a graphics object from the new image
        Dim tmpG As Graphics = Graphics.FromImage(bmp)

        tmpG.Clear(Me.BackColor)

        ' Width and height are one less so that the right and bottom edges of the border fall
        ' inside the client area.
        Dim rect As Drawing.Rectangle = New Drawing.Rectangle(Me.ClientRectangle.X, Me.ClientRectangle.Y, Me.ClientRectangle.Width - 1, Me.ClientRectangle.Height - 1)

        tmpG.DrawRectangle(outlinePen, rect)

        rect.X = 0
        rect.Y = 0
        rect.Width = DisplayCellSize
        rect.Height = DisplayCellSize

        Me.RectangleToClient(rect)

        ' The highlighted cells form a half-open range. In mirrored mode the range ends at the far
        ' edge, e.g. 8 columns and a selection of 3 give columns 5 to 7.
        Dim tbleXstart As Integer = CInt(IIf(DrawLeftToRight, 0, DisplaySize.Width - TableSize.Width))
        Dim tbleXend As Integer = CInt(IIf(DrawLeftToRight, TableSize.Width, DisplaySize.Width))
        Dim tbleYstart As Integer = CInt(IIf(DrawTopToBottom, 0, DisplaySize.Height - TableSize.Height))
        Dim tbleYend As Integer = CInt(IIf(DrawTopToBottom, TableSize.Height, DisplaySize.Height))

        rect.X = CellSpacing
        ' In the bottom-up layout the grid starts below the caption strip.
        rect.Y = CInt(CellSpacing + IIf(DrawTopToBottom, 0, TextDisplayHeight))

        Dim iY As Integer = 0

        Do While iY < DisplaySize.Height
            Dim iX As Integer = 0

            Do While iX < DisplaySize.Width

                If iY >= tbleYstart AndAlso iY < tbleYend AndAlso iX >= tbleXstart AndAlso iX < tbleXend Then
                    ' The fill comes before the outline so the border stays visible on selected
                    ' cells.
                    tmpG.FillRectangle(selectedBrush, rect)
                End If

                tmpG.DrawRectangle(outlinePen, rect)
                rect.Offset(DisplayCellSize + CellSpacing, 0)
                iX = iX + 1
            Loop

            rect.X = CellSpacing
            rect.Y = rect.Y + (CellSpacing + DisplayCellSize)
            iY = iY + 1
        Loop

        'now the text section
        rect.X = 0
        rect.Width = Me.ClientRectangle.Width

        If DrawTopToBottom Then
            ' The caption starts below the last row, e.g. 8 rows × 20 + 4 = 164; the separator is
            ' drawn on that line and the text box moves down 1 pixel to clear it.
            rect.Y = (CellSpacing + DisplayCellSize) * DisplaySize.Height + CellSpacing
            rect.Height = TextDisplayHeight
            tmpG.DrawLine(outlinePen, 0, rect.Top, rect.Width, rect.Top)
            rect.Y = rect.Y + 1
        Else
            rect.Y = 0
            rect.Height = TextDisplayHeight
            ' With the caption on top, the separator sits at the caption's lower edge.
            tmpG.DrawLine(outlinePen, 0, TextDisplayHeight, Me.ClientRectangle.Width, TextDisplayHeight)
        End If

        Dim format As New StringFormat()

        format.LineAlignment = StringAlignment.Center
        format.Alignment = StringAlignment.Center

        tmpG.DrawString(GetTablePropText(), Me.Font, textBrush, rect, format)

        g.DrawImage(bmp, 0, 0)

        ' Each of the pens, brushes, the format and the bitmap is created anew on every paint, so
        ' each is disposed here.
        tmpG.Dispose()
        format.Dispose()
        outlinePen.Dispose()
        selectedBrush.Dispose()
        textBrush.Dispose()
        bmp.Dispose()
    End Sub

    ''' <summary>
    ''' Arrow keys move the selection's growing edge. A key pointing the way the grid grows enlarges
    ''' the selection, and the opposite key shrinks it. The key is always passed on to the base, and
    ''' its result is returned.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        Dim NewTableSize As Drawing.Size = TableSize
        Dim NewDisplaySize As Drawing.Size = DisplaySize

        Select Case keyData
            Case Windows.Forms.Keys.Up, Windows.Forms.Keys.Down
                If (((keyData = Windows.Forms.Keys.Down) AndAlso (DrawTopToBottom)) OrElse ((keyData = Windows.Forms.Keys.Up) AndAlso (DrawTopToBottom = False))) Then

                    ' When the selection already fills every row, the grid itself grows by a row
                    ' too. If that growth is refused at the limit, the taller selection is refused
                    ' along with it.
                    If NewTableSize.Height = NewDisplaySize.Height Then
                        NewDisplaySize.Height = NewDisplaySize.Height + 1
                        NewTableSize.Height = NewTableSize.Height + 1

                        ' Growing from an empty selection selects a whole cell rather than a
                        ' zero-width strip.
                        If NewTableSize.Width = 0 Then
                            NewTableSize.Width = 1
                        End If

                        UpdateDisplayAndSelectedSize(NewDisplaySize, NewTableSize)
                    Else
                        NewTableSize.Height = NewTableSize.Height + 1

                        If NewTableSize.Width = 0 Then
                            NewTableSize.Width = 1
                        End If

                        UpdateTableSize(NewTableSize)
                    End If
                Else

                    ' Shrinking stops at zero. Reaching zero rows also clears the columns so the
                    ' selection is fully empty, never N×0.
                    If NewTableSize.Height > 0 Then
                        NewTableSize.Height = NewTableSize.Height - 1

                        If NewTableSize.Height = 0 Then
                            NewTableSize.Width = 0
                        End If

                        UpdateTableSize(NewTableSize)
                    End If
                End If

                SelectingByKeyboard = True

            Case Windows.Forms.Keys.Right, Windows.Forms.Keys.Left
                If (((keyData = Windows.Forms.Keys.Right) AndAlso (DrawLeftToRight)) OrElse ((keyData = Windows.Forms.Keys.Left) AndAlso (DrawLeftToRight = False))) Then

                    ' Unlike the vertical case, both branches go through
                    ' UpdateDisplayAndSelectedSize, which leaves the grid unchanged when its size
                    ' did not change.
                    If NewTableSize.Width = NewDisplaySize.Width Then
                        NewDisplaySize.Width = NewDisplaySize.Width + 1
                    End If

                    NewTableSize.Width = NewTableSize.Width + 1

                    If NewTableSize.Height = 0 Then
                        NewTableSize.Height = 1
                    End If

                    UpdateDisplayAndSelectedSize(NewDisplaySize, NewTableSize)
                Else

                    If NewTableSize.Width > 0 Then
                        NewTableSize.Width = NewTableSize.Width - 1

                        If NewTableSize.Width = 0 Then
                            NewTableSize.Height = 0
                        End If

                        UpdateTableSize(NewTableSize)
                    End If

                End If

                SelectingByKeyboard = True

        End Select

        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Protected Overrides Sub SetBoundsCore(ByVal x As Integer, ByVal y As Integer, ByVal w As Integer, ByVal h As Integer, ByVal bs As System.Windows.Forms.BoundsSpecified)
        Debug.WriteLine("SetBoundsCore...")
        ' The requested width and height are ignored. The size always comes from DisplaySize, so
        ' the layout or designer cannot stretch the control; only the position is passed through.
        MyBase.SetBoundsCore(x, y, CalcWidth(), CalcHeight(), bs)
    End Sub

#Region " Private helper methods "

    ''' <summary>
    ''' Measures the room from the control's screen edge to the edge of the working area in each
    ''' drawing direction, turns it into whole cells, and then clamps the result by MaxTableSize
    ''' when that is not 0x0.
    ''' </summary>
    Private Sub CalcMaxSize()
        Dim currentScreen As Screen = Screen.FromPoint(New Point(ParentRectangle.X, ParentRectangle.Bottom))
        Dim parentRect As Drawing.Rectangle = RectangleToScreen(Me.ClientRectangle)
        ' Left to right, the room runs from the control's left edge to the working area's right
        ' edge. Mirrored, it runs from the control's right edge back to the working area's left
        ' edge.
        Dim screenWidth As Integer = CInt(IIf(DrawLeftToRight, Math.Abs(currentScreen.WorkingArea.Right - parentRect.Left), Math.Abs(parentRect.Left + parentRect.Width - currentScreen.WorkingArea.X)))
        Dim screenHeight As Integer = CInt(IIf(DrawTopToBottom, Math.Abs(currentScreen.WorkingArea.Bottom - parentRect.Top), Math.Abs(parentRect.Bottom - currentScreen.WorkingArea.Y)))

        ' With 1000 pixels free, spacing 4 and cell 16: (1000-4)/20 = 49.8, so 49 columns.
        maxDisplaySize.Width = (screenWidth - CellSpacing) \ (DisplayCellSize + CellSpacing)
        ' The height subtracts the caption strip before dividing by the cell pitch.
        maxDisplaySize.Height = (screenHeight - TextDisplayHeight) \ (DisplayCellSize + CellSpacing)

        ' Size.IsEmpty holds only when both dimensions are 0, so a cap like (10,0) still clamps
        ' the rows to 0.
        If Not MaxTableSize.IsEmpty Then
            If maxDisplaySize.Width > MaxTableSize.Width Then
                maxDisplaySize.Width = MaxTableSize.Width
            End If

            If maxDisplaySize.Height > MaxTableSize.Height Then
                maxDisplaySize.Height = MaxTableSize.Height
            End If
        End If
    End Sub

    Private Function CheckDisplaySizeIs(ByVal sizeToCheck As Drawing.Size) As Boolean
        ' A size passes only if neither dimension exceeds maxDisplaySize; equal values pass.
        If (((sizeToCheck.Width > maxDisplaySize.Width) OrElse (sizeToCheck.Height > maxDisplaySize.Height))) Then
            Return False
        Else
            Return True
        End If
    End Function

    Private Function CalcHeight() As Integer
        ' E.g. with 8 rows: 8 × 20 + 4 + the caption height.
        Return ((CellSpacing + DisplayCellSize) * DisplaySize.Height + CellSpacing + TextDisplayHeight)
    End Function

    ''' <summary>
    ''' Places the control below the anchor, aligned to its left. It flips to the other side and
    ''' clears the direction flag on an axis that would run past the screen's Bounds, which here
    ''' include the taskbar area, unlike CalcMaxSize.
    ''' </summary>
    Private Sub CalcLocation()
        Dim currentScreen As Screen = Screen.FromPoint(New Point(ParentRectangle.X, ParentRectangle.Bottom))
        Dim screenLeft As Integer = currentScreen.Bounds.X
        Dim screenTop As Integer = currentScreen.Bounds.Y
        Dim screenRight As Integer = currentScreen.Bounds.X + currentScreen.Bounds.Width
        Dim screenBottom As Integer = currentScreen.Bounds.Y + currentScreen.Bounds.Height
        Dim ctlWidth As Integer = CalcWidth()
        Dim ctlHeight As Integer = CalcHeight()

        If ((ParentRectangle.X + ctlWidth) <= screenRight) Then

            ' Keeps the left edge from starting left of the screen.
            If (ParentRectangle.X < screenLeft) Then
                StartLocation.X = screenLeft
            Else
                StartLocation.X = ParentRectangle.X
            End If
        Else
            DrawLeftToRight = False
            ' Right-aligns the control with the anchor so it grows leftward from there.
            StartLocation.X = ParentRectangle.Right - ctlWidth
        End If

        If ((ParentRectangle.Bottom + ctlHeight) <= screenBottom) Then
            StartLocation.Y = ParentRectangle.Bottom
        Else
            DrawTopToBottom = False
            ' Places the control above the anchor so its bottom meets the anchor's top.
            StartLocation.Y = ParentRectangle.Y - ctlHeight
        End If

        Me.Location = StartLocation
    End Sub

    Private Function CalcWidth() As Integer
        ' The extra pixel holds the outer border, e.g. 8 × 20 + 4 + 1 = 165.
        Return ((CellSpacing + DisplayCellSize) * DisplaySize.Width + CellSpacing + 1)
    End Function

    Private Function GetTablePropText() As String
        Dim tableText As String = "Cancel"
        Dim mpos As Point = Windows.Forms.Cursor.Position

        mpos = Me.PointToClient(mpos)

        ' AndAlso binds tighter than OrElse, so keyboard mode alone is enough. Otherwise the
        ' pointer must be within the control horizontally and off the caption.
        If (SelectingByKeyboard = True) OrElse ((mpos.X >= Me.ClientRectangle.Left) AndAlso (mpos.X <= Me.ClientRectangle.Right)) AndAlso (OverCancelRect(mpos.Y) = False) Then

            ' A size is shown only when both dimensions are positive; otherwise the caption stays
            ' "Cancel".
            If TableSize.Width > 0 Then

                If TableSize.Height > 0 Then
                    tableText = String.Format("{0:d} Rows, {1:d} Columns", TableSize.Height, TableSize.Width)
                End If
            End If
        End If

        Return tableText
    End Function

    ''' <summary>
    ''' Tests only Y. Top-down, the caption lies below the grid from pitch × rows + spacing + 1
    ''' downward; bottom-up, it is the band from the top down to TextDisplayHeight.
    ''' </summary>
    Private Function OverCancelRect(ByVal MousePosY As Integer) As Boolean
        Dim overCancel As Boolean

        overCancel = ((MousePosY >= ((CellSpacing + DisplayCellSize) * DisplaySize.Height + CellSpacing + 1)) AndAlso (MousePosY <= TextDisplayHeight))

        Dim TopOrBottom As Boolean

        If DrawTopToBottom Then
            TopOrBottom = (MousePosY >= ((CellSpacing + DisplayCellSize) * DisplaySize.Height + CellSpacing + 1))
        Else
            TopOrBottom = MousePosY <= TextDisplayHeight
        End If

        Return TopOrBottom
    End Function

    ''' <summary>
    ''' Two independent steps share one repaint. First the grid is resized when the candidate is
    ''' within the limit. Then the selection is taken when it differs from the current one and fits
    ''' the grid as it now stands, and TableSizeChanged is raised.
    ''' </summary>
    Private Sub UpdateDisplayAndSelectedSize(ByVal newDisplaySize As Drawing.Size, ByVal newTableSize As Drawing.Size)
        Dim repaint As Boolean = False

        If CheckDisplaySizeIs(newDisplaySize) Then
            repaint = True
            DisplaySize = newDisplaySize
            Me.Size = New Drawing.Size(CalcWidth(), CalcHeight())

            ' In a mirrored layout CalcLocation places the control by subtracting its size from
            ' the anchor, so it is run again after a resize to keep the control against the
            ' anchor.
            If ((DrawLeftToRight = False) OrElse (DrawTopToBottom = False)) Then
                CalcLocation()
            End If
        End If

        If newTableSize <> TableSize Then

            If newTableSize.Width <= DisplaySize.Width AndAlso newTableSize.Height <= DisplaySize.Height Then
                repaint = True
                m_tableSize = newTableSize
                OnTableSizeChanged()
            End If
        End If

        If repaint Then
            Me.Invalidate()
        End If
    End Sub

    Private Sub UpdateSizingInfo()
        ' Computed first because CalcLocation, through CalcHeight, and CalcMaxSize both read
        ' TextDisplayHeight.
        TextDisplayHeight = CInt(Me.Font.GetHeight()) + (CellSpacing * 2)
        CalcLocation()
        CalcMaxSize()
    End Sub

    ''' <summary>
    ''' Changes only the selection, never the grid. It raises the event and repaints only when the
    ''' new size differs and fits inside DisplaySize.
    ''' </summary>
    Private Sub UpdateTableSize(ByVal newTableSize As Drawing.Size)
        If newTableSize <> TableSize Then

            If newTableSize.Width <= DisplaySize.Width AndAlso newTableSize.Height <= DisplaySize.Height Then
                m_tableSize = newTableSize
                OnTableSizeChanged()
                Me.Invalidate()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Forwards the control's own MouseMove event to the OnMouseMove override.
    ''' </summary>
    Private Sub TableSizeSelector_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        'call the mousemove event
        OnMouseMove(e)
    End Sub

#End Region

End Class
