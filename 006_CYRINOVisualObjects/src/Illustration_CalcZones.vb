''' <summary>
''' Keeps calculation zones keyed by entity ID, each with a plane normal and shown and perpendicular
''' flags. AddCalcZone appends zones, and the ID lookups scan linearly so the first match wins.
''' HideCalcZonesByViewingAngle builds a view direction from the illustration's angles. It marks
''' each zone perpendicular when its normal's dot product with that direction is near zero.
''' </summary>
Public Class Illustration_CalcZones
    ''' <summary>
    ''' Only the first CalcZoneCount entries are valid; after New or Clear the array still has one
    ''' empty slot while the count is 0.
    ''' </summary>
    Public CalcZones() As CalcZone

    Public CalcZoneCount As Integer = 0
    Public Structure CalcZone
        Public EntityID As Integer
        Public isPlanar As Boolean
        Public Normal As CYRINO.DesignSurface.Drawing.Common.type_3D
        Public isShown As Boolean
        Public isPerp As Boolean
    End Structure

    Sub New()
        ReDim Me.CalcZones(0)
    End Sub

    Public Sub AddCalcZone(ByVal EntityID As Integer, ByVal isPlanar As Boolean, ByVal Normal As CYRINO.DesignSurface.Drawing.Common.type_3D)
        Dim cz As New CalcZone
        cz.EntityID = EntityID
        cz.isPlanar = isPlanar
        cz.Normal = Normal
        cz.isShown = True
        ' The array grows by one and is copied on each add. For example, with two zones it becomes
        ' length 3 and the new zone goes to index 2.
        ReDim Preserve CalcZones(Me.CalcZoneCount)
        CalcZones(CalcZoneCount) = cz
        CalcZoneCount += 1
    End Sub

    Public Sub Clear()
        ReDim Me.CalcZones(0)
        Me.CalcZoneCount = 0
    End Sub

    Public Function Clone() As Illustration_CalcZones
        Dim c As New Illustration_CalcZones
        c.Clear()
        Dim cz As CalcZone

        c.CalcZoneCount = Me.CalcZoneCount
        For i = 0 To Me.CalcZoneCount - 1
            cz = New CalcZone
            cz.EntityID = Me.CalcZones(i).EntityID
            cz.isPlanar = Me.CalcZones(i).isPlanar
            cz.Normal = Me.CalcZones(i).Normal
            ' Copies are marked shown again and isPerp is left False, so neither flag carries
            ' over.
            cz.isShown = True
            ReDim Preserve c.CalcZones(i)
            c.CalcZones(i) = cz
        Next
        Return c
    End Function

    Public Function isEntityShown(ByVal EntityID As Integer) As Boolean
        ' An entity with no zone counts as shown, and isEntityPerp likewise answers True for an
        ' unknown ID.
        Dim retval As Boolean = True
        For i = 0 To CalcZoneCount - 1
            If EntityID = CalcZones(i).EntityID Then
                Return CalcZones(i).isShown
            End If
        Next
        Return retval
    End Function

    Public Function isEntityPerp(ByVal EntityID As Integer) As Boolean
        Dim retval As Boolean = True
        For i = 0 To CalcZoneCount - 1
            If EntityID = CalcZones(i).EntityID Then
                Return CalcZones(i).isPerp
            End If
        Next
        Return retval
    End Function

    Public Function isEntityACalcZone(ByVal EntityID As Integer) As Boolean
        Dim retval As Boolean = False
        For i = 0 To CalcZoneCount - 1
            If EntityID = CalcZones(i).EntityID Then
                Return True
            End If
        Next
        Return retval
    End Function

    Public Sub HideCalcZonesByViewingAngle(ByVal ill As GraphicObjects.IllustrationGraphic)
        Dim horizAngle As Single = ill.AngleHorizontal
        Dim vertAngle As Single = ill.AngleVertical
        ' Dividing by 57.29577951308232, the number of degrees in one radian, turns the
        ' illustration's angles into radians.
        Dim ViewDirection As CYRINO.DesignSurface.Drawing.Common.type_3D = GetViewDirection(horizAngle / 57.29577951308232, vertAngle / 57.29577951308232)
        Dim r As Boolean
        For i = 0 To Me.CalcZoneCount - 1
            ' A zero normal has no direction, so that zone is never marked perpendicular.
            If CalcZones(i).Normal.X = 0 And CalcZones(i).Normal.Y = 0 And CalcZones(i).Normal.Z = 0 Then
                r = False
            Else
                r = Me.PlaneIsPerp(CalcZones(i).Normal, ViewDirection)
            End If
            CalcZones(i).isPerp = r
        Next
    End Sub

    Public Function GetViewDirection(ByVal horzAngle As Single, ByVal vertAngle As Single) As CYRINO.DesignSurface.Drawing.Common.type_3D
        Dim pos As CYRINO.DesignSurface.Drawing.Common.type_3D
        pos.X = Math.Sin(vertAngle) * Math.Sin(horzAngle)
        pos.Y = Math.Sin(vertAngle) * Math.Cos(horzAngle)
        pos.Z = Math.Cos(vertAngle)
        ' These lines give a unit vector along the negated spherical direction. Vertical 0 gives
        ' (0, 0, 1); horizontal 0 with vertical π/2 gives (0, -1, 0).
        pos.X = -Math.Sin(vertAngle) * Math.Sin(horzAngle)
        pos.Y = -Math.Sin(vertAngle) * Math.Cos(horzAngle)
        pos.Z = Math.Cos(vertAngle)
        Return pos
    End Function

    Public Function VectorsDot(ByVal Vector1 As CYRINO.DesignSurface.Drawing.Common.type_3D, ByVal Vector2 As CYRINO.DesignSurface.Drawing.Common.type_3D) As Single
        Return Vector1.X * Vector2.X + Vector1.Y * Vector2.Y + Vector1.Z * Vector2.Z
    End Function

    Public Function PlaneIsPerp(ByVal planeNormal As CYRINO.DesignSurface.Drawing.Common.type_3D, ByVal viewVector As CYRINO.DesignSurface.Drawing.Common.type_3D) As Boolean
        Dim toler As Single = 0.087267!
        ' The plane counts as edge-on when the dot product lies within 0.087267 of zero either
        ' way, so 0.05 passes and 0.1 does not.
        Return Me.ApproxEqual(Me.VectorsDot(planeNormal, viewVector), 0, toler)
    End Function
    Public Function ApproxEqual(ByVal xf_Number1 As Single, ByVal xf_Number2 As Single, Optional ByVal xf_Tolerance As Single = 0.0F) As Boolean
        Dim retVal As Boolean = False
        ' Both bounds are inclusive, and the default tolerance of 0 means exact equality.
        If xf_Number1 >= xf_Number2 - xf_Tolerance AndAlso xf_Number1 <= xf_Number2 + xf_Tolerance Then
            retVal = True
        End If

        ApproxEqual = retVal
    End Function   'ApproxEqual
End Class
