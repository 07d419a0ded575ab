' Renders a room diagram to a PNG file: a 290 by 310 bitmap gets a gradient background, border and
' title, then a plan view of the room's X by Y footprint and, below it, an elevation view showing
' room height, work plane and mount height. Both views draw through the Graphics field g, which
' DrawPlot creates and disposes, so they can only be called while DrawPlot is running.
' MakePlanView must run before MakeElevView because it sets mWidth, which the elevation view
' reuses so both rooms line up horizontally.
Imports System.Math
Imports System.Drawing
Imports System.Drawing.Drawing2D

Friend Class clsRoomGraphic
    Private DC As DataClass
    Private ss As SessionSettings
    Private Room As RoomEstimator

    Private gCenterY As Single
    Private gCenterX As Single
    Private LastY As Single
    Private LastX As Single
    Private gVertAngMax As Long = 1
    Private gIsFirstPlot As Boolean
    Private gScaleMax As Single

    Private gImgWidth As Integer = 290
    Private gImgHeight As Integer = 310

    Private gdScale As Integer = 261
    Private gdMaxH As Integer
    Private gdMaxV As Integer

    Private g As Graphics
    Private DashPen As New Pen(Color.FromArgb(120, 0, 0, 250))

    Private dashValues() As Single = {3, 3}

    Private PlotPen As New Pen(Color.Red, 1)

    Dim gTextFormat As New StringFormat

    Dim ObjectLine As Color = Color.FromArgb(132, 169, 255)
    Dim FixtureColor As Color = Color.Black
    Dim wpColor As Color = Color.Blue
    Dim mhColor As Color = Color.Red

    ''' <summary>
    ''' Pixel width of the room's X side, set by MakePlanView and used by MakeElevView as its room
    ''' box width and as the anchor for its side lines and labels.
    ''' </summary>
    Private mWidth As Single
    Private cols As Single
    Private rows As Single

    Private ShowFixtures As Boolean

    ''' <summary>
    ''' Fixture placement for the elevation view: point i of ElevNum is drawn at x = (ElevLeft +
    ''' ElevSpc * i) * ElevMult + Left.
    ''' </summary>
    Private ElevLeft As Single
    Private ElevSpc As Single
    Private ElevNum As Single
    Private ElevMult As Single

#Region "Public Methods"
    Public Sub DrawPlot(ByVal FileName As String, ByVal MyTitle As String, Optional ByVal ShowFixtureSymbols As Boolean = False)
        ShowFixtures = ShowFixtureSymbols
        Dim sngCenX, sngCenY As Single
        Dim sfTitle As New StringFormat
        Dim gdTitleEnd As Single = 10


        Dim MyImage As New Bitmap(gImgWidth, gImgHeight)
        g = Graphics.FromImage(MyImage)

        SetDrawQuality(g)

        Dim rectImage As New Rectangle(0, 0, gImgWidth - 1, gImgHeight - 1)

        Dim rectTitle As New RectangleF(0, 1, gImgWidth - 1, 15)

        gTextFormat.Alignment = StringAlignment.Near

        Dim sizeFx As New SizeF

        Dim SpcLeft As Single = 60
        Dim SpcRight As Single = 90
        ' rectImage.Width is 289, so PWid = 289 - (60 + 90) = 139, and each view occupies a
        ' 139-pixel square.
        Dim PWid As Integer = rectImage.Width - (SpcLeft + SpcRight)

        Dim lgpLegend As New LinearGradientBrush(rectImage, ss.gc_TopGrad,
                                                 ss.gc_BottomGrad,
                                                 LinearGradientMode.BackwardDiagonal)
        g.FillRectangle(lgpLegend, rectImage)
        Using borderPen As New Pen(ss.Color_Border)
            g.DrawRectangle(borderPen, rectImage)
        End Using

        sfTitle.Alignment = StringAlignment.Near
        Using titleBrush As New SolidBrush(ss.Color_TextTitle)
            g.DrawString(MyTitle, gdTitleFont, titleBrush, rectTitle, sfTitle)
        End Using

        ' The plan view starts at y 6 and the elevation view 19 pixels below its square, at 6 +
        ' 139 + 19 = 164.
        MakePlanView(6, SpcLeft, PWid)
        MakeElevView(6 + PWid + 19, SpcLeft, PWid)

        ' A failed save is re-raised as error 808 carrying the original description; Finally still
        ' disposes the brush, format, Graphics and bitmap either way.
        Try
            MyImage.Save(FileName, Imaging.ImageFormat.Png)
        Catch
            Err.Raise(808, "RoadwayPlot", "Error saving output(" & Err.Description & ")")
        Finally
            lgpLegend.Dispose()
            sfTitle.Dispose()
            g.Dispose()
            MyImage.Dispose()
        End Try

        g = Nothing
        MyImage = Nothing
    End Sub

#End Region

    Public Sub MakeElevView(ByVal Top As Single, ByVal Left As Single, ByVal Width As Single)
        Dim VtextTop As Single = Top
        Dim VtextLeft As Single = Left - 18
        Dim Mult As Single
        Dim WpHeight As Single
        Dim Hmult As Single
        Dim MountHeight As Single
        Dim WPLeft As Single
        Dim Ttext As String = "Elevation View"

        Dim rectPlot As New Rectangle(CInt(Left), CInt(Top), CInt(Width), CInt(Width))

        ' Vertical scale fits RoomZ into Width pixels; the horizontal size comes from mWidth
        ' instead, not from this scale.
        Mult = Width / Room.RoomZ
        WpHeight = Room.RoomX * Mult
        WpHeight = mWidth

        ' WPLeft is still zero here, so the box starts at Top and runs Width pixels down.
        Dim RoomRect As New Rectangle(CInt(Left), CInt(WPLeft + Top), CInt(WpHeight), CInt(Width))

        Dim lgp As New LinearGradientBrush(RoomRect, ss.gc_TopGradWin, ss.gc_BottomGradWin, LinearGradientMode.BackwardDiagonal)
        g.FillRectangle(lgp, RoomRect)
        g.DrawRectangle(New Pen(ObjectLine), RoomRect)

        ' Heights are measured down from the ceiling at Top. With Width 139, RoomZ 10, Workplane
        ' 2.5 and MH 8: Mult = 13.9, WPLeft = 164 + 7.5 * 13.9 = 268.25, MountHeight = 164 + 2 *
        ' 13.9 = 191.8.
        WPLeft = Top + (Room.RoomZ - Room.Workplane) * Mult
        MountHeight = Top + (Room.RoomZ - Room.MH) * Mult

        g.DrawLine(New Pen(wpColor), Left, WPLeft, Left + mWidth + 9.0!, WPLeft)
        g.DrawString("Work Plane", gdTextFont, ss.Brush_Text, Left + mWidth + 11.0!, WPLeft - 2)

        g.DrawLine(New Pen(mhColor), Left, MountHeight, Left + mWidth + 9.0!, MountHeight)
        g.DrawString("Mount Height", gdTextFont, ss.Brush_Text, Left + mWidth + 11.0!, MountHeight - 9.0!)

        Dim myCap As AdjustableArrowCap
        Dim myCustomCap As CustomLineCap
        Dim APen As Pen
        Dim CaveMid As Single
        Dim CaveOffset As Single


        If ShowFixtures = True Then
            ' Markers sit 2 pixels above the mount-height line.
            For i As Integer = 0 To ElevNum - 1
                DrawPoint((ElevLeft + ElevSpc * i) * ElevMult + Left, MountHeight - 2)
            Next
        End If

        myCap = New AdjustableArrowCap(3, 3, True)
        myCustomCap = myCap

        APen = New Pen(ss.Color_TextData)
        APen.CustomEndCap = myCustomCap
        APen.CustomStartCap = myCustomCap

        g.DrawLine(APen, Left + mWidth + 4.0!, WPLeft, Left + mWidth + 4.0!, MountHeight)

        CaveMid = Top + (WPLeft - MountHeight) / 2
        CaveOffset = (WPLeft - MountHeight) / 2

        ' This equals MountHeight plus half the gap between the two lines, minus 6 pixels to lift
        ' the text; in the example, 191.8 + 38.225 - 6 = 224.025.
        CaveMid = Top + (Room.RoomZ - Room.MH) * Mult + CaveOffset - 6.0!
        g.DrawString("Cavity Height", gdTextFont, ss.Brush_Text, Left + mWidth + 11.0!, CaveMid)

        g.DrawLine(APen, Left - 5, Top, Left - 5, Top + Width)


        g.ResetTransform()

        ' Appended in the order scale, rotate 270 degrees, translate, so text drawn at the origin
        ' lands at the translated point and reads bottom to top; the transform is reset before and
        ' after so other drawing is unaffected.
        g.ScaleTransform(1.05!, 1.05!)
        g.RotateTransform(270, MatrixOrder.Append)
        g.TranslateTransform(VtextLeft, VtextTop + Width - 10, MatrixOrder.Append)

        g.DrawString("Z: " & Room.RoomZ & DistTag, gdTextFont, ss.Brush_Text, 0, 0)

        g.ResetTransform()
        g.ScaleTransform(1.05!, 1.05!)
        g.RotateTransform(270, MatrixOrder.Append)
        g.TranslateTransform((Left / 2) - 5, Top + Width - 23, MatrixOrder.Append)
        g.DrawString(Ttext, gdTitleFont, ss.Brush_Legend, 0, 0)

        g.ResetTransform()

    End Sub

    Public Sub MakePlanView(ByVal Top As Single, ByVal Left As Single, ByVal Width As Single)
        Dim VtextTop As Single = Top
        Dim VtextLeft As Single = Left - 18
        Dim LTextTop As Single = Top
        Dim LTextLeft As Single = (Left / 2) - 5
        Dim Mult As Single
        Dim WPMult As Single
        Dim lhOff As Single
        Dim ltitle As String = "Plan View"
        Dim rectPlot As New Rectangle(CInt(Left), CInt(Top), CInt(Width), CInt(Width))

        ' The longer of RoomX and RoomY fills Width. When X is longer, lhOff pushes the box down
        ' so its bottom still meets Top + Width; for example Width 139, X 20 and Y 10 give Mult
        ' 6.95 and lhOff 69.5. Otherwise lhOff stays 0 and Y spans the full height.
        If Room.RoomX > Room.RoomY Then
            Mult = Width / Room.RoomX
            lhOff = (Room.RoomX - Room.RoomY) * Mult
        Else
            Mult = Width / Room.RoomY
        End If

        WPMult = Room.RoomX * Mult
        mWidth = WPMult
        Dim RoomRect As New Rectangle(CInt(Left), CInt(lhOff + Top), CInt(Room.RoomX * Mult), CInt(Room.RoomY * Mult))

        Dim lgp As New LinearGradientBrush(RoomRect, ss.gc_TopGradWin,
                                           ss.gc_BottomGradWin, LinearGradientMode.BackwardDiagonal)
        g.FillRectangle(lgp, RoomRect)
        g.DrawRectangle(New Pen(ObjectLine), RoomRect)


        Dim myCap As AdjustableArrowCap
        Dim myCustomCap As CustomLineCap
        Dim APen As Pen

        myCap = New AdjustableArrowCap(3, 3, True)
        myCustomCap = myCap

        APen = New Pen(ss.Color_TextData)
        APen.CustomEndCap = myCustomCap
        APen.CustomStartCap = myCustomCap

        ' The X arrow runs 5 pixels below the plot square; the Y arrow runs 5 pixels left of it
        ' and covers only the drawn box.
        g.DrawLine(APen, Left, Top + Width + 5, Left + WPMult, Top + Width + 5)
        g.DrawString("X: " & Room.RoomX & DistTag, gdTextFont, ss.Brush_Text, Left + 10, Top + Width + 7)

        g.DrawLine(APen, Left - 5, lhOff + Top, Left - 5, Top + Width)

        g.ResetTransform()

        g.ScaleTransform(1.05!, 1.05!)
        g.RotateTransform(270, MatrixOrder.Append)
        g.TranslateTransform(VtextLeft, VtextTop + Width - 10, MatrixOrder.Append)

        g.DrawString("Y: " & Room.RoomY & DistTag, gdTextFont, ss.Brush_Text, 0, 0)

        g.ResetTransform()
        g.ScaleTransform(1.05!, 1.05!)
        g.RotateTransform(270, MatrixOrder.Append)
        g.TranslateTransform(LTextLeft, LTextTop + Width - 30, MatrixOrder.Append)
        g.DrawString(ltitle, gdTitleFont, ss.Brush_Legend, 0, 0)

        g.ResetTransform()

        If ShowFixtures = True Then
            Dim fc As Integer = Room.Result.NumOfFixtures
            Dim xx As Single = Room.RoomY
            Dim yy As Single = Room.RoomX
            Dim fNum As Integer

            fNum = CInt(fc)
            If fNum <= 0 Then fNum = 1
        End If

    End Sub

    ''' <summary>
    ''' The first argument is used as the x coordinate and the second as y; the 3-pixel square has
    ''' its corner 2 pixels up and left of that point.
    ''' </summary>
    Private Sub DrawPoint(ByVal Top As Single, ByVal Left As Single)
        Try
            Dim wid As Single = 3
            Dim rect As New Rectangle(CInt(Top - (wid - 1)), CInt(Left - (wid - 1)), CInt(wid), CInt(wid))
            g.FillRectangle(New SolidBrush(FixtureColor), rect)
        Catch ex As Exception

        End Try
    End Sub


    Public Sub New(ByVal Data As DataClass, ByVal setting As SessionSettings, ByVal RoomClass As RoomEstimator)
        DC = Data
        ss = setting
        Room = RoomClass
    End Sub

End Class
