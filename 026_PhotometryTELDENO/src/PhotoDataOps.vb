Imports System.Math

Public Class PhotoDataOps
    Private DC As DataClass
    Public Structure type_2D
        Public X As Single
        Public Y As Single
    End Structure
    Public Structure type_3D
        Public X As Single
        Public Y As Single
        Public Z As Single
    End Structure
    Public Structure type_CoordinateSystem
        Public i As type_3D
        Public j As type_3D
        Public k As type_3D
    End Structure

    Public Structure type_Polygon
        Public l_NumberVertices As Integer
        Public udt_Vertex() As type_3D
    End Structure
    Public Structure type_Polygons
        Public l_NumberPolygons As Long
        Public udt_Polygon() As type_Polygon
        Public bt_Geometry() As Byte
    End Structure
    Private mudt_LumPolygons As type_Polygons


    Private UnitCS As type_CoordinateSystem
#Region "Assign"
    Public Function Assign2D(X As Single, Y As Single) As type_2D

        '   ********************************************************************************************************************************************************************
        '   **  >>> Assign2D <<<
        '   ********************************************************************************************************************************************************************
        '   **  PURPOSE: Assign values to 2D vector.
        '   **
        '   **  CALLED_BY: Anything
        '   **
        '   **  ARGUMENTS: 1. "X"           Contains: Value of x component of 2D vector.     DataType: Single
        '   **             1. "Y"           Contains: Value of y component of 2D vector.     DataType: Single
        '   **
        '   **
        '   **  RETURNS: DataType: type_2D
        '   **
        '   **  LOCAL: Nothing.
        '   **
        '   **  USER_DEF_TYPES: type_2D.           Member of: PhotoDataOps.
        '   **
        '   **  VB_CONTROLS_USED: Nothing.
        '   ********************************************************************************************************************************************************************

        Assign2D.X = X
        Assign2D.Y = Y

    End Function
    Public Function Assign3D(X As Single, Y As Single, Z As Single) As type_3D

        '   ********************************************************************************************************************************************************************
        '   **  >>> Assign3D <<<
        '   ********************************************************************************************************************************************************************
        '   **  PURPOSE: Assign values to 3D vector.
        '   **
        '   **  CALLED_BY: Anything
        '   **
        '   **  ARGUMENTS: 1. "X"           Contains: Value of x component of 3D vector.     DataType: Single
        '   **             1. "Y"           Contains: Value of y component of 3D vector.     DataType: Single
        '   **             1. "Z"           Contains: Value of z component of 3D vector.     DataType: Single
        '   **
        '   **  RETURNS: DataType: type_3D
        '   **
        '   **  LOCAL: Nothing.
        '   **
        '   **  USER_DEF_TYPES: type_3D.           Member of: PhotoDataOps.
        '   **
        '   **  VB_CONTROLS_USED: Nothing.
        '   ********************************************************************************************************************************************************************

        Assign3D.X = X
        Assign3D.Y = Y
        Assign3D.Z = Z

    End Function
#End Region

#Region "Apparent Area"
    Public Function CalcApparentArea(xf_HorizAngle As Single, xf_VertAngle As Single) As Single

        '   ********************************************************************************************************************************************************************
        '   **  >>> CalcApparentArea <<<
        '   ********************************************************************************************************************************************************************
        '   **  PURPOSE: Calculate the apparent area based on specified horizontal and vertical orientation angles.
        '   **
        '   **  ARGUMENTS: 1. "xf_HorizAngle"          Contains: Horizontal orientation angle in degrees to calculate apparent area at.        DataType: Single
        '   **             2. "xf_VertAngle"           Contains: Vertical orientation angle in degrees to calculate apparent area at.          DataType: Single
        '   **
        '   **  RETURNS: DataType: Single.
        '   **
        '   **  LOCAL: 1. "l_PolygonIndex"       Contains: Defines loop.         DataType: Long
        '   **         2. "f_Area"               Contains: Current surface area. DataType: Single
        '   **         3. "udt_Normal"           Contains: Current normal.       DataType: type_3D
        '   **         4. "f_Dot"                Contains: Current dot product.  DataType: Single
        '   **         5. "f_HorizAng"           Contains:  Input converted to rad. DataType: Single
        '   **         6. "f_VertAng"            Contains:  Input converted to rad. DataType: Single
        '   **         7. "udt_LOS"              Contains: Line-of-sight vector to calculate apparent area at.           DataType: type_3D
        '   **
        '   **
        '   **  USER_DEF_TYPES: Nothing.
        '   **
        '   **  VB_CONTROLS_USED: Nothing.
        '   ********************************************************************************************************************************************************************
        Dim l_PolygonIndex As Long
        Dim f_Area As Single
        Dim udt_Normal As type_3D
        Dim f_Dot As Single

        Dim f_HorizAng As Single
        Dim f_VertAng As Single
        Dim udt_LOS As type_3D


        '   ***********************************************************************************************
        '   ** Convert input angles from degrees to rad.
        '   ***********************************************************************************************
        f_VertAng = xf_VertAngle * DTR
        f_HorizAng = xf_HorizAngle * DTR

        '   ***********************************************************************************************
        '   ** Create line of sight vector.
        '   ***********************************************************************************************
        udt_LOS.X = Sin(f_HorizAng) * Sin(f_VertAng)
        udt_LOS.Y = Cos(f_HorizAng) * Sin(f_VertAng)
        udt_LOS.Z = -Cos(f_VertAng)


        '   ***********************************************************************************************
        '   ** Create luminous polygons
        '   ***********************************************************************************************
        If mudt_LumPolygons.l_NumberPolygons = 0 Then
            Call CreateLuminousPolygons()
        End If

        '   ***********************************************************************************************
        '   ** Find total surface area of luminous polygons in direction of viewing angle.
        '   ***********************************************************************************************
        CalcApparentArea = 0.0#
        For l_PolygonIndex = 0 To mudt_LumPolygons.l_NumberPolygons
            '   ** Shapes stored from element 1 leave element 0 without vertices.
            If mudt_LumPolygons.udt_Polygon(l_PolygonIndex).udt_Vertex Is Nothing Then Continue For

            '   *******************************************************************************************************
            '   ** Calculate normal and area of polygon.
            '   *******************************************************************************************************
            udt_Normal = PolygonNormalArea(mudt_LumPolygons.udt_Polygon(l_PolygonIndex), f_Area)

            '   *******************************************************************************************************
            '   ** Record direction of viewing angle.
            '   *******************************************************************************************************
            f_Dot = VectorsDot(udt_Normal, udt_LOS)

            '   *******************************************************************************************************
            '   ** If polygon is facing in the direction of the viewing angle, then increment area of all polygons
            '   ** facing in the direction of the viewing angle.
            '   *******************************************************************************************************
            If f_Dot > 0.0# Then
                CalcApparentArea = CalcApparentArea + f_Area * f_Dot
            End If

        Next l_PolygonIndex

    End Function

    Public Function PolygonNormalArea(xu_Polygon As type_Polygon, Optional ByRef xf_Area As Single = 0) As type_3D

        '   ********************************************************************************************************************************************************************
        '   **  >>> PolygonNormalArea <<<
        '   ********************************************************************************************************************************************************************
        '   **  PURPOSE: Calculate the unit normal and the area of a polygon.
        '   **
        '   **  CALLED_BY: PhotoDataOps.CalcApparentArea
        '   **
        '   **  ARGUMENTS: 1. "xu_Polygon"       Contains: Polygon to find normal and area of.       DataType: type_Polygon
        '   **             2. "xf_Area"          Contains: Returns area of polygon.                  DataType: Single
        '   **
        '   **  RETURNS: DataType: type_3D.
        '   **
        '   **  LOCAL: 1. "l_VertIndex"       Contains: Defines loop.                                DataType: Long
        '   **         2. "b_ErrorFlag"       Contains: Flag passed to VectorNormalize.              DataType: Boolean
        '   **         3. "udt_Edge1"         Contains: Previous edge from first vertex.             DataType: type_3D
        '   **         4. "udt_Edge2"         Contains: Current edge from first vertex.              DataType: type_3D
        '   **         5. "udt_Sum"           Contains: Sum of triangle area vectors.                DataType: type_3D
        '   **
        '   **  USER_DEF_TYPES: type_Polygon        Member of: PhotoDataOps.
        '   **                  type_3D             Member of: PhotoDataOps
        '   **
        '   **  VB_CONTROLS_USED: Nothing.
        '   ********************************************************************************************************************************************************************
        Dim l_VertIndex As Long
        Dim l_First As Long
        Dim b_ErrorFlag As Boolean
        Dim udt_Edge1 As type_3D
        Dim udt_Edge2 As type_3D
        Dim udt_Sum As type_3D = Assign3D(0.0#, 0.0#, 0.0#)


        '   ** The vertices are the last l_NumberVertices elements of the array.
        l_First = xu_Polygon.udt_Vertex.GetUpperBound(0) - xu_Polygon.l_NumberVertices + 1
        udt_Edge2 = VectorsSubtract(xu_Polygon.udt_Vertex(l_First + 1), xu_Polygon.udt_Vertex(l_First))

        '   *******************************************************************************************************
        '   ** Sum the area vectors of the triangles fanned out from the first vertex.
        '   *******************************************************************************************************
        For l_VertIndex = l_First + 1 To l_First + xu_Polygon.l_NumberVertices - 2

            udt_Edge1 = udt_Edge2
            udt_Edge2 = VectorsSubtract(xu_Polygon.udt_Vertex(l_VertIndex + 1), xu_Polygon.udt_Vertex(l_First))
            udt_Sum = VectorsAdd(udt_Sum, VectorRealDivide(VectorsCross(udt_Edge1, udt_Edge2), 2.0#))

        Next l_VertIndex

        xf_Area = VectorMagnitude(udt_Sum)
        PolygonNormalArea = VectorNormalize(udt_Sum, b_ErrorFlag)

    End Function

    Private Sub CreateLuminousPolygons()

        '   ********************************************************************************************************************************************************************
        '   **  >>> CreateLuminousPolygons <<<
        '   ********************************************************************************************************************************************************************
        '   **  PURPOSE: Create polygons of the luminous surface.
        '   **
        '   **  CALLED_BY: PhotoDataOps.CalcApparentArea
        '   **
        '   **  ARGUMENTS: Nothing
        '   **
        '   **  RETURNS: Nothing
        '   **
        '   **  LOCAL: 1. "l_LumPolyIndex"       Contains: Current polygon counter.                                DataType: Long
        '   **         2. "b_ErrorFlag"          Contains: False if the dimensions define no supported shape.      DataType: Boolean
        '   **         3. "GCS"                  Contains: Goniometer coordinate system used to create vectors.    DataType: type_CoordinateSystem
        '   **         4. "f_Angle"              Contains: Angular increment of points defining polygons.          DataType: Single
        '   **         5. "l_PrevVertIndex"      Contains: Previous vertex index.                                  DataType: Long
        '   **
        '   **  VB_CONTROLS_USED: Nothing.
        '   **
        '   ********************************************************************************************************************************************************************
        Dim l_LumPolyIndex As Long
        Dim GCS As type_CoordinateSystem
        Dim b_ErrorFlag As Boolean
        Dim f_Angle As Single
        Dim l_PrevVertIndex As Long


        '   *************************************************************************************************
        '   ** Define number of degrees between points.
        '   *************************************************************************************************
        f_Angle = 10.0#

        '   *************************************************************************************************
        '   ** Initialize number of luminous polygons.
        '   *************************************************************************************************
        mudt_LumPolygons.l_NumberPolygons = 0

        '   *************************************************************************************************
        '   ** Initialize array to hold luminous polygon data.
        '   *************************************************************************************************
        ReDim mudt_LumPolygons.udt_Polygon(0 To 0)

        '   *************************************************************************************************
        '   ** Initialize error flag
        '   *************************************************************************************************
        b_ErrorFlag = True


        '   *************************************************************************************************
        '   ** Note: All polygons are defined with outer normals.
        '   *************************************************************************************************
        If DC.LuminousWidth = 0.0# Then

            If DC.LuminousLength = 0.0# Then

                If DC.LuminousHeight = 0.0# Then   '   * Calculate dimensions of sphere.

                    mudt_LumPolygons.l_NumberPolygons = 2

                    ReDim mudt_LumPolygons.udt_Polygon(0 To 2)

                    '   *****************************************************************************************************
                    '   ** Find polygon coordinate system attached to visible extent.
                    '   *****************************************************************************************************
                    GCS = AssignCS(Assign3D(1.0#, 0.0#, 0.0#), Assign3D(0.0#, -1.0#, 0.0#), Assign3D(0.0#, 0.0#, -1.0#))

                    mudt_LumPolygons.udt_Polygon(1) = EllipseToPolygon(0.125#, 0.125#, GCS, Assign3D(0.0#, 0.0#, 0.0#), f_Angle)

                    mudt_LumPolygons.udt_Polygon(2) = EllipseToPolygon(0.125#, 0.125#, UnitCS, Assign3D(0.0#, 0.0#, 0.0#), f_Angle)

                ElseIf DC.LuminousHeight < 0.0# Then

                    b_ErrorFlag = False

                Else

                    b_ErrorFlag = False

                End If

            ElseIf DC.LuminousLength < 0.0# Then

                If DC.LuminousHeight = 0.0# Then

                    b_ErrorFlag = False

                ElseIf DC.LuminousHeight < 0.0# Then

                    mudt_LumPolygons.l_NumberPolygons = 2

                    ReDim mudt_LumPolygons.udt_Polygon(0 To 2)

                    '   *****************************************************************************************************
                    '   ** Find polygon coordinate system attached to visible extent.
                    '   *****************************************************************************************************
                    GCS = AssignCS(Assign3D(0.0#, 1.0#, 0.0#), Assign3D(0.0#, 0.0#, 1.0#), Assign3D(1.0#, 0.0#, 0.0#))

                    mudt_LumPolygons.udt_Polygon(1) = EllipseToPolygon(System.Math.Abs(DC.LuminousLength / 2.0#), System.Math.Abs(DC.LuminousHeight / 2.0#), GCS, Assign3D(0.0#, 0.0#, 0.0#), f_Angle)


                    GCS = AssignCS(Assign3D(0.0#, 1.0#, 0.0#), Assign3D(0.0#, 0.0#, -1.0#), Assign3D(-1.0#, 0.0#, 0.0#))


                    mudt_LumPolygons.udt_Polygon(2) = EllipseToPolygon(System.Math.Abs(DC.LuminousLength / 2.0#), System.Math.Abs(DC.LuminousHeight / 2.0#), GCS, Assign3D(0.0#, 0.0#, 0.0#), f_Angle)

                Else

                    b_ErrorFlag = False

                End If

            Else

                If DC.LuminousHeight = 0.0# Then

                    b_ErrorFlag = False

                ElseIf DC.LuminousHeight < 0.0# Then

                    b_ErrorFlag = False

                Else

                    With mudt_LumPolygons

                        .l_NumberPolygons = 2
                        ReDim .udt_Polygon(0 To .l_NumberPolygons)

                        .udt_Polygon(1).l_NumberVertices = 4
                        ReDim .udt_Polygon(1).udt_Vertex(0 To .udt_Polygon(1).l_NumberVertices)

                        .udt_Polygon(1).udt_Vertex(1) = Assign3D(0.0#, -DC.LuminousLength / 2.0#, -DC.LuminousHeight / 2.0#)
                        .udt_Polygon(1).udt_Vertex(2) = Assign3D(0.0#, DC.LuminousLength / 2.0#, -DC.LuminousHeight / 2.0#)
                        .udt_Polygon(1).udt_Vertex(3) = Assign3D(0.0#, DC.LuminousLength / 2.0#, DC.LuminousHeight / 2.0#)
                        .udt_Polygon(1).udt_Vertex(4) = Assign3D(0.0#, -DC.LuminousLength / 2.0#, DC.LuminousHeight / 2.0#)

                        .udt_Polygon(2).l_NumberVertices = 4
                        ReDim .udt_Polygon(2).udt_Vertex(0 To .udt_Polygon(2).l_NumberVertices)

                        .udt_Polygon(2).udt_Vertex(1) = Assign3D(0.0#, DC.LuminousLength / 2.0#, -DC.LuminousHeight / 2.0#)
                        .udt_Polygon(2).udt_Vertex(2) = Assign3D(0.0#, -DC.LuminousLength / 2.0#, -DC.LuminousHeight / 2.0#)
                        .udt_Polygon(2).udt_Vertex(3) = Assign3D(0.0#, -DC.LuminousLength / 2.0#, DC.LuminousHeight / 2.0#)
                        .udt_Polygon(2).udt_Vertex(4) = Assign3D(0.0#, DC.LuminousLength / 2.0#, DC.LuminousHeight / 2.0#)

                    End With

                End If

            End If

        ElseIf DC.LuminousWidth < 0.0# Then

            If DC.LuminousLength = 0.0# Then

                If DC.LuminousHeight = 0.0# Then

                    b_ErrorFlag = False

                ElseIf DC.LuminousHeight < 0.0# Then

                    mudt_LumPolygons.l_NumberPolygons = 2

                    ReDim mudt_LumPolygons.udt_Polygon(0 To 2)

                    '   *****************************************************************************************************
                    '   ** Find polygon coordinate system attached to visible extent.
                    '   *****************************************************************************************************
                    GCS = AssignCS(Assign3D(1.0#, 0.0#, 0.0#), Assign3D(0.0#, 0.0#, 1.0#), Assign3D(0.0#, -1.0#, 0.0#))

                    mudt_LumPolygons.udt_Polygon(1) = EllipseToPolygon(System.Math.Abs(DC.LuminousWidth / 2.0#), System.Math.Abs(DC.LuminousHeight / 2.0#), GCS, Assign3D(0.0#, 0.0#, 0.0#), f_Angle)


                    GCS = AssignCS(Assign3D(1.0#, 0.0#, 0.0#), Assign3D(0.0#, 0.0#, -1.0#), Assign3D(0.0#, 1.0#, 0.0#))


                    mudt_LumPolygons.udt_Polygon(2) = EllipseToPolygon(System.Math.Abs(DC.LuminousWidth / 2.0#), System.Math.Abs(DC.LuminousHeight / 2.0#), GCS, Assign3D(0.0#, 0.0#, 0.0#), f_Angle)

                Else

                    b_ErrorFlag = False

                End If

            ElseIf DC.LuminousLength < 0.0# Then

                If DC.LuminousHeight = 0.0# Then

                    mudt_LumPolygons.l_NumberPolygons = 2

                    ReDim mudt_LumPolygons.udt_Polygon(0 To 2)

                    '   *****************************************************************************************************
                    '   ** Find polygon coordinate system attached to visible extent.
                    '   *****************************************************************************************************
                    GCS = AssignCS(Assign3D(1.0#, 0.0#, 0.0#), Assign3D(0.0#, -1.0#, 0.0#), Assign3D(0.0#, 0.0#, -1.0#))

                    mudt_LumPolygons.udt_Polygon(1) = EllipseToPolygon(System.Math.Abs(DC.LuminousWidth / 2.0#), System.Math.Abs(DC.LuminousLength / 2.0#), GCS, Assign3D(0.0#, 0.0#, 0.0#), f_Angle)

                    mudt_LumPolygons.udt_Polygon(2) = EllipseToPolygon(System.Math.Abs(DC.LuminousWidth / 2.0#), System.Math.Abs(DC.LuminousLength / 2.0#), UnitCS, Assign3D(0.0#, 0.0#, 0.0#), f_Angle)

                ElseIf DC.LuminousHeight < 0.0# Then

                    mudt_LumPolygons = EllipsoidToPolygons(System.Math.Abs(DC.LuminousWidth), System.Math.Abs(DC.LuminousLength), System.Math.Abs(DC.LuminousHeight), f_Angle)


                Else

                    With mudt_LumPolygons

                        .l_NumberPolygons = 2

                        ReDim .udt_Polygon(0 To .l_NumberPolygons)

                        '   *****************************************************************************************************
                        '   ** Find polygon coordinate system attached to visible extent.
                        '   *****************************************************************************************************
                        GCS = AssignCS(Assign3D(1.0#, 0.0#, 0.0#), Assign3D(0.0#, -1.0#, 0.0#), Assign3D(0.0#, 0.0#, -1.0#))

                        .udt_Polygon(1) = EllipseToPolygon(System.Math.Abs(DC.LuminousWidth / 2.0#), System.Math.Abs(DC.LuminousLength / 2.0#), GCS, Assign3D(0.0#, 0.0#, -DC.LuminousHeight / 2.0#), f_Angle)

                        .udt_Polygon(2) = EllipseToPolygon(System.Math.Abs(DC.LuminousWidth / 2.0#), System.Math.Abs(DC.LuminousLength / 2.0#), UnitCS, Assign3D(0.0#, 0.0#, DC.LuminousHeight / 2.0#), f_Angle)

                        .l_NumberPolygons = .l_NumberPolygons + .udt_Polygon(2).l_NumberVertices
                        ReDim Preserve .udt_Polygon(0 To .l_NumberPolygons)

                        For l_LumPolyIndex = 1 To .udt_Polygon(2).l_NumberVertices

                            .udt_Polygon(2 + l_LumPolyIndex).l_NumberVertices = 4
                            ReDim .udt_Polygon(2 + l_LumPolyIndex).udt_Vertex(0 To .udt_Polygon(2 + l_LumPolyIndex).l_NumberVertices)

                            l_PrevVertIndex = 1 + (l_LumPolyIndex Mod .udt_Polygon(2).l_NumberVertices)

                            .udt_Polygon(2 + l_LumPolyIndex).udt_Vertex(1) = Assign3D(.udt_Polygon(2).udt_Vertex(l_PrevVertIndex).X, .udt_Polygon(2).udt_Vertex(l_PrevVertIndex).Y, DC.LuminousHeight / 2.0#)

                            .udt_Polygon(2 + l_LumPolyIndex).udt_Vertex(2) = Assign3D(.udt_Polygon(2).udt_Vertex(l_LumPolyIndex).X, .udt_Polygon(2).udt_Vertex(l_LumPolyIndex).Y, DC.LuminousHeight / 2.0#)

                            .udt_Polygon(2 + l_LumPolyIndex).udt_Vertex(3) = Assign3D(.udt_Polygon(2).udt_Vertex(l_LumPolyIndex).X, .udt_Polygon(2).udt_Vertex(l_LumPolyIndex).Y, -DC.LuminousHeight / 2.0#)

                            .udt_Polygon(2 + l_LumPolyIndex).udt_Vertex(4) = Assign3D(.udt_Polygon(2).udt_Vertex(l_PrevVertIndex).X, .udt_Polygon(2).udt_Vertex(l_PrevVertIndex).Y, -DC.LuminousHeight / 2.0#)

                        Next l_LumPolyIndex


                    End With

                End If

            Else

                If DC.LuminousHeight = 0.0# Then

                    b_ErrorFlag = False

                ElseIf DC.LuminousHeight < 0.0# Then

                    mudt_LumPolygons.l_NumberPolygons = 2

                    ReDim mudt_LumPolygons.udt_Polygon(0 To 2)

                    '   *****************************************************************************************************
                    '   ** Find polygon coordinate system attached to visible extent.
                    '   *****************************************************************************************************
                    GCS = AssignCS(Assign3D(1.0#, 0.0#, 0.0#), Assign3D(0.0#, 0.0#, 1.0#), Assign3D(0.0#, -1.0#, 0.0#))


                    mudt_LumPolygons.udt_Polygon(1) = EllipseToPolygon(System.Math.Abs(DC.LuminousWidth / 2.0#), System.Math.Abs(DC.LuminousHeight / 2.0#), GCS, Assign3D(0.0#, -DC.LuminousLength / 2.0#, 0.0#), f_Angle)


                    GCS = AssignCS(Assign3D(1.0#, 0.0#, 0.0#), Assign3D(0.0#, 0.0#, -1.0#), Assign3D(0.0#, 1.0#, 0.0#))

                    mudt_LumPolygons.udt_Polygon(2) = EllipseToPolygon(System.Math.Abs(DC.LuminousWidth / 2.0#), System.Math.Abs(DC.LuminousHeight / 2.0#), GCS, Assign3D(0.0#, DC.LuminousLength / 2.0#, 0.0#), f_Angle)


                    With mudt_LumPolygons

                        .l_NumberPolygons = .l_NumberPolygons + .udt_Polygon(2).l_NumberVertices
                        ReDim Preserve .udt_Polygon(0 To .l_NumberPolygons)

                        For l_LumPolyIndex = 1 To .udt_Polygon(2).l_NumberVertices

                            .udt_Polygon(2 + l_LumPolyIndex).l_NumberVertices = 4
                            ReDim .udt_Polygon(2 + l_LumPolyIndex).udt_Vertex(0 To .udt_Polygon(2 + l_LumPolyIndex).l_NumberVertices)

                            l_PrevVertIndex = 1 + (l_LumPolyIndex Mod .udt_Polygon(2).l_NumberVertices)

                            .udt_Polygon(2 + l_LumPolyIndex).udt_Vertex(1) = Assign3D(.udt_Polygon(2).udt_Vertex(l_PrevVertIndex).X, -DC.LuminousLength / 2.0#, .udt_Polygon(2).udt_Vertex(l_PrevVertIndex).Z)

                            .udt_Polygon(2 + l_LumPolyIndex).udt_Vertex(2) = Assign3D(.udt_Polygon(2).udt_Vertex(l_LumPolyIndex).X, -DC.LuminousLength / 2.0#, .udt_Polygon(2).udt_Vertex(l_LumPolyIndex).Z)

                            .udt_Polygon(2 + l_LumPolyIndex).udt_Vertex(3) = Assign3D(.udt_Polygon(2).udt_Vertex(l_LumPolyIndex).X, DC.LuminousLength / 2.0#, .udt_Polygon(2).udt_Vertex(l_LumPolyIndex).Z)

                            .udt_Polygon(2 + l_LumPolyIndex).udt_Vertex(4) = Assign3D(.udt_Polygon(2).udt_Vertex(l_PrevVertIndex).X, DC.LuminousLength / 2.0#, .udt_Polygon(2).udt_Vertex(l_PrevVertIndex).Z)

                        Next l_LumPolyIndex


                    End With


                Else

                    b_ErrorFlag = False

                End If

            End If

        Else

            If DC.LuminousLength = 0.0# Then

                If DC.LuminousHeight = 0.0# Then

                    b_ErrorFlag = False

                ElseIf DC.LuminousHeight < 0.0# Then

                    b_ErrorFlag = False

                Else

                    With mudt_LumPolygons

                        .l_NumberPolygons = 2
                        ReDim .udt_Polygon(0 To .l_NumberPolygons)

                        .udt_Polygon(1).l_NumberVertices = 4
                        ReDim .udt_Polygon(1).udt_Vertex(0 To .udt_Polygon(1).l_NumberVertices)

                        .udt_Polygon(1).udt_Vertex(1) = Assign3D(-DC.LuminousWidth / 2.0#, 0.0#, -DC.LuminousHeight / 2.0#)
                        .udt_Polygon(1).udt_Vertex(2) = Assign3D(DC.LuminousWidth / 2.0#, 0.0#, -DC.LuminousHeight / 2.0#)
                        .udt_Polygon(1).udt_Vertex(3) = Assign3D(DC.LuminousWidth / 2.0#, 0.0#, DC.LuminousHeight / 2.0#)
                        .udt_Polygon(1).udt_Vertex(4) = Assign3D(-DC.LuminousWidth / 2.0#, 0.0#, DC.LuminousHeight / 2.0#)

                        .udt_Polygon(2).l_NumberVertices = 4
                        ReDim .udt_Polygon(2).udt_Vertex(0 To .udt_Polygon(2).l_NumberVertices)

                        .udt_Polygon(2).udt_Vertex(1) = Assign3D(DC.LuminousWidth / 2.0#, 0.0#, -DC.LuminousHeight / 2.0#)
                        .udt_Polygon(2).udt_Vertex(2) = Assign3D(-DC.LuminousWidth / 2.0#, 0.0#, -DC.LuminousHeight / 2.0#)
                        .udt_Polygon(2).udt_Vertex(3) = Assign3D(-DC.LuminousWidth / 2.0#, 0.0#, DC.LuminousHeight / 2.0#)
                        .udt_Polygon(2).udt_Vertex(4) = Assign3D(DC.LuminousWidth / 2.0#, 0.0#, DC.LuminousHeight / 2.0#)

                    End With


                End If

            ElseIf DC.LuminousLength < 0.0# Then

                If DC.LuminousHeight = 0.0# Then

                    b_ErrorFlag = False

                ElseIf DC.LuminousHeight < 0.0# Then

                    With mudt_LumPolygons

                        .l_NumberPolygons = 2

                        ReDim .udt_Polygon(0 To .l_NumberPolygons)

                        '   *****************************************************************************************************
                        '   ** Find polygon coordinate system attached to visible extent.
                        '   *****************************************************************************************************
                        GCS = AssignCS(Assign3D(0.0#, 1.0#, 0.0#), Assign3D(0.0#, 0.0#, 1.0#), Assign3D(1.0#, 0.0#, 0.0#))

                        .udt_Polygon(1) = EllipseToPolygon(System.Math.Abs(DC.LuminousLength / 2.0#), System.Math.Abs(DC.LuminousHeight / 2.0#), GCS, Assign3D(DC.LuminousWidth / 2.0#, 0.0#, 0.0#), f_Angle)

                        GCS = AssignCS(Assign3D(0.0#, 1.0#, 0.0#), Assign3D(0.0#, 0.0#, -1.0#), Assign3D(-1.0#, 0.0#, 0.0#))


                        .udt_Polygon(2) = EllipseToPolygon(System.Math.Abs(DC.LuminousLength / 2.0#), System.Math.Abs(DC.LuminousHeight / 2.0#), GCS, Assign3D(-DC.LuminousWidth / 2.0#, 0.0#, 0.0#), f_Angle)


                        .l_NumberPolygons = .l_NumberPolygons + .udt_Polygon(2).l_NumberVertices
                        ReDim Preserve .udt_Polygon(0 To .l_NumberPolygons)

                        For l_LumPolyIndex = 1 To .udt_Polygon(2).l_NumberVertices

                            .udt_Polygon(2 + l_LumPolyIndex).l_NumberVertices = 4
                            ReDim .udt_Polygon(2 + l_LumPolyIndex).udt_Vertex(0 To .udt_Polygon(2 + l_LumPolyIndex).l_NumberVertices)

                            l_PrevVertIndex = 1 + (l_LumPolyIndex Mod .udt_Polygon(2).l_NumberVertices)

                            .udt_Polygon(2 + l_LumPolyIndex).udt_Vertex(1) = Assign3D(-DC.LuminousWidth / 2.0#, .udt_Polygon(2).udt_Vertex(l_PrevVertIndex).Y, .udt_Polygon(2).udt_Vertex(l_PrevVertIndex).Z)

                            '   *************************************************************************************************************************
                            '   ** Vertical base of current vertex.
                            '   *************************************************************************************************************************
                            .udt_Polygon(2 + l_LumPolyIndex).udt_Vertex(2) = Assign3D(-DC.LuminousWidth / 2.0#, .udt_Polygon(2).udt_Vertex(l_LumPolyIndex).Y, .udt_Polygon(2).udt_Vertex(l_LumPolyIndex).Z)

                            '   *************************************************************************************************************************
                            '   ** Current vertex.
                            '   *************************************************************************************************************************
                            .udt_Polygon(2 + l_LumPolyIndex).udt_Vertex(3) = Assign3D(DC.LuminousWidth / 2.0#, .udt_Polygon(2).udt_Vertex(l_LumPolyIndex).Y, .udt_Polygon(2).udt_Vertex(l_LumPolyIndex).Z)

                            '   *************************************************************************************************************************
                            '   ** Horizontal base of current vertex.
                            '   *************************************************************************************************************************
                            .udt_Polygon(2 + l_LumPolyIndex).udt_Vertex(4) = Assign3D(DC.LuminousWidth / 2.0#, .udt_Polygon(2).udt_Vertex(l_PrevVertIndex).Y, .udt_Polygon(2).udt_Vertex(l_PrevVertIndex).Z)

                        Next l_LumPolyIndex

                    End With


                Else

                    b_ErrorFlag = False

                End If

            Else


                '   *****************************************************************************************************
                '   ** Find polygon coordinate system attached to visible extent.
                '   *****************************************************************************************************
                If DC.LuminousHeight = 0.0# Then

                    With mudt_LumPolygons

                        .l_NumberPolygons = 1
                        ReDim .udt_Polygon(0 To .l_NumberPolygons)

                        .udt_Polygon(0).l_NumberVertices = 4
                        ReDim .udt_Polygon(0).udt_Vertex(0 To .udt_Polygon(0).l_NumberVertices - 1)

                        .udt_Polygon(0).udt_Vertex(0) = Assign3D(-DC.LuminousWidth / 2.0#, -DC.LuminousLength / 2.0#, 0.0#)
                        .udt_Polygon(0).udt_Vertex(1) = Assign3D(-DC.LuminousWidth / 2.0#, DC.LuminousLength / 2.0#, 0.0#)
                        .udt_Polygon(0).udt_Vertex(2) = Assign3D(DC.LuminousWidth / 2.0#, DC.LuminousLength / 2.0#, 0.0#)
                        .udt_Polygon(0).udt_Vertex(3) = Assign3D(DC.LuminousWidth / 2.0#, -DC.LuminousLength / 2.0#, 0.0#)

                        .udt_Polygon(1).l_NumberVertices = 4
                        ReDim .udt_Polygon(1).udt_Vertex(0 To .udt_Polygon(1).l_NumberVertices - 1)

                        .udt_Polygon(1).udt_Vertex(0) = Assign3D(-DC.LuminousWidth / 2.0#, -DC.LuminousLength / 2.0#, 0.0#)
                        .udt_Polygon(1).udt_Vertex(1) = Assign3D(DC.LuminousWidth / 2.0#, -DC.LuminousLength / 2.0#, 0.0#)
                        .udt_Polygon(1).udt_Vertex(2) = Assign3D(DC.LuminousWidth / 2.0#, DC.LuminousLength / 2.0#, 0.0#)
                        .udt_Polygon(1).udt_Vertex(3) = Assign3D(-DC.LuminousWidth / 2.0#, DC.LuminousLength / 2.0#, 0.0#)

                    End With

                ElseIf DC.LuminousHeight < 0.0# Then

                    b_ErrorFlag = False

                Else

                    With mudt_LumPolygons

                        .l_NumberPolygons = 5
                        ReDim .udt_Polygon(0 To .l_NumberPolygons)

                        .udt_Polygon(0).l_NumberVertices = 4
                        ReDim .udt_Polygon(0).udt_Vertex(0 To .udt_Polygon(0).l_NumberVertices - 1)

                        .udt_Polygon(0).udt_Vertex(0) = Assign3D(-DC.LuminousWidth / 2.0#, -DC.LuminousLength / 2.0#, -DC.LuminousHeight / 2.0#)
                        .udt_Polygon(0).udt_Vertex(1) = Assign3D(-DC.LuminousWidth / 2.0#, DC.LuminousLength / 2.0#, -DC.LuminousHeight / 2.0#)
                        .udt_Polygon(0).udt_Vertex(2) = Assign3D(DC.LuminousWidth / 2.0#, DC.LuminousLength / 2.0#, -DC.LuminousHeight / 2.0#)
                        .udt_Polygon(0).udt_Vertex(3) = Assign3D(DC.LuminousWidth / 2.0#, -DC.LuminousLength / 2.0#, -DC.LuminousHeight / 2.0#)


                        .udt_Polygon(1).l_NumberVertices = 4
                        ReDim .udt_Polygon(1).udt_Vertex(0 To .udt_Polygon(1).l_NumberVertices - 1)

                        .udt_Polygon(1).udt_Vertex(0) = Assign3D(-DC.LuminousWidth / 2.0#, -DC.LuminousLength / 2.0#, DC.LuminousHeight / 2.0#)
                        .udt_Polygon(1).udt_Vertex(1) = Assign3D(DC.LuminousWidth / 2.0#, -DC.LuminousLength / 2.0#, DC.LuminousHeight / 2.0#)
                        .udt_Polygon(1).udt_Vertex(2) = Assign3D(DC.LuminousWidth / 2.0#, DC.LuminousLength / 2.0#, DC.LuminousHeight / 2.0#)
                        .udt_Polygon(1).udt_Vertex(3) = Assign3D(-DC.LuminousWidth / 2.0#, DC.LuminousLength / 2.0#, DC.LuminousHeight / 2.0#)


                        .udt_Polygon(2).l_NumberVertices = 4
                        ReDim .udt_Polygon(2).udt_Vertex(0 To .udt_Polygon(2).l_NumberVertices - 1)

                        .udt_Polygon(2).udt_Vertex(0) = Assign3D(-DC.LuminousWidth / 2.0#, -DC.LuminousLength / 2.0#, DC.LuminousHeight / 2.0#)
                        .udt_Polygon(2).udt_Vertex(1) = Assign3D(-DC.LuminousWidth / 2.0#, DC.LuminousLength / 2.0#, DC.LuminousHeight / 2.0#)
                        .udt_Polygon(2).udt_Vertex(2) = Assign3D(-DC.LuminousWidth / 2.0#, DC.LuminousLength / 2.0#, -DC.LuminousHeight / 2.0#)
                        .udt_Polygon(2).udt_Vertex(3) = Assign3D(-DC.LuminousWidth / 2.0#, -DC.LuminousLength / 2.0#, -DC.LuminousHeight / 2.0#)


                        .udt_Polygon(3).l_NumberVertices = 4
                        ReDim .udt_Polygon(3).udt_Vertex(0 To .udt_Polygon(3).l_NumberVertices - 1)

                        .udt_Polygon(3).udt_Vertex(0) = Assign3D(DC.LuminousWidth / 2.0#, -DC.LuminousLength / 2.0#, -DC.LuminousHeight / 2.0#)
                        .udt_Polygon(3).udt_Vertex(1) = Assign3D(DC.LuminousWidth / 2.0#, DC.LuminousLength / 2.0#, -DC.LuminousHeight / 2.0#)
                        .udt_Polygon(3).udt_Vertex(2) = Assign3D(DC.LuminousWidth / 2.0#, DC.LuminousLength / 2.0#, DC.LuminousHeight / 2.0#)
                        .udt_Polygon(3).udt_Vertex(3) = Assign3D(DC.LuminousWidth / 2.0#, -DC.LuminousLength / 2.0#, DC.LuminousHeight / 2.0#)


                        .udt_Polygon(4).l_NumberVertices = 4
                        ReDim .udt_Polygon(4).udt_Vertex(0 To .udt_Polygon(4).l_NumberVertices - 1)

                        .udt_Polygon(4).udt_Vertex(0) = Assign3D(-DC.LuminousWidth / 2.0#, -DC.LuminousLength / 2.0#, DC.LuminousHeight / 2.0#)
                        .udt_Polygon(4).udt_Vertex(1) = Assign3D(-DC.LuminousWidth / 2.0#, -DC.LuminousLength / 2.0#, -DC.LuminousHeight / 2.0#)
                        .udt_Polygon(4).udt_Vertex(2) = Assign3D(DC.LuminousWidth / 2.0#, -DC.LuminousLength / 2.0#, -DC.LuminousHeight / 2.0#)
                        .udt_Polygon(4).udt_Vertex(3) = Assign3D(DC.LuminousWidth / 2.0#, -DC.LuminousLength / 2.0#, DC.LuminousHeight / 2.0#)


                        .udt_Polygon(5).l_NumberVertices = 4
                        ReDim .udt_Polygon(5).udt_Vertex(0 To .udt_Polygon(5).l_NumberVertices - 1)

                        .udt_Polygon(5).udt_Vertex(0) = Assign3D(DC.LuminousWidth / 2.0#, DC.LuminousLength / 2.0#, DC.LuminousHeight / 2.0#)
                        .udt_Polygon(5).udt_Vertex(1) = Assign3D(DC.LuminousWidth / 2.0#, DC.LuminousLength / 2.0#, -DC.LuminousHeight / 2.0#)
                        .udt_Polygon(5).udt_Vertex(2) = Assign3D(-DC.LuminousWidth / 2.0#, DC.LuminousLength / 2.0#, -DC.LuminousHeight / 2.0#)
                        .udt_Polygon(5).udt_Vertex(3) = Assign3D(-DC.LuminousWidth / 2.0#, DC.LuminousLength / 2.0#, DC.LuminousHeight / 2.0#)

                    End With

                End If

            End If

        End If


    End Sub

    Private Function EllipseToPolygon(xf_Rx As Single, xf_Ry As Single, xudt_LCS As type_CoordinateSystem, xudt_Center As type_3D, xf_Angle As Single) As type_Polygon
        '   ********************************************************************************************************************************************************************
        '   **  >>> EllipseToPolygon <<<
        '   ********************************************************************************************************************************************************************
        '   **  PURPOSE: Convert an ellipse to polygon represented with a user-defined type.
        '   **
        '   **  CALLED_BY: CreateLuminousPolygons.
        '   **
        '   **  ARGUMENTS: 1. "xf_Rx"            Contains: Number tied to shortest length of ellipse.               DataType: Single
        '   **             2. "xf_Ry"            Contains: Number tied to longest length of ellipse.                DataType: Single
        '   **             3. "xudt_LCS"         Contains: Local coordinate system for conversion to polygon.       DataType: type_CoordinateSystem
        '   **             4. "xudt_Center"      Contains: Center of ellipse.                                       DataType: type_3D
        '   **             5. "xf_Angle"         Contains: Distance between points defining ellipse polygon.        DataType: Single
        '   **
        '   **  RETURNS: DataType: type_Polygon.
        '   **
        '   **  LOCAL: 1. "l_PointIndex"       Contains: Defines looping structure.                        DataType: Long
        '   **         2. "f_CosTheta"         Contains: Current cosine of current vertex angle.            DataType: Single
        '   **         3. "f_SinTheta"         Contains: Current sine of current vertex angle.             DataType: Single
        '   **         4. "f_Root"             Contains: Current radius of ellipse at vertex angle.        DataType: Single
        '   **         5. "f_Vertex"           Contains: Current projected vertex angle.            DataType: Single
        '   **
        '   **  USER_DEF_TYPES: type_Polygon        Member of: PhotoDataOps.
        '   **                  type_3D             Member of: PhotoDataOps
        '   **
        '   **  VB_CONTROLS_USED: Nothing.
        '   ********************************************************************************************************************************************************************
        Dim l_PointIndex As Long
        Dim f_CosTheta As Single
        Dim f_SinTheta As Single
        Dim f_Root As Single
        Dim f_Vertex As Single


        '   *******************************************************************************************************************
        '   ** Assign number of vertices, individual vertices, and center of polygon.
        '   *******************************************************************************************************************
        With EllipseToPolygon

            '   *****************************************************************************************************
            '   ** Assign number of vertices to be created.
            '   *****************************************************************************************************
            .l_NumberVertices = CInt(Int(360.0F / xf_Angle))

            ReDim .udt_Vertex(0 To .l_NumberVertices)

            '   *****************************************************************************************************
            '   ** Create vertices of polygon.
            '   *****************************************************************************************************
            For l_PointIndex = 1 To .l_NumberVertices

                '   *************************************************************************************************
                '   ** Convert angle between endpoints to rad.
                '   *************************************************************************************************
                f_Vertex = (l_PointIndex - 1) * xf_Angle * DTR

                '   *************************************************************************************************
                '   ** Calculate angle between endpoints in both directions.
                '   *************************************************************************************************
                f_CosTheta = Cos(f_Vertex)
                f_SinTheta = Sin(f_Vertex)

                f_Root = Sqrt(1.0F / (f_CosTheta * f_CosTheta / (xf_Rx * xf_Rx) + f_SinTheta * f_SinTheta / (xf_Ry * xf_Ry)))

                .udt_Vertex(l_PointIndex) = Assign3D(f_Root * f_CosTheta, f_Root * f_SinTheta, 0.0#)

                .udt_Vertex(l_PointIndex) = VectorsAdd(xudt_Center, VectorTransformForward(.udt_Vertex(l_PointIndex), xudt_LCS))

            Next l_PointIndex


        End With

    End Function

    Private Function EllipsoidToPolygons(xf_Rx As Single, xf_Ry As Single, xf_Rz As Single, xf_Angle As Single) As type_Polygons

        '   ********************************************************************************************************************************************************************
        '   **  >>> EllipsoidToPolygons <<<
        '   ********************************************************************************************************************************************************************
        '   **  PURPOSE: Convert an ellipsoid to a group of polygons represented as a user-defined type.
        '   **
        '   **  CALLED_BY: CreateLuminousPolygons
        '   **
        '   **  ARGUMENTS: 1. "xf_Rx"            Contains: Number tied to depth of ellipsoid                  DataType: Single
        '   **             2. "xf_Ry"            Contains: Number tied to length of ellipsoid.                DataType: Single
        '   **             3. "xf_Rz"            Contains: Number tied to height of ellipsoid.                DataType: Single
        '   **             4. "xf_Angle"      Contains: Distance between points defining ellipsoid polygons.  DataType: Single
        '   **
        '   **  RETURNS: DataType: type_Polygons.
        '   **
        '   **  LOCAL: 1. "l_NumberVertTheta"       Contains: Vertical resolution of ellipsoid.                    DataType: Long
        '   **         2. "l_NumberVertPhi"         Contains: Horizontal resolution of ellipsoid.                  DataType: Long
        '   **         3. "l_VertThetaIndex"        Contains: Defines vertical looping structure.                  DataType: Long
        '   **         4. "l_HorizPhiIndex"         Contains: Defines horizontal looping structure.                DataType: Long
        '   **         5. "l_PolyIndex"             Contains: Counting index.                                      DataType: Long
        '   **         6. "f_HorizPhiLower"         Contains: Use to calculate lower phi.                          DataType: Single
        '   **         7. "f_HorizPhiUpper"         Contains: Use to calculate upper phi.                          DataType: Single
        '   **         8. "f_VertThetaLower"        Contains: Use to calculate lower theta.                        DataType: Single
        '   **         9. "f_VertThetaUpper"        Contains: Use to calculate upper theta.                        DataType: Single
        '   **
        '   **  USER_DEF_TYPES: type_Polygons        Member of: PhotoDataOps.
        '   **
        '   **  VB_CONTROLS_USED: Nothing.
        '   ********************************************************************************************************************************************************************
        Dim l_NumberVertTheta As Long
        Dim l_NumberVertPhi As Long
        Dim l_VertThetaIndex As Long
        Dim l_HorizPhiIndex As Long
        Dim l_PolyIndex As Long
        Dim f_HorizPhiLower As Single
        Dim f_HorizPhiUpper As Single
        Dim f_VertThetaLower As Single
        Dim f_VertThetaUpper As Single


        '   *************************************************************************************************
        '   ** Find vertical and horizontal resolution of individual sides of ellipsoid.
        '   *************************************************************************************************
        l_NumberVertTheta = CLng(Int(180.0F / xf_Angle))
        l_NumberVertPhi = CLng(Int(360.0F / xf_Angle))

        EllipsoidToPolygons.l_NumberPolygons = l_NumberVertTheta * l_NumberVertPhi

        '   *************************************************************************************************
        '   ** Redim to store ellipsoid polygons.
        '   *************************************************************************************************
        ReDim EllipsoidToPolygons.udt_Polygon(0 To EllipsoidToPolygons.l_NumberPolygons)

        l_PolyIndex = 0

        '   *************************************************************************************************
        '   ** Create a horizontal ring of polygons at varying depths; start at bottom and theta = 0.
        '   *************************************************************************************************
        For l_HorizPhiIndex = 0 To l_NumberVertPhi - 1

            '   *****************************************************************************************************
            '   ** Assign f_HorizPhiLower and f_HorizPhiUpper using rad.
            '   *****************************************************************************************************
            f_HorizPhiLower = l_HorizPhiIndex * xf_Angle * DTR
            f_HorizPhiUpper = (l_HorizPhiIndex + 1) * xf_Angle * DTR

            '   *****************************************************************************************************
            '   ** Define a series of arcs moving from the bottom point to top point of the current ellipsoid face.
            '   *****************************************************************************************************
            For l_VertThetaIndex = 0 To l_NumberVertTheta - 1

                '   *************************************************************************************************
                '   ** Increment current polygon index.
                '   *************************************************************************************************
                l_PolyIndex = l_PolyIndex + 1

                '   *************************************************************************************************
                '   ** Assign f_VertThetaLower and f_VertThetaUpper using rad.
                '   *************************************************************************************************
                f_VertThetaLower = l_VertThetaIndex * xf_Angle * DTR
                f_VertThetaUpper = (l_VertThetaIndex + 1) * xf_Angle * DTR

                Select Case l_VertThetaIndex

                    '   *********************************************************************************************
                    '   ** At botom of ellipsoid, create triangle using top arc as polygon base.
                    '   *********************************************************************************************
                    Case 0

                        EllipsoidToPolygons.udt_Polygon(l_PolyIndex).l_NumberVertices = 3
                        ReDim EllipsoidToPolygons.udt_Polygon(l_PolyIndex).udt_Vertex(0 To EllipsoidToPolygons.udt_Polygon(l_PolyIndex).l_NumberVertices)

                        '   ** Bottom of ellipsoid.
                        EllipsoidToPolygons.udt_Polygon(l_PolyIndex).udt_Vertex(1) = EllipsoidRadius(xf_Rx / 2.0#, xf_Ry / 2.0#, xf_Rz / 2.0#, f_VertThetaLower, f_HorizPhiLower)

                        '   ** Upper left point of current arc.
                        EllipsoidToPolygons.udt_Polygon(l_PolyIndex).udt_Vertex(2) = EllipsoidRadius(xf_Rx / 2.0#, xf_Ry / 2.0#, xf_Rz / 2.0#, f_VertThetaUpper, f_HorizPhiUpper)

                        '   ** Upper right point of current arc.
                        EllipsoidToPolygons.udt_Polygon(l_PolyIndex).udt_Vertex(3) = EllipsoidRadius(xf_Rx / 2.0#, xf_Ry / 2.0#, xf_Rz / 2.0#, f_VertThetaUpper, f_HorizPhiLower)


                    Case l_NumberVertTheta - 1

                        EllipsoidToPolygons.udt_Polygon(l_PolyIndex).l_NumberVertices = 3
                        ReDim EllipsoidToPolygons.udt_Polygon(l_PolyIndex).udt_Vertex(0 To EllipsoidToPolygons.udt_Polygon(l_PolyIndex).l_NumberVertices)

                        '   ** Lower left point of current arc.
                        EllipsoidToPolygons.udt_Polygon(l_PolyIndex).udt_Vertex(1) = EllipsoidRadius(xf_Rx / 2.0#, xf_Ry / 2.0#, xf_Rz / 2.0#, f_VertThetaLower, f_HorizPhiLower)

                        '   ** Lower right point of current arc.
                        EllipsoidToPolygons.udt_Polygon(l_PolyIndex).udt_Vertex(2) = EllipsoidRadius(xf_Rx / 2.0#, xf_Ry / 2.0#, xf_Rz / 2.0#, f_VertThetaLower, f_HorizPhiUpper)

                        '   ** Top of ellipsoid.
                        EllipsoidToPolygons.udt_Polygon(l_PolyIndex).udt_Vertex(3) = EllipsoidRadius(xf_Rx / 2.0#, xf_Ry / 2.0#, xf_Rz / 2.0#, f_VertThetaUpper, f_HorizPhiLower)


                    Case Else

                        EllipsoidToPolygons.udt_Polygon(l_PolyIndex).l_NumberVertices = 4
                        ReDim EllipsoidToPolygons.udt_Polygon(l_PolyIndex).udt_Vertex(0 To EllipsoidToPolygons.udt_Polygon(l_PolyIndex).l_NumberVertices)


                        EllipsoidToPolygons.udt_Polygon(l_PolyIndex).udt_Vertex(1) = EllipsoidRadius(xf_Rx / 2.0#, xf_Ry / 2.0#, xf_Rz / 2.0#, f_VertThetaLower, f_HorizPhiLower)

                        '   ** Lower right point of current arc.
                        EllipsoidToPolygons.udt_Polygon(l_PolyIndex).udt_Vertex(2) = EllipsoidRadius(xf_Rx / 2.0#, xf_Ry / 2.0#, xf_Rz / 2.0#, f_VertThetaLower, f_HorizPhiUpper)

                        '   ** Upper right point of current arc.
                        EllipsoidToPolygons.udt_Polygon(l_PolyIndex).udt_Vertex(3) = EllipsoidRadius(xf_Rx / 2.0#, xf_Ry / 2.0#, xf_Rz / 2.0#, f_VertThetaUpper, f_HorizPhiUpper)

                        '   ** Upper left point of current arc.
                        EllipsoidToPolygons.udt_Polygon(l_PolyIndex).udt_Vertex(4) = EllipsoidRadius(xf_Rx / 2.0#, xf_Ry / 2.0#, xf_Rz / 2.0#, f_VertThetaUpper, f_HorizPhiLower)

                End Select

            Next l_VertThetaIndex

        Next l_HorizPhiIndex

    End Function

    Private Function EllipsoidRadius(xf_W As Single, xf_L As Single, xf_H As Single, xf_Theta As Single, xf_Psi As Single) As type_3D

        '   ********************************************************************************************************************************************************************
        '   **  >>> EllipsoidRadius <<<
        '   ********************************************************************************************************************************************************************
        '   **  PURPOSE: Calculate the vector from the center of an ellipsoid to its surface.
        '   **
        '   **  CALLED_BY: EllipsoidToPolygons
        '   **
        '   **  ARGUMENTS: 1. "xf_W"           Contains: Depth of ellipsoid                                               DataType: Single
        '   **             2. "xf_L"           Contains: Length of ellipsoid                                              DataType: Single
        '   **             3. "xf_H"           Contains: Height of ellipsoid                                              DataType: Single
        '   **             4. "xf_Theta"       Contains: Angle formed between vector and z-axis in z-x plane (vertical)   DataType: Single
        '   **             5. "xf_Psi"         Contains: Angle formed between vector and x-axis in x-y plane (horizontal) DataType: Single
        '   **
        '   **  RETURNS: DataType: type_3D
        '   **
        '   **  LOCAL: 1. "Cosine_Theta"       Contains: Cosine(xf_Theta).      DataType: Single
        '   **         2. "Sine_Theta"         Contains: Sine(xf_Theta).        DataType: Single
        '   **         3. "Cosine_Phi"         Contains: Cosine(xf_Psi).        DataType: Single
        '   **         4. "Sine_Phi"           Contains: Sine(xf_Psi).          DataType: Single
        '   **         5. "f_Root"             Contains: Distance from center to surface.   DataType: Single
        '   **
        '   **  VB_CONTROLS_USED: Nothing.
        '   ********************************************************************************************************************************************************************
        Dim f_Root As Single
        Dim Cosine_Theta As Single
        Dim Sine_Theta As Single
        Dim Cosine_Phi As Single
        Dim Sine_Phi As Single


        '   ************************************************************************************************
        '   ** Use intermediate variables to calculate these values once.
        '   ************************************************************************************************
        Sine_Theta = Sin(xf_Theta)
        Cosine_Theta = Cos(xf_Theta)
        Sine_Phi = Sin(xf_Psi)
        Cosine_Phi = Cos(xf_Psi)

        '   ************************************************************************************************
        '   ** Calculate the root
        '   ************************************************************************************************
        f_Root = Sqrt(1.0F / (Sine_Theta * Sine_Theta * Cosine_Phi * Cosine_Phi / (xf_W * xf_W) + Sine_Theta * Sine_Theta * Sine_Phi * Sine_Phi / (xf_L * xf_L) + Cosine_Theta * Cosine_Theta / (xf_H * xf_H)))

        '   ************************************************************************************************
        '   ** Cartesian Coordinates.
        '   ************************************************************************************************
        EllipsoidRadius.X = f_Root * Sine_Theta * Cosine_Phi
        EllipsoidRadius.Y = f_Root * Sine_Theta * Sine_Phi
        EllipsoidRadius.Z = -f_Root * Cosine_Theta


    End Function


#End Region

#Region "Vector"
    Public Function AssignCS(xu_i As type_3D, xu_j As type_3D, xu_k As type_3D) As type_CoordinateSystem

        '   ********************************************************************************************************************************************************************
        '   **  >>> AssignCS <<<
        '   ********************************************************************************************************************************************************************
        '   **  PURPOSE: Assign vectors to a coordinate system.
        '   **
        '   **  CALLED_BY: CreateLuminousPolygons.
        '   **
        '   **  ARGUMENTS: 1. "xu_i"           Contains: Unit vector from the origin in the direction of the x axis.         DataType: type_3D
        '   **             2. "xu_j"           Contains: Unit vector from the origin in the direction of the y axis.         DataType: type_3D
        '   **             3. "xu_k"           Contains: Unit vector from the origin in the direction of the z axis.         DataType: type_3D
        '   **
        '   **  RETURNS: DataType: type_CoordinateSystem
        '   **
        '   **  LOCAL: Nothing.
        '   **
        '   **  USER_DEF_TYPES: type_CoordinateSystem           Member of: PhotoDataOps.
        '   **                  type_3D                         Member of: PhotoDataOps.
        '   **
        '   **  VB_CONTROLS_USED: Nothing.
        '   ********************************************************************************************************************************************************************
        AssignCS.i = xu_i
        AssignCS.j = xu_j
        AssignCS.k = xu_k

    End Function

    Public Function VectorsDot(xu_Vector1 As type_3D, xu_Vector2 As type_3D) As Single

        '   ********************************************************************************************************************************************************************
        '   **  >>> VectorsDot <<<
        '   ********************************************************************************************************************************************************************
        '   **  PURPOSE: Find the dot produt of two vectors.
        '   **
        '   **  CALLED_BY: PhotoDataOps.CalcApparentArea
        '   **
        '   **  ARGUMENTS: 1. "xu_Vector1"           Contains: First vector to find the dot product of.           DataType: type_3D
        '   **             2. "xu_Vector2"           Contains: Second vector to find the dot product of.          DataType: type_3D
        '   **
        '   **  RETURNS: DataType: Single
        '   **
        '   **  LOCAL: Nothing.
        '   **
        '   **  USER_DEF_TYPES: type_3D         Member of: PhotoDataOps.
        '   **
        '   **  VB_CONTROLS_USED: Nothing.
        '   ********************************************************************************************************************************************************************
        VectorsDot = xu_Vector1.X * xu_Vector2.X + xu_Vector1.Y * xu_Vector2.Y + xu_Vector1.Z * xu_Vector2.Z

    End Function

    Public Function VectorTransformForward(xu_Vector As type_3D, xu_LCS As type_CoordinateSystem) As type_3D

        '   ********************************************************************************************************************************************************************
        '   **  >>> VectorTransformForward <<<
        '   ********************************************************************************************************************************************************************
        '   **  PURPOSE: Transform a vector from local to global coordinates.
        '   **
        '   **  CALLED_BY: PhotoDataOps.EllipseToPolygon.
        '   **
        '   **  ARGUMENTS: 1. "xu_Vector"           Contains: Vector with local coordinates to be transformed.                   DataType: type_3D
        '   **             1. "xu_LCS"              Contains: Local coordinate system to define local coordinates of Vector.     DataType: type_CoordinateSystem
        '   **
        '   **  RETURNS: DataType: type_3D.
        '   **
        '   **  LOCAL: Nothing.
        '   **
        '   **  USER_DEF_TYPES: type_3D                     Member of: PhotoDataOps.
        '   **                  type_CoordinateSystem      Member of: PhotoDataOps
        '   **
        '   **  VB_CONTROLS_USED: Nothing.
        '   ********************************************************************************************************************************************************************
        VectorTransformForward.X = xu_Vector.X * xu_LCS.i.X + xu_Vector.Y * xu_LCS.j.X + xu_Vector.Z * xu_LCS.k.X

        VectorTransformForward.Y = xu_Vector.X * xu_LCS.i.Y + xu_Vector.Y * xu_LCS.j.Y + xu_Vector.Z * xu_LCS.k.Y

        VectorTransformForward.Z = xu_Vector.X * xu_LCS.i.Z + xu_Vector.Y * xu_LCS.j.Z + xu_Vector.Z * xu_LCS.k.Z

    End Function

    Public Function VectorsSubtract(xu_Vector1 As type_3D, xu_Vector2 As type_3D) As type_3D

        '   ********************************************************************************************************************************************************************
        '   **  >>> VectorsSubtract <<<
        '   ********************************************************************************************************************************************************************
        '   **  PURPOSE: Subtract xu_Vector2 from xu_Vector1 and return the difference.
        '   **
        '   **  CALLED_BY: PhotoDataOps.PolygonNormalArea.
        '   **
        '   **  ARGUMENTS: 1. "xu_Vector1"           Contains: Vector that xu_Vector2 will be subtracted from.        DataType: type_3D
        '   **             1. "xu_Vector2"           Contains: Vector to be subtracted from xu_Vector1.               DataType: type_3D
        '   **
        '   **  RETURNS: DataType: type_3D.
        '   **
        '   **  LOCAL: Nothing.
        '   **
        '   **  USER_DEF_TYPES: type_3D           Member of: PhotoDataOps.
        '   **
        '   **  VB_CONTROLS_USED: Nothing.
        '   ********************************************************************************************************************************************************************
        VectorsSubtract.X = xu_Vector1.X - xu_Vector2.X
        VectorsSubtract.Y = xu_Vector1.Y - xu_Vector2.Y
        VectorsSubtract.Z = xu_Vector1.Z - xu_Vector2.Z

    End Function

    Public Function VectorsAdd(xu_Vector1 As type_3D, xu_Vector2 As type_3D) As type_3D

        '   ********************************************************************************************************************************************************************
        '   **  >>> VectorsAdd <<<
        '   ********************************************************************************************************************************************************************
        '   **  PURPOSE: Add xu_Vector1 and xu_Vector2.
        '   **
        '   **  CALLED_BY: PhotoDataOps.EllipseToPolygon.
        '   **             PhotoDataOps.PolygonNormalArea.
        '   **
        '   **  ARGUMENTS: 1. "xu_Vector1"           Contains: First vector to be added.      DataType: type_3D
        '   **             1. "xu_Vector2"           Contains: Second vector to be added.     DataType: type_3D
        '   **
        '   **  RETURNS: DataType: type_3D.
        '   **
        '   **  LOCAL: Nothing.
        '   **
        '   **  USER_DEF_TYPES: type_3D           Member of: PhotoDataOps.
        '   **
        '   **  VB_CONTROLS_USED: Nothing.
        '   ********************************************************************************************************************************************************************
        VectorsAdd.X = xu_Vector1.X + xu_Vector2.X
        VectorsAdd.Y = xu_Vector1.Y + xu_Vector2.Y
        VectorsAdd.Z = xu_Vector1.Z + xu_Vector2.Z


    End Function

    Public Function VectorNormalize(xu_Vector As type_3D, Optional ByRef xb_ErrorFlag As Boolean = False) As type_3D

        '   ********************************************************************************************************************************************************************
        '   **  >>> VectorNormalize <<<
        '   ********************************************************************************************************************************************************************
        '   -- "VectorNormalize()" finds the normal(unit vector) of the supplied vector.

        '   **  PURPOSE: Normalize a 3D vector.
        '   **
        '   **  CALLED_BY: PhotoDataOps.PolygonNormalArea.
        '   **
        '   **  ARGUMENTS: 1. "xu_Vector"           Contains: Vector to be normalized.       DataType: type_3D
        '   **             2. "xb_ErrorFlag"        Contains: Flag indicating validity.      DataType: Boolean
        '   **
        '   **  RETURNS: DataType: type_3D.
        '   **
        '   **  LOCAL: 1. "f_Magnitude"           Contains: Magnitude of Vector.       DataType: Single
        '   **
        '   **  USER_DEF_TYPES: type_3D      Member of: PhotoDataOps.
        '   **
        '   **  VB_CONTROLS_USED: Nothing.
        '   ********************************************************************************************************************************************************************

        Dim f_Magnitude As Single


        '   **********************************************************************************************************************************
        '   ** Calculate magnitude of vector.
        '   **********************************************************************************************************************************
        f_Magnitude = VectorMagnitude(xu_Vector)


        If f_Magnitude < 0.0000001 Then

            xb_ErrorFlag = True
            VectorNormalize = xu_Vector

        Else

            xb_ErrorFlag = False
            VectorNormalize = VectorRealDivide(xu_Vector, f_Magnitude)
        End If

    End Function

    Public Function VectorRealDivide(xu_Vector As type_3D, xf_Real As Single) As type_3D

        '   ********************************************************************************************************************************************************************
        '   **  >>> VectorRealDivide <<<
        '   ********************************************************************************************************************************************************************
        '   ** PURPOSE: Divide each vector component by a Single.
        '   **
        '   **  CALLED_BY: PhotoDataOps.PolygonNormalArea.
        '   **             PhotoDataOps.VectorNormalize.
        '   **
        '   **  ARGUMENTS: 1. "xu_Vector"           Contains: x,y,z coordinates of extent components.          DataType: type_3D
        '   **             2. "xf_Real"             Contains: Value of divisor.                                DataType: Single
        '   **
        '   **  RETURNS: DataType: type_3D.
        '   **
        '   **  LOCAL: Nothing.
        '   **
        '   **  USER_DEF_TYPES: type_3D                      Member of: PhotoDataOps.
        '   **
        '   **  VB_CONTROLS_USED: Nothing.
        '   ********************************************************************************************************************************************************************

        If xf_Real <> 0.0# Then

            VectorRealDivide.X = xu_Vector.X / xf_Real
            VectorRealDivide.Y = xu_Vector.Y / xf_Real
            VectorRealDivide.Z = xu_Vector.Z / xf_Real

        Else

            VectorRealDivide.X = xu_Vector.X
            VectorRealDivide.Y = xu_Vector.Y
            VectorRealDivide.Z = xu_Vector.Z

        End If

    End Function

    Public Function VectorMagnitude(xu_Vector As type_3D) As Single

        '   ********************************************************************************************************************************************************************
        '   **  >>> VectorMagnitude <<<
        '   ********************************************************************************************************************************************************************
        '   -- "VectorMagnitude()" finds the magnitude of the supplied vector.

        '   **  PURPOSE: Calculate magnitude of a vector.
        '   **
        '   **  CALLED_BY: PhotoDataOps.PolygonNormalArea.
        '   **             PhotoDataOps.VectorNormalize.
        '   **
        '   **  ARGUMENTS: 1. "xu_Vector"           Contains: Vector to find magnitude.      DataType: type_3D
        '   **
        '   **  RETURNS: DataType: Single
        '   **
        '   **  USER_DEF_TYPES: type_3D      Member of: PhotoDataOps.
        '   **
        '   **  VB_CONTROLS_USED: Nothing.
        '   ********************************************************************************************************************************************************************


        VectorMagnitude = Sqrt(xu_Vector.X * xu_Vector.X + xu_Vector.Y * xu_Vector.Y + xu_Vector.Z * xu_Vector.Z)

    End Function

    Public Function VectorsCross(xu_Vector1 As type_3D, xu_Vector2 As type_3D) As type_3D

        '   ****************************************************************************************
        '   ** Define new vector with the x component equaling
        '   ** The y component of xu_Vector1 times the z component of xu_Vector2 minus
        '   ** The z component of xu_Vector1 times the y component of xu_Vector2
        '   ****************************************************************************************
        VectorsCross.X = xu_Vector1.Y * xu_Vector2.Z - xu_Vector1.Z * xu_Vector2.Y
        VectorsCross.Y = xu_Vector1.Z * xu_Vector2.X - xu_Vector1.X * xu_Vector2.Z
        VectorsCross.Z = xu_Vector1.X * xu_Vector2.Y - xu_Vector1.Y * xu_Vector2.X

    End Function

#End Region

    Private Sub CsConstants()
        UnitCS.i.X = 1.0#
        UnitCS.i.Y = 0.0#
        UnitCS.i.Z = 0.0#

        UnitCS.j.X = 0.0#
        UnitCS.j.Y = 1.0#
        UnitCS.j.Z = 0.0#

        UnitCS.k.X = 0.0#
        UnitCS.k.Y = 0.0#
        UnitCS.k.Z = 1.0#
    End Sub

    Public Sub New(myDC As DataClass)

        DC = myDC
        '   *****************************************************************************************************
        '   ** Constant coordinate systems.
        '   *****************************************************************************************************
        CsConstants()

    End Sub
End Class
