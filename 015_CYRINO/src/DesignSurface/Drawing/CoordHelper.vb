' Finds where a line from a point inside a rectangle crosses the rectangle's border, in two ways.
' The four-argument GetNewPoint clips segment pt1–pt2 against each edge with getLineLineCollision.
' The three-argument GetNewPoint takes the angle from pt1 to pt2 and picks the side with
' GetBoundSide. It then places the point from the perpendicular distance to that side and the
' tangent of the angle to the side's normal. Angles are degrees from 0 to 360 with Y growing
' downward: 0 points right, 90 down, 180 left and 270 up. Sides are numbered 0 right, 1 bottom, 2
' left and 3 top.
Imports System.Drawing
Imports CYRINO.GraphicObjects
Imports CYRINO.GraphicObjects.Enums
Imports CYRINO.GraphicObjects.LTAttributes
Imports CYRINO.DesignSurface.LTTools
Imports CYRINO.CHelpers


Namespace DesignSurface.Drawing
Public Class CoordHelper
    ''' <summary>
    ''' Edges are tested in the order top, right, bottom, left, and the first crossing found wins.
    ''' When no edge is crossed it returns False and leaves InsertionPoint unchanged.
    ''' </summary>
    Public Shared Function GetNewPoint(pt1 As Common.POINTAPI, pt2 As Common.POINTAPI, rect As Rectangle, ByRef InsertionPoint As Common.POINTAPI) As Boolean
        ' get bounding rect
        Dim pt0 = New Common.POINTAPI(rect.X, rect.Y)
        Dim pt1Lines = New Common.POINTAPI(rect.X + rect.Width, rect.Y)
        Dim pt2Lines = New Common.POINTAPI(rect.X, rect.Y + rect.Height)
        Dim pt3Lines = New Common.POINTAPI(rect.X + rect.Width, rect.Y + rect.Height)
        Dim newPoint = New Common.POINTAPI

        If getLineLineCollision(pt1, pt2, pt0, pt1Lines, newPoint) = False Then
            If getLineLineCollision(pt1, pt2, pt1Lines, pt3Lines, newPoint) = False Then
                If getLineLineCollision(pt1, pt2, pt3Lines, pt2Lines, newPoint) = False Then
                    If getLineLineCollision(pt1, pt2, pt2Lines, pt0, newPoint) = False Then
                        Return False
                    End If
                End If
            End If
        End If
        InsertionPoint = newPoint
        Return True
    End Function

    ''' <summary>
    ''' Intersects segment p0–p1 with segment p2–p3 using cross products, and divides only at the
    ''' end. s is the cross product of the two directions. k and t are the numerators of the
    ''' positions along the first and second segment. Example: p0 (0,0), p1 (10,10), p2 (0,10) and
    ''' p3 (10,0) give s = -200, t = -100 and k = -100, so m = 0.5 and the point is (5,5).
    ''' </summary>
    Public Shared Function getLineLineCollision(p0 As Common.POINTAPI, p1 As Common.POINTAPI, p2 As Common.POINTAPI, p3 As Common.POINTAPI, ByRef InsertionPoint As Common.POINTAPI) As Boolean

        Dim p0_x1 As Point = New Point(p1.X - p0.X, p1.Y - p0.Y)
        Dim p2_x3 As Point = New Point(p3.X - p2.X, p3.Y - p2.Y)

        Dim s1_x = p1.X - p0.X
        Dim s1_y = p1.Y - p0.Y
        Dim s2_x = p3.X - p2.X
        Dim s2_y = p3.Y - p2.Y

        Dim s = (s1_x * s2_y - s2_x * s1_y)
        ' Parallel, collinear or zero-length segments give s = 0 and count as no collision.
        If s = 0 Then Return False
        Dim s_pos = s > 0

        Dim s3_x = p0.X - p2.X
        Dim s3_y = p0.Y - p2.Y

        Dim t = (s1_x * s3_y - s1_y * s3_x)
        ' t and k must share the sign of s and must not exceed it in size. Otherwise the crossing
        ' lies outside one of the two segments.
        If (t < 0) = s_pos Then Return False

        Dim k = (s2_x * s3_y - s2_y * s3_x)
        If (k < 0) = s_pos Then Return False

        If (k > s) = s_pos Or (t > s) = s_pos Then Return False

        ' collision detected
        Dim m = k / s
        ' m is the fraction along p0–p1 at which the crossing lies.
        Dim newPoint = New Common.POINTAPI(p0.X + (m * s1_x), p0.Y + (m * s1_y))
        InsertionPoint = newPoint
        Return True

    End Function

    ''' <summary>
    ''' The side comes from pt2's position, not from the angle. Example: rect (0,0,100,100), pt1
    ''' (50,50) and pt2 (150,108) give an angle of about 30, side 0 and distance 50. The offset is
    ''' 50·tan 30 ≈ 29, so the result is about (100,79).
    ''' </summary>
    Public Shared Function GetNewPoint(pt1 As Common.POINTAPI, pt2 As Common.POINTAPI, rect As Rectangle) As Common.POINTAPI
        Dim l As Single = FindLineLength(pt1, pt2)
        Dim a As Single, w As Single, h As Single
        a = GetAngleOfLineBetweenTwoPoints(pt1, pt2)

        Dim Side As Integer = GetBoundSide(a, pt2, rect, w, h)
        Dim l2 As Integer = GetBoundsLengthFromPoint(Side, pt1, rect)
        Dim ba As Single = GetSolidAngle_a(Side, a)
        Return GetBoundsPoint_SideC(Side, ba, l2, rect, a, pt1)
    End Function

    ''' <summary>
    ''' The coordinate across the side is fixed to that edge. The coordinate along the side is
    ''' inBoundsPT's value shifted by l·tan(a). fullAngle sets the direction of the shift. For
    ''' example, on the right side, angles above 270 point upward, so Y decreases.
    ''' </summary>
    Public Shared Function GetBoundsPoint_SideC(boundSide As Integer, a As Single, l As Single, rect As Rectangle, fullAngle As Single, inBoundsPT As Common.POINTAPI) As Common.POINTAPI
        Dim pt_x As Single = 0.0F
        Dim pt_y As Single = 0.0F
        Dim cb As Single = degreesToRadians(a)
        Dim cb1 As Single = CSng(l * Math.Tan(degreesToRadians(a)))
        Select Case boundSide
            Case 0
                pt_x = rect.Right
                pt_y = cb1
                If fullAngle > 270.0F Then
                    pt_y = inBoundsPT.Y - cb1
                Else
                    pt_y = inBoundsPT.Y + cb1
                End If
            ' Bottom: angles above 90 head down-left, so X decreases.
            Case 1
                pt_y = rect.Bottom
                If fullAngle > 90.0F Then
                    pt_x = inBoundsPT.X - cb1
                Else
                    pt_x = inBoundsPT.X + cb1
                End If
            Case 2
                pt_x = rect.Left
                If fullAngle > 180.0F Then
                    pt_y = inBoundsPT.Y - cb1
                Else
                    pt_y = inBoundsPT.Y + cb1
                End If
            ' Top: angles above 270 lean right of straight up, so X increases; angles below 270
            ' lean left.
            Case 3
                pt_y = rect.Top
                If fullAngle > 270.0F Then
                    pt_x = inBoundsPT.X + cb1
                Else
                    pt_x = inBoundsPT.X - cb1
                End If
        End Select
        Return New Common.POINTAPI(pt_x, pt_y)
    End Function

    ''' <summary>
    ''' Drops pt straight onto side boundSide, keeping the coordinate that runs along that side. Any
    ''' side other than 0, 1 or 2 is treated as the top.
    ''' </summary>
    Public Shared Function GetBoundsPoint_SideB(boundSide As Integer, pt As Common.POINTAPI, rect As Rectangle) As Common.POINTAPI
        Dim ptreturn As Common.POINTAPI = Nothing
        Select Case boundSide
            Case 0 ' right
                ptreturn = New Common.POINTAPI(rect.Right, pt.Y)
            Case 1 'bottom
                ptreturn = New Common.POINTAPI(pt.X, rect.Bottom)
            Case 2 'left
                ptreturn = New Common.POINTAPI(rect.Left, pt.Y)
            Case Else ' top
                ptreturn = New Common.POINTAPI(pt.X, rect.Top)
        End Select
        Return ptreturn
    End Function

    ''' <summary>
    ''' Unsigned angle between direction a and the side's outward normal, which points at 0/360 for
    ''' right, 90 for bottom, 180 for left and 270 for top. Example: side 3 with a = 300 gives 30.
    ''' </summary>
    Public Shared Function GetSolidAngle_a(boundSide As Integer, a As Single) As Single
        Dim ba As Single = 0.0F
        Select Case boundSide
            Case 0
                ' Right Side
                If a > 270.0F Then
                    ba = 360.0F - a
                Else
                    ba = a
                End If
            Case 1
                'Bottom
                If a > 90.0F Then
                    ba = a - 90.0F
                Else
                    ba = 90.0F - a
                End If

            Case 2
                ' Left
                If a > 180.0F Then
                    ba = a - 180.0F
                Else
                    ba = 180.0F - a
                End If

            Case 3
                ' Top
                If a > 270.0F Then
                    ba = a - 270.0F
                Else
                    ba = 270.0F - a
                End If
        End Select
        Return ba
    End Function

    ''' <summary>
    ''' Perpendicular distance from pt to the side, positive while pt is inside the rectangle. An
    ''' unknown side gives 0.
    ''' </summary>
    Public Shared Function GetBoundsLengthFromPoint(boundSide As Integer, pt As Common.POINTAPI, rect As Rectangle) As Single
        Dim l As Single = 0.0F
        Select Case boundSide
            Case 0
                'right side
                l = rect.Right - pt.X
            Case 1
                'bottom side
                l = rect.Bottom - pt.Y
            Case 2
                'left side
                l = pt.X - rect.Left
            Case 3
                'top side
                l = pt.Y - rect.Top
        End Select
        Return l
    End Function

    ''' <summary>
    ''' A point level with the rectangle vertically maps to left or right, and a point inside counts
    ''' as right. A point level horizontally maps to top or bottom. In a corner region, the larger
    ''' of the horizontal gap w and the vertical gap h decides, and ties go to top or bottom.
    ''' Example: rect (0,0,100,100) and pt (150,-20) give w 50 and h 20, so the side is 0. Every
    ''' point ends with a side from 0 to 3.
    ''' </summary>
    Public Shared Function GetBoundSide(a As Single, pt As Common.POINTAPI, rect As Rectangle, ByRef w As Single, ByRef h As Single) As Integer
        Dim side As Integer = -1
        If pt.Y >= rect.Y And pt.Y <= rect.Bottom Then
            If pt.X < rect.X Then
                side = 2
            Else
                side = 0
            End If
        ElseIf pt.X >= rect.X And pt.X <= rect.Right Then
            If pt.Y < rect.Y Then
                side = 3
            Else
                side = 1
            End If
        End If

        ' The corner tests need pt outside both spans, so they only ever replace -1, never a side
        ' of 0.
        If side <= 0 Then
            If pt.Y < rect.Y And pt.X < rect.X Then
                w = FindStraightLineLength(pt.X, rect.Left)
                h = FindStraightLineLength(pt.Y, rect.Top)
                If w > h Then
                    side = 2
                Else
                    side = 3
                End If
            ElseIf pt.Y < rect.Y And pt.X > rect.Right Then
                w = FindStraightLineLength(pt.X, rect.Right)
                h = FindStraightLineLength(pt.Y, rect.Top)
                If w > h Then
                    side = 0
                Else
                    side = 3
                End If
            ElseIf pt.Y > rect.Bottom And pt.X > rect.Right Then
                w = FindStraightLineLength(pt.X, rect.Right)
                h = FindStraightLineLength(pt.Y, rect.Bottom)
                If w > h Then
                    side = 0
                Else
                    side = 1
                End If
            ElseIf pt.Y > rect.Bottom And pt.X < rect.X Then
                w = FindStraightLineLength(pt.X, rect.Left)
                h = FindStraightLineLength(pt.Y, rect.Bottom)
                If w > h Then
                    side = 2
                Else
                    side = 1
                End If
            End If
        End If
        Return side
    End Function

    Public Shared Function FindStraightLineLength(l1 As Single, l2 As Single) As Single
        Dim biggerNum As Single = 0.0F
        Dim smallerNum As Single = 0.0F
        If l1 > l2 Then
            biggerNum = l1
            smallerNum = l2
        Else
            biggerNum = l2
            smallerNum = l1
        End If

        Return biggerNum - smallerNum
    End Function

    ''' <summary>
    ''' Euclidean distance, e.g. (0,0) and (3,4) give 5.
    ''' </summary>
    Public Shared Function FindLineLength(pt1 As Common.POINTAPI, pt2 As Common.POINTAPI) As Single
        Dim biggerX As Single
        Dim smallerX As Single
        If pt1.X > pt2.X Then
            biggerX = pt1.X
            smallerX = pt2.X
        Else
            biggerX = pt2.X
            smallerX = pt1.X
        End If

        Dim biggerY As Single
        Dim smallerY As Single
        If pt1.Y > pt2.Y Then
            biggerY = pt1.Y
            smallerY = pt2.Y
        Else
            biggerY = pt2.Y
            smallerY = pt1.Y
        End If

        Dim w = biggerX - smallerX
        Dim h = biggerY - smallerY
        Return CSng(Math.Sqrt(Math.Pow(w, 2) + Math.Pow(h, 2)))

    End Function

    'Returns angle of a line between two points
    ' from 0 to 360 degrees solid angle
    Public Shared Function GetAngleOfLineBetweenTwoPoints(p1 As Common.POINTAPI, p2 As Common.POINTAPI) As Single
        Dim xDiff As Single = p2.X - p1.X
        Dim yDiff As Single = p2.Y - p1.Y
        ' A point straight above p1 gives -90 here, which ToSolidAngle turns into 270.
        Dim angle As Single = CSng(Math.Atan2(yDiff, xDiff) * (180 / Math.PI))
        Return ToSolidAngle(angle)
    End Function

    Public Shared Function degreesToRadians(degrees As Single) As Single
        Return CSng((Math.PI * degrees) / 180)
    End Function

    Public Shared Function radiansToDegrees(radians As Single) As Single
        Return CSng(radians * (180 / Math.PI))
    End Function

    ''' <summary>
    ''' Negative angles gain 360, e.g. -45 becomes 315.
    ''' </summary>
    Public Shared Function ToSolidAngle(a As Single) As Single
        If a < 0 Then
            a = 180 + (180 + a)
        End If
        Return a
    End Function

End Class
End Namespace
