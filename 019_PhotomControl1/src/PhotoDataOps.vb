Public Class PhotoDataOps
    'This class is used for all miscellaneous functions required by the photometry centers(Cntr_Lum and CntrV_Lum)
    'that aren't already done for us in the namespace
    Private DC As DataClass  '//Declare the Data Class dependency

    ''' <summary>
    ''' Holds the luminous shape once it is built. The y-z and x-z rectangles and the ellipse-based
    ''' shapes fill elements starting at 1. The x-y rectangle and the box fill elements starting at
    ''' 0.
    ''' </summary>
    Private mudt_LumPolygons As type_Polygons
    ''' <summary>
    ''' Identity axes, set once by CsConstants from the constructor.
    ''' </summary>
    Private UnitCS As type_CoordinateSystem

    Public Function Assign2D(ByVal X As Single, ByVal Y As Single) As type_2D
        'Copy the values passed to the function into the components of the
        'returned User Defined Type.
        'Declare function's return type = User Defined Type.
        '--------------------------------------------------
        'Assign values to the returned UDT's components
        Assign2D.X = X
        Assign2D.Y = Y
    End Function

    Public Function Assign3D(ByVal X As Single, ByVal Y As Single, ByVal Z As Single) As type_3D
        'Copy the values passed to the function into the components of the
        'returned User Defined Type.
        'Declare function's return type = UDT
        '-------------------------------------------------------
        'Assign values to the returned UDT's components
        Assign3D.X = X
        Assign3D.Y = Y
        Assign3D.Z = Z
    End Function

    ''' <summary>
    ''' The polygons are built on the first call that finds l_NumberPolygons at 0 and are reused
    ''' after that. Changes to the luminous dimensions of DC after that first call are therefore not
    ''' picked up by this instance. When the sign pattern of the dimensions matches no shape, the
    ''' count stays 0, the result is 0, and every later call tries to build the shape again.
    ''' </summary>
    Public Function CalcApparentArea(ByVal xf_HorizAngle As Single, _
                                            ByVal xf_VertAngle As Single) _
                                            As Single
        '--------------------------------------------------------
        'Returns the apparent luminous area of the lamp as seen from the
        'direction given by the horizontal and vertical angles (degrees)
        '--------------------------------------------------------
        Dim l_PolyCnt As Long
        Dim u_VectorZero As type_3D
        Dim f_ApparentArea, f_MagAreaNormalDotUnitS, f_Phi As Single

        'Convert to Radians.
        Dim f_Theta As Single = xf_VertAngle * 0.017453292!
        ' 0.017453292 is pi/180; for example, 30 degrees becomes 0.5235988 radians.
        f_Phi = xf_HorizAngle * 0.017453292!
        'Calculate the unit vector in the viewing direction
        u_VectorZero.X = System.Math.Sin(f_Phi) _
        * System.Math.Sin(f_Theta)
        u_VectorZero.Y = System.Math.Cos(f_Phi) _
                        * System.Math.Sin(f_Theta)
        ' The vector has unit length for any pair of angles. At vertical 0 it is (0, 0, -1),
        ' pointing straight down. At vertical 90 and horizontal 0 it is (0, 1, 0), and at vertical
        ' 90 and horizontal 90 it is (1, 0, 0).
        u_VectorZero.Z = -System.Math.Cos(f_Theta)
        'Have we already defined the source dimensions for this call?
        If mudt_LumPolygons.l_NumberPolygons = 0 Then
            'We need to create the luminous polygons from
            'the definition given in the photometric data
            'CreateLuminousPolygons converts the ellipses that define
            'the lamp luminous area to polygons with the following
            'rules:
            '1. The center of each polygon is at the origin of the
            'luminance coordinate system.
            '2. The luminous shape is always centered at 0,0,0
            '3. The number of vertices is uniform for all ellipses in
            'a given calculation based on an angular spacing in the
            'horizontal direction.
            '--------------------------------------------------
            CreateLuminousPolygons()
        End If
        'Init the return variable.
        f_ApparentArea = 0
        Dim u_PolyArea As type_3D
        Dim f_PolyArea As Single
        'Loop through each lamp luminous source polygon and
        'sum into the area for this lamp
        For l_PolyCnt = 0 To mudt_LumPolygons.l_NumberPolygons
            'Shapes stored from element 1 leave element 0 without vertices
            If mudt_LumPolygons.udt_Polygon(l_PolyCnt).udt_Vertex Is Nothing Then Continue For
            'Get the unit area vector of the polygon and its area
            u_PolyArea = PolygonNormalArea(mudt_LumPolygons.udt_Polygon(l_PolyCnt), _
                                                    f_PolyArea)
            'Project the polygon's normal onto the angle from which the
            'luminaire is being viewed
            f_MagAreaNormalDotUnitS = VectorsDot(u_PolyArea, u_VectorZero)
            'Vectors in the opposite direction do not contribute to area
            If f_MagAreaNormalDotUnitS > 0 Then
                ' Only polygons whose normal lies within 90 degrees of the viewing vector add
                ' area, and an edge-on polygon adds nothing. A closed surface wound outward
                ' therefore adds only the faces turned toward the viewer. Example: a polygon of
                ' area 2 facing (0, 0, -1), seen from vertical 60 degrees, has a dot product of
                ' 0.5 and adds 1.0.
                f_ApparentArea += f_PolyArea * f_MagAreaNormalDotUnitS
            End If
        Next l_PolyCnt
        ' The sum is 0 when no polygon faces the viewer or when no polygons exist.
        Return f_ApparentArea
    End Function

    ''' <summary>
    ''' The vertices are the last l_NumberVertices elements of the array, starting at element F.
    ''' The area vector is summed as a fan of triangles from vertex F. For each k from F + 1 to
    ''' F + l_NumberVertices - 2 it adds half of (V(k) - V(F)) x (V(k+1) - V(F)). Example: (0,0,0),
    ''' (1,0,0), (1,1,0), (0,1,0) with l_NumberVertices = 4 give (0,0,0.5) + (0,0,0.5) = (0,0,1),
    ''' which is area 1 with normal +Z. Vertices running counterclockwise seen from the normal's tip
    ''' give that normal, and reversing their order flips it. Only elements F to the upper bound
    ''' are read.
    ''' </summary>
    Public Function PolygonNormalArea(ByVal xu_Polygon As type_Polygon, _
                                        Optional ByRef xf_Area As Single = 0) As type_3D
        'The outline of the polygon is checked and the area vector, whose direction is
        'normal to the polygon is calculated.  The magnitude of the area vector is the
        'area of the polygon.
        '   Area vector is calculated per the following formula:
        'US = (1/2)UAB X UAC + (1/2)UAC X UAD + ... + (1/2)UAN-1 X UAN
        'where US = area vector, UAX = vector from vertex A to vertex X, the direction
        'of the area vector found in the above formula follows the right-hand rule
        '   UX X UY = direction perpendicular to the UX, UY plane as found by the
        'right-hand rule where UX, UY are vectors from some origin P
        '-------------------------------------------------------
        Dim l_VertexCnt As Long
        Dim l_First As Long
        Dim Flag As Boolean
        Dim u_PrevNormalizedRadius, u_NextNormalizedRadius As type_3D
        Dim u_PolyArea As type_3D

        'Start with 0 area
        u_PolyArea = Assign3D(0, 0, 0)
        'Find the first two adjacent normalized radius
        'The number of vertices is always at least three
        'One choice of adjacent vertices is the first two
        l_First = xu_Polygon.udt_Vertex.GetUpperBound(0) - xu_Polygon.l_NumberVertices + 1
        u_NextNormalizedRadius = VectorsSubtract(xu_Polygon.udt_Vertex(l_First + 1), _
                                                xu_Polygon.udt_Vertex(l_First))
        ' Each edge is measured from the first vertex, the corner shared by every triangle of the
        ' fan. The edge to the second vertex is set up first so each pass can reuse the previous
        ' edge. The loop does not run when l_NumberVertices is below 3, which leaves a zero area
        ' vector. Two elements are still read, so the vertex array needs at least two elements.
        For l_VertexCnt = l_First + 1 To l_First + xu_Polygon.l_NumberVertices - 2
            'Save the normalized radius of the last pair
            u_PrevNormalizedRadius = u_NextNormalizedRadius
            u_NextNormalizedRadius = VectorsSubtract(xu_Polygon.udt_Vertex(l_VertexCnt + 1), _
                                                      xu_Polygon.udt_Vertex(l_First))
            'Add the vector triangle formed by the pair and the base to the area vector
            u_PolyArea = VectorsAdd(u_PolyArea, VectorRealDivide(VectorsCross(u_PrevNormalizedRadius, _
                                                                            u_NextNormalizedRadius), 2))
        Next l_VertexCnt
        'Return the magnitude of the area vector as the area of the polygon
        xf_Area = VectorMagnitude(u_PolyArea)
        'Return the unit area vector
        Return VectorNormalize(u_PolyArea, Flag)
    End Function

    Public Function VectorsSubtract(ByVal xu_Vector1 As type_3D, _
                      ByVal xu_Vector2 As type_3D) As type_3D
        'Subtracts the corresponding component in the second vector from the
        'first vector
        'Copy each component from the two vectors passed to the function
        'into the components of the returned User Defined Type.
        'this gives the affect of subtracting two respective components of the vectors
        'A.X - B.X, A.Y - B.Y, A.Z - B.Z
        'Declare the function's return type = UDT.
        '-----------------------------------------------------------
        'Subtract components to create the returned UDT.
        VectorsSubtract.X = xu_Vector1.X - xu_Vector2.X
        VectorsSubtract.Y = xu_Vector1.Y - xu_Vector2.Y
        VectorsSubtract.Z = xu_Vector1.Z - xu_Vector2.Z
    End Function

    Public Function VectorsAdd(ByVal xu_Vector1 As type_3D, _
                        ByVal xu_Vector2 As type_3D) As type_3D
        'Add the corresponding component in the second vector to the
        'first vector
        'Copy each component from the two vectors passed to the function
        'into the components of the returned User Defined Type.
        'this gives the affect of adding two respective components of the vectors
        'A.X + B.X, A.Y + B.Y, A.Z + B.Z
        'Declare the function's return type = UDT.
        '-----------------------------------------------------------
        'Add components to create the returned UDT.
        VectorsAdd.X = xu_Vector1.X + xu_Vector2.X
        VectorsAdd.Y = xu_Vector1.Y + xu_Vector2.Y
        VectorsAdd.Z = xu_Vector1.Z + xu_Vector2.Z
    End Function

    Public Function VectorNormalize(ByVal xu_Vector As type_3D, _
                            Optional ByVal xb_ErrorFlag As Boolean = False) _
                            As type_3D
        'returns the unit vector in the direction of the input vector
        'Return the input value unchanged in case
        'the magnitude is < 0.0000001 (essentially 0)
        '---------------------------------------------------------
        Dim f_Magnitude As Single = VectorMagnitude(xu_Vector)
        'Check for 0 magnitude to prevent a divide by 0 error
        If f_Magnitude < 0.0000001 Then
            ' Magnitudes below 0.0000001 count as zero. Such a vector is returned as given rather
            ' than scaled, so the result is a unit vector only when the input is not near zero. A
            ' zero area vector therefore comes back as (0, 0, 0) and adds nothing in
            ' CalcApparentArea.
            xb_ErrorFlag = True
            Return xu_Vector
        Else
            'Notify the calling function that no error occurred
            xb_ErrorFlag = False
            'Return a unit vector (normalized vector)
            Return VectorRealDivide(xu_Vector, f_Magnitude)
        End If
    End Function

    ''' <summary>
    ''' Only an exact 0 is treated as a zero divisor, and in that case the input is returned as a
    ''' copy instead of being divided.
    ''' </summary>
    Public Function VectorRealDivide(ByVal xu_Vector As type_3D, _
                                     ByVal xf_Real As Single) As type_3D
        'Divides the input vector by a real number.
        'Copy each component of the vector passed to the function
        'into the components of the returned User Defined Type.
        'Declare, the function's return type = UDT.
        '--------------------------------------------------
        'Test for denominator = 0
        If xf_Real <> 0 Then
            'Carry out division to create the returned UDT
            VectorRealDivide.X = xu_Vector.X / xf_Real
            VectorRealDivide.Y = xu_Vector.Y / xf_Real
            VectorRealDivide.Z = xu_Vector.Z / xf_Real
        Else
            'Copy the input vector if the denominator is 0
            VectorRealDivide.X = xu_Vector.X
            VectorRealDivide.Y = xu_Vector.Y
            VectorRealDivide.Z = xu_Vector.Z
        End If
    End Function

    ''' <summary>
    ''' Math.Sqrt works in Double, and the result is narrowed to Single on return. Example: (3, 4,
    ''' 12) gives 13.
    ''' </summary>
    Public Function VectorMagnitude(ByVal xu_Vector As type_3D) As Single
        'Returns the magnitude of the input Vector using the
        'Pythagorean theorem in three dimensions.
        'Declare, the function's return type = Single (Real number).
        '-------------------------------------------------
        'Carry out calculation to create the returned value
        VectorMagnitude = System.Math.Sqrt(xu_Vector.X * xu_Vector.X + _
                            xu_Vector.Y * xu_Vector.Y + xu_Vector.Z * xu_Vector.Z)
    End Function

    ''' <summary>
    ''' The product is right-handed: (1,0,0) x (0,1,0) = (0,0,1). Swapping the arguments negates the
    ''' result, which turns a polygon's normal around and changes which side CalcApparentArea
    ''' counts.
    ''' </summary>
    Public Function VectorsCross(ByVal xu_Vector1 As type_3D, _
                        ByVal xu_Vector2 As type_3D) As type_3D
        'returns a vector which is the cross product of the two vectors
        '-------------------------------------------------
        'Calculate each component of the cross product and return it.
        VectorsCross.X = xu_Vector1.Y * xu_Vector2.Z - _
            xu_Vector1.Z * xu_Vector2.Y
        VectorsCross.Y = xu_Vector1.Z * xu_Vector2.X - _
                         xu_Vector1.X * xu_Vector2.Z
        VectorsCross.Z = xu_Vector1.X * xu_Vector2.Y - _
                        xu_Vector1.Y * xu_Vector2.X
    End Function

    ''' <summary>
    ''' The sign of each of W, L and H picks the shape. A negative value makes that dimension an
    ''' ellipse axis, with half its absolute value as the radius. A positive value makes it a
    ''' straight edge, and 0 makes the shape flat in that direction. Combinations with no branch
    ''' below set lb_ShapeFound to False and build no polygons.
    ''' </summary>
    Private Sub CreateLuminousPolygons()
        'The purpose of this function is to convert
        'the luminous shape defined by the width, length and height
        'of the lamp to a set of polygons with the following rules:
        '   1. The center of the shape is at the origin of the
        'luminance coordinate system.
        '   2. The number of vertices is uniform for all ellipses in
        'a given calculation based on an angular spacing in the
        'horizontal direction of lf_EllSpacing.
        '---------------------------------------------------------
        Dim l_Cnt As Long
        Dim udt_LuminousCSAxes As type_CoordinateSystem
        Dim lb_ShapeFound As Boolean
        Dim l_V2 As Long
        ' A spacing of 10 degrees gives Int(360 / 10) = 36 vertices per ellipse. An elliptical
        ' cylinder then has 38 polygons (2 ends plus 36 sides), and the ellipsoid has 18 x 36 =
        ' 648.
        Dim lf_EllSpacing As Single = 10.0!

        'Zero polygons
        mudt_LumPolygons.l_NumberPolygons = 0
        'A single polygon
        ReDim mudt_LumPolygons.udt_Polygon(0)

        'Initialize a flag used to indicate if a shape has been
        'found or if a shape couldn't be determined from the
        'definition of the dimensions in the file
        lb_ShapeFound = True

        'Careful with the shape defined in the file, the
        'width, length, height can be positive, negative or
        'zero.  Determine the shape from the definition given.

        If DC.LuminousWidth = 0 Then
            If DC.LuminousLength = 0 Then
                ' Both circles have radius 0.125 whatever the data, lie in the x-y plane, and are
                ' built from the same axes. Their i x j is (0, 0, -1), so both face down.
                If DC.LuminousHeight = 0 Then
                    'W,L,H = 0
                    'Reset the polygon counter to 2
                    mudt_LumPolygons.l_NumberPolygons = 2
                    'resize the polygons to accommodate them
                    ReDim mudt_LumPolygons.udt_Polygon(2)
                    'Create two circles of radius .125
                    udt_LuminousCSAxes = AssignCS(Assign3D(1.0!, 0, 0), _
                                                  Assign3D(0, -1.0!, 0), _
                                                  Assign3D(0, 0, -1.0!))
                    'Create the circles
                    mudt_LumPolygons.udt_Polygon(1) = EllipseToPolygon(0.125!, _
                                                                       0.125!, _
                                                                        udt_LuminousCSAxes, _
                                                                        Assign3D(0, 0, 0), _
                                                                        lf_EllSpacing)
                    mudt_LumPolygons.udt_Polygon(2) = EllipseToPolygon(0.125!, _
                                                                        0.125!, _
                                                                        udt_LuminousCSAxes, _
                                                                        Assign3D(0, 0, 0), _
                                                                        lf_EllSpacing)
                ElseIf DC.LuminousHeight < 0 Then
                    'W=0,L=0,H<0
                    lb_ShapeFound = False
                Else
                    'W,L = 0 and H>0
                    lb_ShapeFound = False
                End If
            ElseIf DC.LuminousLength < 0 Then
                If DC.LuminousHeight = 0 Then
                    'W=0,L<0,H=0
                    lb_ShapeFound = False
                ElseIf DC.LuminousHeight < 0 Then
                    'Shape is 2 y-z plane ellipses with normals
                    'along the positive and negative x-axis directions
                    'W=0,L<0,H<0
                    'Reset the polygon counter to 2
                    mudt_LumPolygons.l_NumberPolygons = 2
                    'resize the polygons to accommodate them
                    ReDim mudt_LumPolygons.udt_Polygon(2)
                    'Create two ellipses
                    'One along the x axis positive direction and one along
                    'the negative direction
                    udt_LuminousCSAxes = AssignCS(Assign3D(0, 1.0!, 0), _
                                                  Assign3D(0, 0, 1.0!), _
                                                  Assign3D(1.0!, 0, 0))
                    ' L and H are negative in this branch, so the absolute value of half of each
                    ' gives the semi-axes; for example L = -0.6 gives 0.3. With i = (0,1,0) and j
                    ' = (0,0,1) the ellipse lies in the y-z plane, and its normal, i x j, is +X.
                    mudt_LumPolygons.udt_Polygon(1) = EllipseToPolygon(System.Math.Abs(DC.LuminousLength / 2), _
                                                                       System.Math.Abs(DC.LuminousHeight / 2), _
                                                                        udt_LuminousCSAxes, _
                                                                        Assign3D(0, 0, 0), _
                                                                        lf_EllSpacing)
                    ' Negating j reverses the direction the vertices run, so this copy's normal is
                    ' -X. k is set to i x j but does not move any vertex, because every local
                    ' vertex has Z = 0.
                    udt_LuminousCSAxes = AssignCS(Assign3D(0, 1.0!, 0), _
                                                  Assign3D(0, 0, -1.0!), _
                                                  Assign3D(-1.0!, 0, 0))
                    mudt_LumPolygons.udt_Polygon(2) = EllipseToPolygon(System.Math.Abs(DC.LuminousLength / 2), _
                                                                       System.Math.Abs(DC.LuminousHeight / 2), _
                                                                        udt_LuminousCSAxes, _
                                                                        Assign3D(0, 0, 0), _
                                                                        lf_EllSpacing)
                Else
                    'W=0,L<0,H>0
                    lb_ShapeFound = False
                End If
            Else
                'W=0 L>0
                'Check for W=0,L>0, H=0 return false if error
                If DC.LuminousHeight = 0 Then
                    lb_ShapeFound = False
                ElseIf DC.LuminousHeight < 0 Then
                    lb_ShapeFound = False
                Else
                    'Shape is a rectangle in the y-z plane, one polygon per side
                    With mudt_LumPolygons
                        'Reset the polygon counter to 2
                        .l_NumberPolygons = 2
                        'resize the polygons to accommodate them
                        ReDim .udt_Polygon(2)
                        'Vertex 1 through 4 is the first polygon
                        .udt_Polygon(1).l_NumberVertices = 4
                        'with 5 vertices, one of them the origin, making them planar
                        ReDim .udt_Polygon(1).udt_Vertex(4)
                        'The plane is the y-z plane so the x value is 0 and the
                        'pattern of y and z would be
                        'Vertex
                        '  1:   -L/2   -H/2
                        '  2:    L/2   -H/2
                        '  3:    L/2    H/2
                        '  4:   -L/2    H/2
                        .udt_Polygon(1).udt_Vertex(1) = Assign3D(0, -DC.LuminousLength / 2.0!, -DC.LuminousHeight / 2.0!)
                        ' Vertices 1 to 4 run counterclockwise in the y-z plane (y across, z up),
                        ' so this side's normal is +X. Element 0 stays at (0,0,0).
                        .udt_Polygon(1).udt_Vertex(2) = Assign3D(0, DC.LuminousLength / 2.0!, -DC.LuminousHeight / 2.0!)
                        .udt_Polygon(1).udt_Vertex(3) = Assign3D(0, DC.LuminousLength / 2.0!, DC.LuminousHeight / 2.0!)
                        .udt_Polygon(1).udt_Vertex(4) = Assign3D(0, -DC.LuminousLength / 2.0!, DC.LuminousHeight / 2.0!)

                        'The other side would run in the opposite direction
                        .udt_Polygon(2).l_NumberVertices = 4
                        'with 5 vertices, one of them the origin, making them planar
                        ReDim .udt_Polygon(2).udt_Vertex(4)
                        'The plane is the y-z plane so the x value is 0 and the
                        'pattern of y and z would be
                        'Vertex
                        '  1:  L/2   -H/2
                        '  2: -L/2   -H/2
                        '  3: -L/2    H/2
                        '  4: L/2     H/2
                        .udt_Polygon(2).udt_Vertex(1) = Assign3D(0, DC.LuminousLength / 2.0!, -DC.LuminousHeight / 2.0!)
                        ' These vertices run the other way, which gives a normal of -X.
                        .udt_Polygon(2).udt_Vertex(2) = Assign3D(0, -DC.LuminousLength / 2.0!, -DC.LuminousHeight / 2.0!)
                        .udt_Polygon(2).udt_Vertex(3) = Assign3D(0, -DC.LuminousLength / 2.0!, DC.LuminousHeight / 2.0!)
                        .udt_Polygon(2).udt_Vertex(4) = Assign3D(0, DC.LuminousLength / 2.0!, DC.LuminousHeight / 2.0!)
                    End With
                End If
            End If
        ElseIf DC.LuminousWidth < 0 Then
            If DC.LuminousLength = 0 Then
                If DC.LuminousHeight = 0 Then
                    'W<0,L=0,H=0
                    lb_ShapeFound = False
                ElseIf DC.LuminousHeight < 0 Then
                    'Shape is 2 x-z plane ellipses with normals
                    'along the positive and negative y axis
                    'W<0,L=0,H<0
                    'Reset the polygon counter to 2
                    mudt_LumPolygons.l_NumberPolygons = 2
                    'resize the polygons to accommodate them
                    ReDim mudt_LumPolygons.udt_Polygon(2)
                    'Create two ellipses
                    'One along the y axis positive direction and one along
                    'the negative direction
                    udt_LuminousCSAxes = AssignCS(Assign3D(1.0!, 0, 0), _
                                                Assign3D(0, 0, 1.0!), _
                                                Assign3D(0, -1.0!, 0))
                    ' i = (1,0,0) and j = (0,0,1) put this ellipse in the x-z plane with normal i
                    ' x j = (0,-1,0).
                    mudt_LumPolygons.udt_Polygon(1) = EllipseToPolygon(System.Math.Abs(DC.LuminousWidth / 2), _
                                                                        System.Math.Abs(DC.LuminousHeight / 2), _
                                                                        udt_LuminousCSAxes, _
                                                                        Assign3D(0, 0, 0), _
                                                                        lf_EllSpacing)
                    ' With j negated, the second ellipse faces +Y.
                    udt_LuminousCSAxes = AssignCS(Assign3D(1.0!, 0, 0), _
                                               Assign3D(0, 0, -1.0!), _
                                                Assign3D(0, 1.0!, 0))
                    mudt_LumPolygons.udt_Polygon(2) = EllipseToPolygon(System.Math.Abs(DC.LuminousWidth / 2), _
                                                                        System.Math.Abs(DC.LuminousHeight / 2), _
                                                                        udt_LuminousCSAxes, _
                                                                        Assign3D(0, 0, 0), _
                                                                        lf_EllSpacing)
                Else
                    'W<0,L=0,H>0
                    lb_ShapeFound = False
                End If
            ElseIf DC.LuminousLength < 0 Then
                ' The first ellipse below uses i = (1,0,0) and j = (0,-1,0), so it faces -Z. The
                ' second uses UnitCS and faces +Z.
                If DC.LuminousHeight = 0 Then
                    '2 x-y plane ellipses with normals
                    'along the positive and negative z axis

                    'Reset the polygon counter to 2
                    mudt_LumPolygons.l_NumberPolygons = 2
                    'resize the polygons to accommodate them
                    ReDim mudt_LumPolygons.udt_Polygon(2)
                    'Create two ellipses, in the x-y plane
                    udt_LuminousCSAxes = AssignCS(Assign3D(1.0!, 0, 0), _
                                                   Assign3D(0, -1.0!, 0), _
                                                   Assign3D(0, 0, -1.0!))
                    'Create the ellipses
                    mudt_LumPolygons.udt_Polygon(1) = EllipseToPolygon(System.Math.Abs(DC.LuminousWidth / 2), _
                                                                       System.Math.Abs(DC.LuminousLength / 2), _
                                                                        udt_LuminousCSAxes, _
                                                                        Assign3D(0, 0, 0), _
                                                                        lf_EllSpacing)
                    ' UnitCS must already hold the identity axes, which the constructor sets. An
                    ' all-zero UnitCS would collapse every vertex onto the center.
                    mudt_LumPolygons.udt_Polygon(2) = EllipseToPolygon(System.Math.Abs(DC.LuminousWidth / 2), _
                                                                       System.Math.Abs(DC.LuminousLength / 2), _
                                                                        UnitCS, _
                                                                        Assign3D(0, 0, 0), _
                                                                        lf_EllSpacing)

                ElseIf DC.LuminousHeight < 0 Then
                    'Shape is an ellipsoid
                    'W<0,L<0,H<0
                    mudt_LumPolygons = EllipsoidToPolygons(System.Math.Abs(DC.LuminousWidth), _
                                        System.Math.Abs(DC.LuminousLength), _
                                        System.Math.Abs(DC.LuminousHeight), _
                                        lf_EllSpacing)
                Else
                    'Elliptical cylinder with axis in the z direction
                    'W<0,L<0,H>0
                    With mudt_LumPolygons
                        'Reset the polygon counter to 2
                        .l_NumberPolygons = 2
                        'resize the polygons to accommodate them
                        ReDim .udt_Polygon(2)
                        'Create two ellipses, in the x-y plane
                        udt_LuminousCSAxes = AssignCS(Assign3D(1.0!, 0, 0), _
                                                       Assign3D(0, -1.0!, 0), _
                                                       Assign3D(0, 0, -1.0!))
                        ' H is positive in this branch, so this end sits at z = -H/2 and, with j =
                        ' (0,-1,0), faces -Z. The end at +H/2 uses UnitCS and faces +Z.
                        .udt_Polygon(1) = EllipseToPolygon(System.Math.Abs(DC.LuminousWidth / 2), _
                                                           System.Math.Abs(DC.LuminousLength / 2), _
                                                            udt_LuminousCSAxes, _
                                                            Assign3D(0, 0, -DC.LuminousHeight / 2), _
                                                            lf_EllSpacing)
                        .udt_Polygon(2) = EllipseToPolygon(System.Math.Abs(DC.LuminousWidth / 2), _
                                                           System.Math.Abs(DC.LuminousLength / 2), _
                                                            UnitCS, _
                                                            Assign3D(0, 0, DC.LuminousHeight / 2), _
                                                            lf_EllSpacing)
                        'Add one polygon per vertex for the cylindrical face
                        .l_NumberPolygons += .udt_Polygon(2).l_NumberVertices
                        ' ReDim Preserve keeps the two end ellipses in elements 1 and 2. It grows
                        ' the array to 2 + n, one side face per vertex of ellipse 2.
                        ReDim Preserve .udt_Polygon(.l_NumberPolygons)
                        'create the cylindrical face
                        For l_Cnt = 1 To .udt_Polygon(2).l_NumberVertices
                            'dimension the vertices to a rectangle
                            .udt_Polygon(2 + l_Cnt).l_NumberVertices = 4
                            ' l_V2 is 1 + (l_Cnt Mod n), because Mod binds tighter than +. With n
                            ' = 36, l_Cnt = 35 gives 36 and l_Cnt = 36 gives 1, which closes the
                            ' ring of side faces back onto the first vertex.
                            ReDim .udt_Polygon(2 + l_Cnt).udt_Vertex(4)
                            'find out what the adjacent vertex number is
                            l_V2 = 1 + l_Cnt Mod .udt_Polygon(2).l_NumberVertices
                            'set up the two vertices at the top and bottom of the current
                            'vertex and of the adjacent vertex
                            .udt_Polygon(2 + l_Cnt).udt_Vertex(1) = Assign3D(.udt_Polygon(2).udt_Vertex(l_V2).X, _
                                                                             .udt_Polygon(2).udt_Vertex(l_V2).Y, _
                                                                             DC.LuminousHeight / 2)
                            ' The vertex order is V2 top, l_Cnt top, l_Cnt bottom, V2 bottom.
                            ' Because ellipse 2 runs counterclockwise about +Z, this order makes
                            ' each side face's normal point away from the axis.
                            .udt_Polygon(2 + l_Cnt).udt_Vertex(2) = Assign3D(.udt_Polygon(2).udt_Vertex(l_Cnt).X, _
                                                                            .udt_Polygon(2).udt_Vertex(l_Cnt).Y, _
                                                                            DC.LuminousHeight / 2)
                            .udt_Polygon(2 + l_Cnt).udt_Vertex(3) = Assign3D(.udt_Polygon(2).udt_Vertex(l_Cnt).X, _
                                                                            .udt_Polygon(2).udt_Vertex(l_Cnt).Y, _
                                                                            -DC.LuminousHeight / 2)
                            .udt_Polygon(2 + l_Cnt).udt_Vertex(4) = Assign3D(.udt_Polygon(2).udt_Vertex(l_V2).X, _
                                                                            .udt_Polygon(2).udt_Vertex(l_V2).Y, _
                                                                            -DC.LuminousHeight / 2)
                        Next l_Cnt
                    End With
                End If
            Else
                'W<0,L>0
                'Check for H=0
                If DC.LuminousHeight = 0 Then
                    lb_ShapeFound = False
                ElseIf DC.LuminousHeight < 0 Then
                    'Elliptical cylinder with axis in the y direction
                    'W<0,L>0,H<0
                    With mudt_LumPolygons
                        'Reset the polygon counter to 2
                        .l_NumberPolygons = 2
                        'resize the polygons to accommodate them
                        ReDim .udt_Polygon(2)
                        'Create two ellipses, in the x-z plane
                        udt_LuminousCSAxes = AssignCS(Assign3D(1.0!, 0, 0), _
                                                      Assign3D(0, 0, 1.0!), _
                                                      Assign3D(0, -1.0!, 0))
                        ' This end sits at y = -L/2 and, with i x j = (0,-1,0), faces -Y. The end
                        ' at +L/2 negates j and faces +Y. The side faces below copy X and Z from
                        ' ellipse 2 and replace Y with -L/2 or +L/2.
                        .udt_Polygon(1) = EllipseToPolygon(System.Math.Abs(DC.LuminousWidth / 2), _
                                                           System.Math.Abs(DC.LuminousHeight / 2), _
                                                            udt_LuminousCSAxes, _
                                                            Assign3D(0, -DC.LuminousLength / 2.0!, 0), _
                                                            lf_EllSpacing)

                        udt_LuminousCSAxes = AssignCS(Assign3D(1.0!, 0, 0), _
                                                          Assign3D(0, 0, -1.0!), _
                                                      Assign3D(0, 1.0!, 0))
                        .udt_Polygon(2) = EllipseToPolygon(System.Math.Abs(DC.LuminousWidth / 2), _
                                                           System.Math.Abs(DC.LuminousHeight / 2), _
                                                            udt_LuminousCSAxes, _
                                                            Assign3D(0, DC.LuminousLength / 2.0!, 0), _
                                                            lf_EllSpacing)

                        'Add one polygon per vertex for the cylindrical face
                        .l_NumberPolygons += .udt_Polygon(2).l_NumberVertices
                        ReDim Preserve .udt_Polygon(.l_NumberPolygons)
                        'create the cylindrical face
                        For l_Cnt = 1 To .udt_Polygon(2).l_NumberVertices
                            'dimension the vertices to a rectangle
                            .udt_Polygon(2 + l_Cnt).l_NumberVertices = 4
                            ReDim .udt_Polygon(2 + l_Cnt).udt_Vertex(4)
                            'find out what the adjacent vertex number is
                            l_V2 = 1 + l_Cnt Mod .udt_Polygon(2).l_NumberVertices
                            'set up the two vertices at both ends of the current
                            'vertex and of the adjacent vertex
                            .udt_Polygon(2 + l_Cnt).udt_Vertex(1) = Assign3D(.udt_Polygon(2).udt_Vertex(l_V2).X, _
                                                                             -DC.LuminousLength / 2.0!, _
                                                                             .udt_Polygon(2).udt_Vertex(l_V2).Z)
                            .udt_Polygon(2 + l_Cnt).udt_Vertex(2) = Assign3D(.udt_Polygon(2).udt_Vertex(l_Cnt).X, _
                                                                            -DC.LuminousLength / 2.0!, _
                                                                            .udt_Polygon(2).udt_Vertex(l_Cnt).Z)
                            .udt_Polygon(2 + l_Cnt).udt_Vertex(3) = Assign3D(.udt_Polygon(2).udt_Vertex(l_Cnt).X, _
                                                                            DC.LuminousLength / 2.0!, _
                                                                            .udt_Polygon(2).udt_Vertex(l_Cnt).Z)
                            .udt_Polygon(2 + l_Cnt).udt_Vertex(4) = Assign3D(.udt_Polygon(2).udt_Vertex(l_V2).X, _
                                                                            DC.LuminousLength / 2.0!, _
                                                                            .udt_Polygon(2).udt_Vertex(l_V2).Z)
                        Next l_Cnt
                    End With
                Else
                    'W<0,L>0,H>0
                    lb_ShapeFound = False
                End If
            End If
        Else
            If DC.LuminousLength = 0 Then
                If DC.LuminousHeight = 0 Then
                    'W>0,L=0,H=0
                    lb_ShapeFound = False
                ElseIf DC.LuminousHeight < 0 Then
                    'W>0,L=0,H<0
                    lb_ShapeFound = False
                Else
                    'Shape is a rectangle in the x-z plane, one polygon per side
                    'W>0,L=0,H>0
                    With mudt_LumPolygons
                        'Reset the polygon counter to 2
                        .l_NumberPolygons = 2
                        'resize the polygons to accommodate them
                        ReDim .udt_Polygon(2)
                        .udt_Polygon(1).l_NumberVertices = 4
                        ReDim .udt_Polygon(1).udt_Vertex(4)
                        'The plane is the x-z plane so the y value is 0 and the
                        'pattern of x and z would be
                        'Vertex
                        '  1:   -W/2   -H/2
                        '  2:    W/2   -H/2
                        '  3:    W/2    H/2
                        '  4:   -W/2    H/2
                        .udt_Polygon(1).udt_Vertex(1) = Assign3D(-DC.LuminousWidth / 2.0!, 0, -DC.LuminousHeight / 2.0!)
                        ' These vertices run counterclockwise with x across and z up. Since x x z
                        ' = -Y, this side faces -Y. Polygon 2 reverses the order and faces +Y.
                        .udt_Polygon(1).udt_Vertex(2) = Assign3D(DC.LuminousWidth / 2.0!, 0, -DC.LuminousHeight / 2.0!)
                        .udt_Polygon(1).udt_Vertex(3) = Assign3D(DC.LuminousWidth / 2.0!, 0, DC.LuminousHeight / 2.0!)
                        .udt_Polygon(1).udt_Vertex(4) = Assign3D(-DC.LuminousWidth / 2.0!, 0, DC.LuminousHeight / 2.0!)

                        'The other side would run in the opposite direction
                        .udt_Polygon(2).l_NumberVertices = 4
                        ReDim .udt_Polygon(2).udt_Vertex(4)
                        .udt_Polygon(2).udt_Vertex(1) = Assign3D(DC.LuminousWidth / 2.0!, 0, -DC.LuminousHeight / 2.0!)
                        .udt_Polygon(2).udt_Vertex(2) = Assign3D(-DC.LuminousWidth / 2.0!, 0, -DC.LuminousHeight / 2.0!)
                        .udt_Polygon(2).udt_Vertex(3) = Assign3D(-DC.LuminousWidth / 2.0!, 0, DC.LuminousHeight / 2.0!)
                        .udt_Polygon(2).udt_Vertex(4) = Assign3D(DC.LuminousWidth / 2.0!, 0, DC.LuminousHeight / 2.0!)
                    End With
                End If
            ElseIf DC.LuminousLength < 0 Then
                If DC.LuminousHeight = 0 Then
                    'W>0,L<0,H=0
                    lb_ShapeFound = False
                ElseIf DC.LuminousHeight < 0 Then
                    'elliptical cylinder with planar ends normal to x-axis and axis
                    'in x-direction
                    'W>0,L<0,H<0
                    With mudt_LumPolygons
                        'Reset the polygon counter to 2
                        .l_NumberPolygons = 2
                        'resize the polygons to accommodate them
                        ReDim .udt_Polygon(2)
                        'Create two ellipses, in the y-z plane
                        udt_LuminousCSAxes = AssignCS(Assign3D(0, 1.0!, 0), _
                                                      Assign3D(0, 0, 1.0!), _
                                                      Assign3D(1.0!, 0, 0))
                        ' W is positive here, so this end is at x = +W/2 and faces +X. The second
                        ' end, with j negated, is at -W/2 and faces -X.
                        .udt_Polygon(1) = EllipseToPolygon(System.Math.Abs(DC.LuminousLength / 2), _
                                                           System.Math.Abs(DC.LuminousHeight / 2), _
                                                           udt_LuminousCSAxes, _
                                                           Assign3D(DC.LuminousWidth / 2, 0, 0), _
                                                           lf_EllSpacing)
                        udt_LuminousCSAxes = AssignCS(Assign3D(0, 1.0!, 0), _
                                                      Assign3D(0, 0, -1.0!), _
                                                      Assign3D(-1.0!, 0, 0))
                        .udt_Polygon(2) = EllipseToPolygon(System.Math.Abs(DC.LuminousLength / 2), _
                                                           System.Math.Abs(DC.LuminousHeight / 2), _
                                                           udt_LuminousCSAxes, _
                                                           Assign3D(-DC.LuminousWidth / 2, 0, 0), _
                                                           lf_EllSpacing)

                        'Add one polygon per vertex for the cylindrical face
                        .l_NumberPolygons += .udt_Polygon(2).l_NumberVertices
                        ReDim Preserve .udt_Polygon(.l_NumberPolygons)
                        'create the cylindrical face
                        For l_Cnt = 1 To .udt_Polygon(2).l_NumberVertices
                            'dimension the vertices to a rectangle
                            .udt_Polygon(2 + l_Cnt).l_NumberVertices = 4
                            ReDim .udt_Polygon(2 + l_Cnt).udt_Vertex(4)
                            'find out what the adjacent vertex number is
                            l_V2 = 1 + l_Cnt Mod .udt_Polygon(2).l_NumberVertices
                            'set up the two vertices at both ends of the current
                            'vertex and of the adjacent vertex
                            .udt_Polygon(2 + l_Cnt).udt_Vertex(1) = Assign3D(-DC.LuminousWidth / 2.0!, _
                                                                             .udt_Polygon(2).udt_Vertex(l_V2).Y, _
                                                                             .udt_Polygon(2).udt_Vertex(l_V2).Z)
                            ' The order V2 then l_Cnt at -W/2, followed by l_Cnt then V2 at +W/2,
                            ' gives side normals that point away from the x axis.
                            .udt_Polygon(2 + l_Cnt).udt_Vertex(2) = Assign3D(-DC.LuminousWidth / 2.0!, _
                                                                            .udt_Polygon(2).udt_Vertex(l_Cnt).Y, _
                                                                            .udt_Polygon(2).udt_Vertex(l_Cnt).Z)
                            .udt_Polygon(2 + l_Cnt).udt_Vertex(3) = Assign3D(DC.LuminousWidth / 2.0!, _
                                                                            .udt_Polygon(2).udt_Vertex(l_Cnt).Y, _
                                                                            .udt_Polygon(2).udt_Vertex(l_Cnt).Z)
                            .udt_Polygon(2 + l_Cnt).udt_Vertex(4) = Assign3D(DC.LuminousWidth / 2.0!, _
                                                                            .udt_Polygon(2).udt_Vertex(l_V2).Y, _
                                                                            .udt_Polygon(2).udt_Vertex(l_V2).Z)
                        Next l_Cnt
                    End With

                Else
                    'W>0,L<0,H>0
                    lb_ShapeFound = False
                End If
            Else
                If DC.LuminousHeight = 0 Then
                    'Shape is a rectangle in the x-y plane, one polygon per side
                    'W>0,L>0,H=0
                    With mudt_LumPolygons
                        'Reset the polygon counter to 1
                        .l_NumberPolygons = 1
                        ReDim .udt_Polygon(1)
                        .udt_Polygon(0).l_NumberVertices = 4
                        ReDim .udt_Polygon(0).udt_Vertex(3)
                        'The plane is the x-y plane so the z value is 0 and the
                        'pattern of x and y would be
                        'Vertex
                        '  0:   -W/2   -L/2     0
                        '  1:   -W/2    L/2     0
                        '  2:    W/2    L/2     0
                        '  3:    W/2   -L/2     0
                        .udt_Polygon(0).udt_Vertex(0) = Assign3D(-DC.LuminousWidth / 2.0!, -DC.LuminousLength / 2.0!, 0)
                        ' Vertices 0 to 3 run clockwise seen from above, so this side faces -Z,
                        ' while polygon 1 runs the other way and faces +Z. Elements 0 to 3 are
                        ' filled here, while the y-z and x-z rectangles fill elements 1 to 4.
                        .udt_Polygon(0).udt_Vertex(1) = Assign3D(-DC.LuminousWidth / 2.0!, DC.LuminousLength / 2.0!, 0)
                        .udt_Polygon(0).udt_Vertex(2) = Assign3D(DC.LuminousWidth / 2.0!, DC.LuminousLength / 2.0!, 0)
                        .udt_Polygon(0).udt_Vertex(3) = Assign3D(DC.LuminousWidth / 2.0!, -DC.LuminousLength / 2.0!, 0)

                        'The other side would run in the opposite direction
                        .udt_Polygon(1).l_NumberVertices = 4
                        ReDim .udt_Polygon(1).udt_Vertex(3)
                        'Vertex
                        '  0:   -W/2   -L/2     0
                        '  1:    W/2   -L/2     0
                        '  2:    W/2    L/2     0
                        '  3:   -W/2    L/2     0
                        .udt_Polygon(1).udt_Vertex(0) = Assign3D(-DC.LuminousWidth / 2.0!, -DC.LuminousLength / 2.0!, 0)
                        .udt_Polygon(1).udt_Vertex(1) = Assign3D(DC.LuminousWidth / 2.0!, -DC.LuminousLength / 2.0!, 0)
                        .udt_Polygon(1).udt_Vertex(2) = Assign3D(DC.LuminousWidth / 2.0!, DC.LuminousLength / 2.0!, 0)
                        .udt_Polygon(1).udt_Vertex(3) = Assign3D(-DC.LuminousWidth / 2.0!, DC.LuminousLength / 2.0!, 0)
                    End With

                ElseIf DC.LuminousHeight < 0 Then
                    'W>0,L>0,H<0
                    lb_ShapeFound = False

                Else
                    'Shape is a box, one polygon per face
                    'W>0,L>0,H>0
                    With mudt_LumPolygons
                        .l_NumberPolygons = 5
                        ReDim .udt_Polygon(5)
                        'Bottom face
                        .udt_Polygon(0).l_NumberVertices = 4
                        ReDim .udt_Polygon(0).udt_Vertex(3)
                        ' Every face of the box is wound so its normal points out of the box. In
                        ' the order of the faces below, the normals are bottom -Z, top +Z, then
                        ' -X, +X, -Y and +Y. At vertical 0 only the bottom face has a positive dot
                        ' product.
                        .udt_Polygon(0).udt_Vertex(0) = Assign3D(-DC.LuminousWidth / 2.0!, -DC.LuminousLength / 2.0!, -DC.LuminousHeight / 2.0!)
                        .udt_Polygon(0).udt_Vertex(1) = Assign3D(-DC.LuminousWidth / 2.0!, DC.LuminousLength / 2.0!, -DC.LuminousHeight / 2.0!)
                        .udt_Polygon(0).udt_Vertex(2) = Assign3D(DC.LuminousWidth / 2.0!, DC.LuminousLength / 2.0!, -DC.LuminousHeight / 2.0!)
                        .udt_Polygon(0).udt_Vertex(3) = Assign3D(DC.LuminousWidth / 2.0!, -DC.LuminousLength / 2.0!, -DC.LuminousHeight / 2.0!)
                        'Top face
                        .udt_Polygon(1).l_NumberVertices = 4
                        ReDim .udt_Polygon(1).udt_Vertex(3)
                        .udt_Polygon(1).udt_Vertex(0) = Assign3D(-DC.LuminousWidth / 2.0!, -DC.LuminousLength / 2.0!, DC.LuminousHeight / 2.0!)
                        .udt_Polygon(1).udt_Vertex(1) = Assign3D(DC.LuminousWidth / 2.0!, -DC.LuminousLength / 2.0!, DC.LuminousHeight / 2.0!)
                        .udt_Polygon(1).udt_Vertex(2) = Assign3D(DC.LuminousWidth / 2.0!, DC.LuminousLength / 2.0!, DC.LuminousHeight / 2.0!)
                        .udt_Polygon(1).udt_Vertex(3) = Assign3D(-DC.LuminousWidth / 2.0!, DC.LuminousLength / 2.0!, DC.LuminousHeight / 2.0!)
                        'Face at x = -W/2
                        .udt_Polygon(2).l_NumberVertices = 4
                        ReDim .udt_Polygon(2).udt_Vertex(3)
                        .udt_Polygon(2).udt_Vertex(0) = Assign3D(-DC.LuminousWidth / 2.0!, -DC.LuminousLength / 2.0!, DC.LuminousHeight / 2.0!)
                        .udt_Polygon(2).udt_Vertex(1) = Assign3D(-DC.LuminousWidth / 2.0!, DC.LuminousLength / 2.0!, DC.LuminousHeight / 2.0!)
                        .udt_Polygon(2).udt_Vertex(2) = Assign3D(-DC.LuminousWidth / 2.0!, DC.LuminousLength / 2.0!, -DC.LuminousHeight / 2.0!)
                        .udt_Polygon(2).udt_Vertex(3) = Assign3D(-DC.LuminousWidth / 2.0!, -DC.LuminousLength / 2.0!, -DC.LuminousHeight / 2.0!)
                        'Face at x = W/2
                        .udt_Polygon(3).l_NumberVertices = 4
                        ReDim .udt_Polygon(3).udt_Vertex(3)
                        .udt_Polygon(3).udt_Vertex(0) = Assign3D(DC.LuminousWidth / 2.0!, -DC.LuminousLength / 2.0!, -DC.LuminousHeight / 2.0!)
                        .udt_Polygon(3).udt_Vertex(1) = Assign3D(DC.LuminousWidth / 2.0!, DC.LuminousLength / 2.0!, -DC.LuminousHeight / 2.0!)
                        .udt_Polygon(3).udt_Vertex(2) = Assign3D(DC.LuminousWidth / 2.0!, DC.LuminousLength / 2.0!, DC.LuminousHeight / 2.0!)
                        .udt_Polygon(3).udt_Vertex(3) = Assign3D(DC.LuminousWidth / 2.0!, -DC.LuminousLength / 2.0!, DC.LuminousHeight / 2.0!)
                        'Face at y = -L/2
                        .udt_Polygon(4).l_NumberVertices = 4
                        ReDim .udt_Polygon(4).udt_Vertex(3)
                        .udt_Polygon(4).udt_Vertex(0) = Assign3D(-DC.LuminousWidth / 2.0!, -DC.LuminousLength / 2.0!, DC.LuminousHeight / 2.0!)
                        .udt_Polygon(4).udt_Vertex(1) = Assign3D(-DC.LuminousWidth / 2.0!, -DC.LuminousLength / 2.0!, -DC.LuminousHeight / 2.0!)
                        .udt_Polygon(4).udt_Vertex(2) = Assign3D(DC.LuminousWidth / 2.0!, -DC.LuminousLength / 2.0!, -DC.LuminousHeight / 2.0!)
                        .udt_Polygon(4).udt_Vertex(3) = Assign3D(DC.LuminousWidth / 2.0!, -DC.LuminousLength / 2.0!, DC.LuminousHeight / 2.0!)
                        'Face at y = L/2
                        .udt_Polygon(5).l_NumberVertices = 4
                        ReDim .udt_Polygon(5).udt_Vertex(3)
                        .udt_Polygon(5).udt_Vertex(0) = Assign3D(DC.LuminousWidth / 2.0!, DC.LuminousLength / 2.0!, DC.LuminousHeight / 2.0!)
                        .udt_Polygon(5).udt_Vertex(1) = Assign3D(DC.LuminousWidth / 2.0!, DC.LuminousLength / 2.0!, -DC.LuminousHeight / 2.0!)
                        .udt_Polygon(5).udt_Vertex(2) = Assign3D(-DC.LuminousWidth / 2.0!, DC.LuminousLength / 2.0!, -DC.LuminousHeight / 2.0!)
                        .udt_Polygon(5).udt_Vertex(3) = Assign3D(-DC.LuminousWidth / 2.0!, DC.LuminousLength / 2.0!, DC.LuminousHeight / 2.0!)
                    End With
                End If
            End If
        End If
        ' Nothing is reported. An unmatched sign pattern leaves l_NumberPolygons at 0, and the
        ' caller sees only an apparent area of 0.
        If Not lb_ShapeFound Then
            'No Else
            'Could use an msgbox to warn of an error in determining the luminous type of
            '   area for this polygon, but we're going to exit silently
        End If
    End Sub

    ''' <summary>
    ''' Vertices are stored in elements 1 to n, and element 0 is allocated but left at (0, 0, 0).
    ''' Both radii must be nonzero. Callers pass either 0.125 or half the absolute value of a
    ''' dimension already tested negative.
    ''' </summary>
    Private Function EllipseToPolygon(ByVal xf_Rx As Single, _
                          ByVal xf_Ry As Single, _
                          ByVal xudt_LCS As type_CoordinateSystem, _
                          ByVal xudt_Center As type_3D, _
                          ByVal xf_Angle As Single) As type_Polygon
        'Inputs:
        'xf_Rx - Ellipse Radius in the X direction
        'xf_Ry - Ellipse Radius in the Y direction
        'xudt_LCS - Axes of ellipse (I vector, J vector, K vector)
        'if I,J,K = 1,0,0; 0,1,0; 0,0,1; then z axis is normal to polygon
        'xudt_Center - 3D Vector, center of ellipse
        'xf_Angle - angular spacing in degrees between the vertices of the ellipse

        'The number of vertices = 360 degrees/angular spacing between vertices
        'The vertices are stored in elements 1 to the number of vertices

        Dim l_Angle As Long
        Dim lf_AngleRad, lf_CosLAngle, lf_SinLAngle, lf_EllRadius As Single

        ' Int truncates, so a spacing that does not divide 360 leaves a wider last gap. For
        ' example, 7 degrees gives 51 vertices, with the last at 350 degrees, 10 degrees short of
        ' the first. A spacing of 0 makes the quotient infinite, and the conversion to the Integer
        ' count fails.
        EllipseToPolygon.l_NumberVertices = Int(360.0! / xf_Angle)
        ReDim EllipseToPolygon.udt_Vertex(EllipseToPolygon.l_NumberVertices)
        'Loop through and fill up each vertex of the ellipse
        For l_Angle = 1 To EllipseToPolygon.l_NumberVertices
            ' Subtracting 1 puts vertex 1 at 0 degrees, on the local x axis at distance xf_Rx.
            lf_AngleRad = (l_Angle - 1) * xf_Angle * 0.017453292!
            lf_CosLAngle = System.Math.Cos(lf_AngleRad)
            lf_SinLAngle = System.Math.Sin(lf_AngleRad)
            'Radius of the ellipse at this angle
            lf_EllRadius = System.Math.Sqrt(1 / (lf_CosLAngle * lf_CosLAngle / (xf_Rx * xf_Rx) + _
                                                 lf_SinLAngle * lf_SinLAngle / (xf_Ry * xf_Ry)))
            ' lf_EllRadius is the polar form of the ellipse: r = 1 / sqrt(cos^2 / Rx^2 + sin^2 /
            ' Ry^2). Example: with Rx = 2 and Ry = 1, r is 2 at 0 degrees, 1 at 90 degrees, and
            ' 1/sqrt(0.625) = 1.2649 at 45 degrees. The local vertex has Z = 0, so it lies in the
            ' plane of i and j. The vertex is rotated before the center is added, so xudt_Center
            ' is taken in base coordinates and is not itself rotated.
            EllipseToPolygon.udt_Vertex(l_Angle) = Assign3D(lf_EllRadius * lf_CosLAngle, lf_EllRadius * lf_SinLAngle, 0)
            'Rotate into the ellipse axes and move to the center
            EllipseToPolygon.udt_Vertex(l_Angle) = VectorsAdd(xudt_Center, _
                        VectorTransformForward(EllipseToPolygon.udt_Vertex(l_Angle), xudt_LCS))
        Next l_Angle
    End Function

    ''' <summary>
    ''' Unlike EllipseToPolygon, this function takes full widths and halves them on each call to
    ''' EllipsoidRadius, so Abs(W), Abs(L) and Abs(H) arrive as diameters. lf_Psi1 and lf_Psi2 are
    ''' passed to EllipsoidRadius as xf_Theta, the angle from -Z. lf_Theta1 and lf_Theta2 are passed
    ''' as xf_Psi, the angle about Z.
    ''' </summary>
    Private Function EllipsoidToPolygons(ByVal xf_Rx As Single, _
                                         ByVal xf_Ry As Single, _
                                         ByVal xf_Rz As Single, _
                                         ByVal xf_Angle As Single) As type_Polygons

        'The surface of the ellipsoid is broken north-south and east-west
        'into arcs of xf_Angle degrees.  The polygons at the poles are
        'triangles, all others have 4 sides.

        Dim l_Theta1, l_Theta2 As Long
        Dim l_Theta1Cnt, l_Theta2Cnt As Long

        ' A spacing of 10 degrees gives 18 bands from pole to pole and 36 slices around, for 648
        ' polygons.
        l_Theta1Cnt = Int(180.0! / xf_Angle)
        l_Theta2Cnt = Int(360.0! / xf_Angle)
        EllipsoidToPolygons.l_NumberPolygons = l_Theta1Cnt * l_Theta2Cnt
        ReDim EllipsoidToPolygons.udt_Polygon(EllipsoidToPolygons.l_NumberPolygons)
        Dim l_PolyCnt As Long = 0
        Dim lf_Theta1, lf_Theta2, lf_Psi1, lf_Psi2 As Single
        For l_Theta2 = 0 To l_Theta2Cnt - 1
            lf_Theta1 = l_Theta2 * xf_Angle * 0.017453292!
            lf_Theta2 = (l_Theta2 + 1) * xf_Angle * 0.017453292!
            For l_Theta1 = 0 To l_Theta1Cnt - 1
                ' The count is raised before use, so polygons fill elements 1 to l_NumberPolygons
                ' and element 0 stays empty.
                l_PolyCnt += 1
                lf_Psi1 = l_Theta1 * xf_Angle * 0.017453292!
                lf_Psi2 = (l_Theta1 + 1) * xf_Angle * 0.017453292!
                ' Band 0 touches the -Z pole and band l_Theta1Cnt - 1 touches the +Z pole. A
                ' fourth corner there would repeat the pole, so these bands are stored as
                ' triangles. Case 0 is tested first, so with a single band (spacing above 90
                ' degrees) that band is built as the -Z triangle.
                Select Case l_Theta1
                    Case 0 'First and last points are the North and south poles
                        'The first polygon is a triangle with vertices 1,2,3
                        EllipsoidToPolygons.udt_Polygon(l_PolyCnt).l_NumberVertices = 3
                        ReDim EllipsoidToPolygons.udt_Polygon(l_PolyCnt).udt_Vertex(3)
                        'The first vertex starts the triangle at the pole
                        EllipsoidToPolygons.udt_Polygon(l_PolyCnt).udt_Vertex(1) = _
                            EllipsoidRadius(xf_Rx / 2.0!, _
                                             xf_Ry / 2.0!, _
                                              xf_Rz / 2.0!, _
                                               lf_Psi1, _
                                                lf_Theta1)
                        'The second vertex extends the first line to the end of the second arc
                        EllipsoidToPolygons.udt_Polygon(l_PolyCnt).udt_Vertex(2) = _
                            EllipsoidRadius(xf_Rx / 2.0!, _
                                            xf_Ry / 2.0!, _
                                              xf_Rz / 2.0!, _
                                             lf_Psi2, _
                                                lf_Theta2)
                        'The third vertex extends the second line back to the first
                        'line to produce a triangular polygon
                        EllipsoidToPolygons.udt_Polygon(l_PolyCnt).udt_Vertex(3) = _
                            EllipsoidRadius(xf_Rx / 2.0!, _
                                            xf_Ry / 2.0!, _
                                              xf_Rz / 2.0!, _
                                               lf_Psi2, _
                                               lf_Theta1)
                    Case l_Theta1Cnt - 1 'First and last points are the North and south poles
                        'The last polygon is a triangle with vertices 1,2,3
                        EllipsoidToPolygons.udt_Polygon(l_PolyCnt).l_NumberVertices = 3
                        ReDim EllipsoidToPolygons.udt_Polygon(l_PolyCnt).udt_Vertex(3)
                        EllipsoidToPolygons.udt_Polygon(l_PolyCnt).udt_Vertex(1) = _
                            EllipsoidRadius(xf_Rx / 2.0!, _
                                             xf_Ry / 2.0!, _
                                              xf_Rz / 2.0!, _
                                              lf_Psi1, _
                                               lf_Theta1)
                        EllipsoidToPolygons.udt_Polygon(l_PolyCnt).udt_Vertex(2) = _
                            EllipsoidRadius(xf_Rx / 2.0!, _
                                            xf_Ry / 2.0!, _
                                              xf_Rz / 2.0!, _
                                              lf_Psi1, _
                                               lf_Theta2)
                        'The third vertex is at the pole
                        EllipsoidToPolygons.udt_Polygon(l_PolyCnt).udt_Vertex(3) = _
                            EllipsoidRadius(xf_Rx / 2.0!, _
                                            xf_Ry / 2.0!, _
                                              xf_Rz / 2.0!, _
                                              lf_Psi2, _
                                               lf_Theta1)
                    Case Else
                        'The intermediate polygons are 4 sided
                        EllipsoidToPolygons.udt_Polygon(l_PolyCnt).l_NumberVertices = 4
                        ReDim EllipsoidToPolygons.udt_Polygon(l_PolyCnt).udt_Vertex(4)
                        EllipsoidToPolygons.udt_Polygon(l_PolyCnt).udt_Vertex(1) = _
                            EllipsoidRadius(xf_Rx / 2.0!, _
                                             xf_Ry / 2.0!, _
                                              xf_Rz / 2.0!, _
                                               lf_Psi1, _
                                                   lf_Theta1)
                        EllipsoidToPolygons.udt_Polygon(l_PolyCnt).udt_Vertex(2) = _
                            EllipsoidRadius(xf_Rx / 2.0!, _
                                            xf_Ry / 2.0!, _
                                              xf_Rz / 2.0!, _
                                            lf_Psi1, _
                                               lf_Theta2)
                        EllipsoidToPolygons.udt_Polygon(l_PolyCnt).udt_Vertex(3) = _
                            EllipsoidRadius(xf_Rx / 2.0!, _
                                            xf_Ry / 2.0!, _
                                              xf_Rz / 2.0!, _
                                            lf_Psi2, _
                                               lf_Theta2)
                        EllipsoidToPolygons.udt_Polygon(l_PolyCnt).udt_Vertex(4) = _
                            EllipsoidRadius(xf_Rx / 2.0!, _
                                            xf_Ry / 2.0!, _
                                              xf_Rz / 2.0!, _
                                            lf_Psi2, _
                                               lf_Theta1)
                End Select
            Next l_Theta1
        Next l_Theta2
    End Function

    Private Function EllipsoidRadius(ByVal xf_W As Single, _
                                        ByVal xf_L As Single, _
                                        ByVal xf_H As Single, _
                                        ByVal xf_Theta As Single, _
                                        ByVal xf_Psi As Single) As type_3D
        ' uElRadius is defined as
        ' uElRadius = (W x Sin(Theta) x cos(Psi))i
        '             + (L x Sin(Theta) x sin(Psi))j
        '             - (H x cos(Theta))k
        ' The magnitude of Eradius is defined by
        ' EllRadius = sqrt(1/((Sin(Theta)^2 x Cos(Psi)^2)/W^2
        '             +(Sin(Theta)^2 x Sin(Psi)^2)/L^2
        '             +(Cos(Theta)^2)/H^2))

        Dim f_Radius As Single
        Dim f_SinTheta As Single = System.Math.Sin(xf_Theta)
        Dim f_CosTheta As Single = System.Math.Cos(xf_Theta)
        Dim f_SinPsi As Single = System.Math.Sin(xf_Psi)
        Dim f_CosPsi As Single = System.Math.Cos(xf_Psi)
        ' This is the distance from the center along the direction (sin T cos P, sin T sin P, -cos
        ' T) for an ellipsoid with semi-axes W, L and H. Example: with W = 2, L = 1 and H = 1, at
        ' T = 90 degrees and P = 0 the radius is 1/sqrt(1/4) = 2, giving (2, 0, 0). At T = 0 the
        ' radius is H, giving (0, 0, -1). All three semi-axes must be nonzero.
        f_Radius = System.Math.Sqrt(1 / (f_SinTheta * f_SinTheta * f_CosPsi * f_CosPsi / (xf_W * xf_W) + _
                    f_SinTheta * f_SinTheta * f_SinPsi * f_SinPsi / (xf_L * xf_L) + _
                    f_CosTheta * f_CosTheta / (xf_H * xf_H)))
        EllipsoidRadius.X = f_Radius * f_SinTheta * f_CosPsi
        EllipsoidRadius.Y = f_Radius * f_SinTheta * f_SinPsi
        EllipsoidRadius.Z = -f_Radius * f_CosTheta
    End Function

    ''' <summary>
    ''' No check is made that i, j and k are unit length or perpendicular. VectorTransformForward
    ''' uses them as given, so non-unit axes would scale an ellipse.
    ''' </summary>
    Public Function AssignCS(ByVal xu_i As type_3D, _
                             ByVal xu_j As type_3D, _
                             ByVal xu_k As type_3D) As type_CoordinateSystem
        AssignCS.i = xu_i
        AssignCS.j = xu_j
        AssignCS.k = xu_k
    End Function

    Public Function VectorsDot(ByVal xu_Vector1 As type_3D, _
                ByVal xu_Vector2 As type_3D) As Single
        ' For two unit vectors this is the cosine of the angle between them. CalcApparentArea uses
        ' its sign to tell front from back.
        VectorsDot = xu_Vector1.X * xu_Vector2.X + _
                     xu_Vector1.Y * xu_Vector2.Y + _
                     xu_Vector1.Z * xu_Vector2.Z
    End Function

    ''' <summary>
    ''' The local components weight the columns i, j and k, so local (1, 0, 0) maps to i and local
    ''' (0, 1, 0) maps to j. Example: local (2, 3, 0) with i = (0,1,0) and j = (0,0,1) becomes (0,
    ''' 2, 3).
    ''' </summary>
    Public Function VectorTransformForward(ByVal xu_Vector As type_3D, _
                                           ByVal xu_LCS As type_CoordinateSystem) As type_3D
        'Transforms the vector from the local coordinate system xu_LCS
        'into the base coordinate system
        VectorTransformForward.X = xu_Vector.X * xu_LCS.i.X + _
                             xu_Vector.Y * xu_LCS.j.X + _
                             xu_Vector.Z * xu_LCS.k.X
        VectorTransformForward.Y = xu_Vector.X * xu_LCS.i.Y + _
                             xu_Vector.Y * xu_LCS.j.Y + _
                             xu_Vector.Z * xu_LCS.k.Y
        VectorTransformForward.Z = xu_Vector.X * xu_LCS.i.Z + _
                             xu_Vector.Y * xu_LCS.j.Z + _
                             xu_Vector.Z * xu_LCS.k.Z

    End Function

    ''' <summary>
    ''' UnitCS is the identity. VectorTransformForward leaves a vector unchanged with it, and an
    ''' ellipse built with it faces +Z.
    ''' </summary>
    Private Sub CsConstants()
        ' Define the unit CS (Cartesian Unit Vectors) coordinate system
        ' to convert rotated systems
        UnitCS.i.X = 1.0!
        UnitCS.i.Y = 0
        UnitCS.i.Z = 0
        UnitCS.j.X = 0
        UnitCS.j.Y = 1.0!
        UnitCS.j.Z = 0
        UnitCS.k.X = 0
        UnitCS.k.Y = 0
        UnitCS.k.Z = 1.0!
    End Sub

    ''' <summary>
    ''' DC is stored without a check. It is first read when CalcApparentArea builds the polygons, so
    ''' a Nothing value fails there rather than here.
    ''' </summary>
    Public Sub New(ByVal myDC As DataClass)
        DC = myDC
        ' CsConstants must run before any shape is built, because the elliptical branches pass
        ' UnitCS to EllipseToPolygon.
        CsConstants()
    End Sub

    Public Structure type_2D
        Dim X As Single
        Dim Y As Single
    End Structure
    Public Structure type_3D
        Dim X As Single
        Dim Y As Single
        Dim Z As Single
    End Structure
    Public Structure type_Polygon
        Dim l_NumberVertices As Integer
        Dim udt_Vertex() As type_3D
    End Structure
    Public Structure type_Polygons
        Dim l_NumberPolygons As Long
        Dim udt_Polygon() As type_Polygon
        Dim bt_Geometry() As Byte
    End Structure
    Public Structure type_CoordinateSystem
        Dim i As type_3D
        Dim j As type_3D
        Dim k As type_3D
    End Structure
End Class
