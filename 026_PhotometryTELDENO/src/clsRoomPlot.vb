' Renders a room's plan and elevation views into a PNG image, and computes viewing angles for a
' point relative to a tilted fixture. clsTilt takes a point's X, Y and Z offsets and a tilt in
' degrees, rotates the point about the X axis and turns arctangents back into degrees. Its
' horizontal angle reuses the rotated coordinates left by the vertical-angle call, so that call
' must come first. clsRoomGraphic draws into one shared Graphics object. DrawPlot creates the
' bitmap and background, then calls MakePlanView, which sets the room's pixel width, then
' MakeElevView, which reuses that width, and finally saves and disposes everything.
Imports System.Drawing
Imports System.Drawing.Drawing2D

Class clsTilt
    Dim Y2 As Single, X2 As Single, Z2 As Single
    Public X As Single, Y As Single, Z As Single
    Public TiltAngle As Single
    Private v As Single, i As Single, a As Single
    ''' <summary>
    ''' Degrees per radian. Angles are divided by it before trigonometry, and results are multiplied
    ''' by it so they come back in degrees.
    ''' </summary>
    Private Const Radian As Single = 57.2957796

    ''' <summary>
    ''' Rotates the point about the X axis by TiltAngle, keeps the result in X2, Y2 and Z2, and
    ''' returns atan(Y2 / -Z2) in degrees. With no tilt and the point (0, 1, -1), Y2 = 1 and Z2 =
    ''' -1, which gives atan(1) = 45.
    ''' </summary>
    Public Function GetVerticalAngle() As Single
        X2 = X
        Y2 = Y * Math.Cos(TiltAngle / Radian) + Z * Math.Sin(TiltAngle / Radian)
        Z2 = -Y * Math.Sin(TiltAngle / Radian) + Z * Math.Cos(TiltAngle / Radian)
        v = (Math.Atan(Y2 / (-Z2))) * Radian
        Return v
    End Function

    ''' <summary>
    ''' Reads the X2 and Y2 stored by GetVerticalAngle, so that method must run first for the same
    ''' point. A zero X2 makes the quotient infinite, and Math.Atan then gives plus or minus 90.
    ''' </summary>
    Public Function GetHorizontalAngle() As Single
        Return (Math.Atan(Y2 / X2)) * Radian
    End Function

    ''' <summary>
    ''' Uses the untilted coordinates and returns 90 minus the elevation of the point above the
    ''' horizontal plane. For (3, 4, 5) the horizontal distance is 5, atan(5/5) is 45, so the result
    ''' is 45.
    ''' </summary>
    Public Function GetIncedentAngle() As Single
        Return 90.0 - (Math.Atan(Z / (Math.Sqrt(Math.Pow(X, 2) + Math.Pow(Y, 2))))) * Radian
    End Function

    ''' <summary>
    ''' Distance from the origin. Squaring the horizontal distance undoes its square root, so (3, 4,
    ''' 5) gives sqrt(25 + 25), about 7.07.
    ''' </summary>
    Public Function GetPointLength() As Single
        Return Math.Sqrt(Math.Pow(CSng(Math.Sqrt(Math.Pow(X, 2) + Math.Pow(Y, 2))), 2) + Math.Pow(Z, 2))
    End Function

    Public Sub New()
    End Sub
End Class

''' <summary>
''' Room sizes are read from the estimator at draw time. g is valid only while DrawPlot runs,
''' because DrawPlot creates and disposes it.
''' </summary>
Class clsRoomGraphic
    Dim DC As DataClass
    Dim ss As SessionSettings
    Dim Room As RoomEstimator

    'added 20150706
    Dim gCenterY As Single
    Dim gCenterX As Single

    Dim LastY As Single
    Dim LastX As Single
    Dim gVertAngMax As Long = 1
    Dim gIsFirstPlot As Boolean
    Dim gScaleMax As Single

    ''' <summary>
    ''' Size of the output bitmap in pixels. DrawPlot derives the size of both views from the width.
    ''' </summary>
    Dim gImgWidth As Integer = 290
    Dim gImgHeight As Integer = 310
    Dim gdScale As Integer = 261

    Dim gdMaxH As Integer
    Dim gdMaxV As Integer

    Dim g As Graphics

    Dim DashPen As New Pen(Color.FromArgb(120, 0, 0, 250))
    Dim dashValues() As Single = {3, 3}
    Dim PlotPen As New Pen(Color.Red, 1)
    Dim gTextFormat As New StringFormat
    Dim ObjectLine As Color = Color.FromArgb(132, 169, 255)
    Dim FixtureColor As Color = Color.Black
    Dim wpColor As Color = Color.Blue
    Dim mhColor As Color = Color.Red

    ''' <summary>
    ''' Pixel width of the room in the plan view. MakePlanView sets it and MakeElevView reuses it,
    ''' so both views share one horizontal scale.
    ''' </summary>
    Private mWidth As Single

    Private cols As Single
    Private rows As Single
    ''' <summary>
    ''' Copied from the optional argument of DrawPlot. It decides whether fixture markers are drawn.
    ''' </summary>
    Dim ShowFixtures As Boolean
    ''' <summary>
    ''' Fixture layout for the elevation view. Marker i is placed at x = (ElevLeft + ElevSpc * i) *
    ''' ElevMult + Left.
    ''' </summary>
    Dim ElevLeft As Single
    Dim ElevSpc As Single
    Dim ElevNum As Single
    Dim ElevMult As Single

    ''' <summary>
    ''' The room views sit between a 60 px left margin and a 90 px right margin. With the 290 px
    ''' width, each view is 289 - 150 = 139 px square; the plan view starts at y 6 and the elevation
    ''' view at 6 + 139 + 19 = 164.
    ''' </summary>
    Public Sub DrawPlot(ByVal FileName As String, ByVal MyTitle As String,
                        Optional ByVal ShowFixtureSymbols As Boolean = False)
        ShowFixtures = ShowFixtureSymbols
        '=========================================================Plots the individual lines of the plot; creates the basic image
        Dim n As Bitmap
        n = New Bitmap(gImgWidth, gImgHeight)
        g = Graphics.FromImage(n)

        Dim pLeft As Single
        Dim pRight As Single

        Dim plotLft As Single
        Dim plotWdth As Integer

        Dim TitleFormat As New StringFormat

        SetDrawQuality(g)

        Dim rOuter As New Rectangle(0, 0, gImgWidth - 1, gImgHeight - 1)
        Dim rTitle As New RectangleF(0, 1, gImgWidth - 1, 15)

        gTextFormat.Alignment = StringAlignment.Near

        pLeft = 60
        pRight = 90

        plotLft = pLeft 'in pixels
        plotWdth = rOuter.Width() - (pLeft + pRight) 'in pixels
        Dim backgroundBrush As New LinearGradientBrush(rOuter,
                                             ss.gc_TopGrad, ss.gc_BottomGrad,
                                             LinearGradientMode.BackwardDiagonal)

        g.FillRectangle(backgroundBrush, rOuter)
        Using borderPen As New Pen(ss.Color_Border)
            g.DrawRectangle(borderPen, rOuter)
        End Using

        TitleFormat.Alignment = StringAlignment.Near
        Using titleBrush As New SolidBrush(ss.Color_TextTitle)
            g.DrawString(MyTitle, gdTitleFont,
                         titleBrush,
                         rTitle, TitleFormat)
        End Using


        'Now draw room views
        MakePlanView(6, plotLft, plotWdth)
        ' Must follow MakePlanView, which sets the mWidth used here.
        MakeElevView(6 + plotWdth + 19, plotLft, plotWdth)

        ' A save failure is raised again as error 808 with the original description. The Finally
        ' block still releases the brush, the format, the graphics and the bitmap.
        Try
            n.Save(FileName, Imaging.ImageFormat.Png)
        Catch
            Err.Raise(808, "RoadwayPlot", "Error saving output(" & Err.Description & ")")
        Finally
            backgroundBrush.Dispose()
            TitleFormat.Dispose()
            g.Dispose()
            n.Dispose()
        End Try
        g = Nothing
        n = Nothing
    End Sub

    Public Sub MakeElevView(ByVal Top As Single, ByVal Left As Single, ByVal Width As Single)
        Dim rTmp As Rectangle
        Dim Tit As String = "Elevation View"
        'Now draw room view
        Dim R As Rectangle = New Rectangle(Left, Top, Width, Width)
        Dim toadd As Single
        Dim RoomLength As Single
        Dim RoomWidth As Single
        Dim TP As Single
        RoomLength = Room.RoomZ

        ' Vertical scale: the room height RoomZ always fills the full view height. For example,
        ' 139 px for a room 10 units high gives 13.9 px per unit.
        TP = (Width / RoomLength)

        RoomWidth = Room.RoomX * TP

        RoomWidth = mWidth
        ' The width comes from mWidth of the plan view, so the horizontal and vertical scales can
        ' differ. toadd is still zero here.
        rTmp = New Rectangle(Left, toadd + Top, RoomWidth, Width)
        Dim roomBrush As New LinearGradientBrush(rTmp,
                                             ss.gc_TopGradWin, ss.gc_BottomGradWin,
                                             LinearGradientMode.BackwardDiagonal)
        g.FillRectangle(roomBrush, rTmp)
        g.DrawRectangle(New Pen(ObjectLine), rTmp)

        'DRAW HORIZONTAL MARKERS Mount Height and Work Plane
        toadd = Top + (Room.RoomZ - Room.Workplane) * TP
        g.DrawLine(New Pen(wpColor), Left, toadd, Left + mWidth + 9, toadd)
        g.DrawString("Work Plane", gdTextFont, ss.Brush_Text, Left + mWidth + 11, toadd - 2)

        toadd = Top + (Room.RoomZ - Room.MH) * TP
        g.DrawLine(New Pen(mhColor), Left, toadd, Left + mWidth + 9, toadd)
        g.DrawString("Mount Height", gdTextFont, ss.Brush_Text, Left + mWidth + 11, toadd - 9)

        Dim lc As CustomLineCap
        Dim cp As Pen

        ' Markers sit on the mounting-height line, because toadd was last set from MH. When
        ' ElevNum is below 1 the loop does not run.
        If ShowFixtures Then
            For Z As Integer = 0 To CInt(ElevNum - 1)
                DrawPoint((ElevLeft + ElevSpc * Z) * ElevMult + Left, toadd - 2)
            Next
        End If

        lc = New System.Drawing.Drawing2D.AdjustableArrowCap(3, 3, True)

        cp = New Pen(ss.Color_TextData)
        cp.CustomEndCap = lc
        cp.CustomStartCap = lc
        'DRAW VERTICAL MOUNT HEIGHT
        g.DrawLine(cp, Left + mWidth + 4, Top + (Room.RoomZ - Room.Workplane) * TP, Left + mWidth + 4, Top + (Room.RoomZ - Room.MH) * TP)

        Dim LP As Single
        Dim S As Single

        LP = Top + ((Top + (Room.RoomZ - Room.Workplane) * TP) - (Top + (Room.RoomZ - Room.MH) * TP)) / 2
        ' Half the pixel gap between the work-plane and mounting-height lines. Adding it to the
        ' mounting-height y, minus 6 px for the text, centres the label; lines at 27.8 and 104.25
        ' px below Top put it at Top + 60.03.
        S = ((Top + (Room.RoomZ - Room.Workplane) * TP) - (Top + (Room.RoomZ - Room.MH) * TP)) / 2

        S = Top + (Room.RoomZ - Room.MH) * TP + S - 6
        g.DrawString("Cavity Height", gdTextFont, ss.Brush_Text, Left + mWidth + 11, S)

        'ELEVATION VIEW==============================================
        g.DrawLine(cp, Left - 5, Top, Left - 5, Top + Width)

        ' Scale, rotation and translation are appended in that order, so text drawn at the origin
        ' reads bottom to top at the translated point. The final ResetTransform leaves later
        ' drawing untransformed.
        g.ResetTransform()
        g.ScaleTransform(1.05, 1.05)
        g.RotateTransform(270, MatrixOrder.Append)
        g.TranslateTransform(Left - 18, Top + Width - 10, MatrixOrder.Append)
        g.DrawString("Z: " & Room.RoomZ & DistTag, gdTextFont,
                     ss.Brush_Text, 0, 0)

        g.ResetTransform()
        g.ScaleTransform(1.05, 1.05)
        g.RotateTransform(270, MatrixOrder.Append)
        g.TranslateTransform(Left / 2 - 5, Top + Width - 23, MatrixOrder.Append)
        g.DrawString(Tit, gdTitleFont, ss.Brush_Legend, 0, 0)
        g.ResetTransform()

    End Sub

    ''' <summary>
    ''' Fits the longer of RoomX and RoomY into Width and scales the other side by the same factor.
    ''' </summary>
    Public Sub MakePlanView(ByVal Top As Single, ByVal Left As Single, ByVal Width As Single)
        'MIDDLE VERTICAL IS GOING TO BE PLAN VIEW
        Dim rTmp As Rectangle
        Dim Tit As String = "Plan View"
        'Now draw room view
        Dim R As Rectangle = New Rectangle(Left, Top, Width, Width)
        Dim toadd As Single
        Dim RoomLength As Single
        Dim RoomWidth As Single
        Dim TP As Single
        ' When the room is wider than deep, toadd moves the rectangle down so its lower edge still
        ' meets Top + Width. RoomX 40, RoomY 20 and Width 139 give TP 3.475 and an offset of 69.5
        ' px; otherwise toadd stays zero.
        If Room.RoomX > Room.RoomY Then
            RoomLength = Width
            TP = RoomLength / Room.RoomX
            toadd = (Room.RoomX - Room.RoomY) * TP
        Else
            RoomWidth = Width
            TP = RoomWidth / Room.RoomY
        End If

        RoomLength = Room.RoomX * TP
        mWidth = RoomLength

        ' Rectangle takes integers, so the scaled sizes are converted to whole pixels.
        rTmp = New Rectangle(Left, toadd + Top, Room.RoomX * TP, Room.RoomY * TP)
        Dim roomBrush As New LinearGradientBrush(rTmp,
                                             ss.gc_TopGradWin, ss.gc_BottomGradWin,
                                             LinearGradientMode.BackwardDiagonal)
        g.FillRectangle(roomBrush, rTmp)
        g.DrawRectangle(New Pen(ObjectLine), rTmp)

        Dim lc As CustomLineCap
        Dim cp As Pen
        'PLAN VIEW============================================
        lc = New System.Drawing.Drawing2D.AdjustableArrowCap(3, 3, True)


        cp = New Pen(ss.Color_TextData)
        cp.CustomEndCap = lc
        cp.CustomStartCap = lc

        ' The X dimension arrow runs 5 px below the view. The Y arrow runs 5 px left of the room
        ' and spans only the room's drawn height.
        g.DrawLine(cp, Left, Top + Width + 5, Left + RoomLength, Top + Width + 5)
        g.DrawString("X: " & Room.RoomX & DistTag, gdTextFont,
                     ss.Brush_Text,
                     Left + 10, Top + Width + 7)
        g.DrawLine(cp, Left - 5, toadd + Top, Left - 5, Top + Width)


        g.ResetTransform()
        g.ScaleTransform(1.05, 1.05)
        g.RotateTransform(270, MatrixOrder.Append)
        g.TranslateTransform(Left - 18, Top + Width - 10, MatrixOrder.Append)
        g.DrawString("Y: " & Room.RoomY & DistTag, gdTextFont,
                     ss.Brush_Text, 0, 0)
        g.ResetTransform()

        g.ScaleTransform(1.05, 1.05)
        g.RotateTransform(270, MatrixOrder.Append)
        g.TranslateTransform(Left / 2 - 5, Top + Width - 30, MatrixOrder.Append)
        g.DrawString(Tit, gdTitleFont, ss.Brush_Legend, 0, 0)

        g.ResetTransform()

        If ShowFixtures Then
            Dim TotalFix As Integer
            TotalFix = Room.Result.NumOfFixtures
            RoomWidth = Room.RoomY
            RoomLength = Room.RoomX
        End If

    End Sub

    ''' <summary>
    ''' Despite the parameter names, Top is the x coordinate and Left the y coordinate. The 3 px
    ''' square starts 2 px up and left of the point, and any exception raised while filling it is
    ''' caught and ignored.
    ''' </summary>
    Private Sub DrawPoint(ByVal Top As Single, ByVal Left As Single)

        Try
            Dim MarkerSize As Single = 3
            Dim r As Rectangle

            r = New Rectangle(Top - (MarkerSize - 1), Left - (MarkerSize - 1), 3, 3)
            g.FillRectangle(New SolidBrush(FixtureColor), r)
        Catch z As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Keeps references to the settings and the room estimator that the drawing methods read.
    ''' Nothing is drawn until DrawPlot runs.
    ''' </summary>
    Public Sub New(ByVal Data As DataClass, ByVal setting As SessionSettings, ByVal RoomClass As RoomEstimator)
        DC = Data

        ss = setting
        Room = RoomClass
    End Sub

End Class
