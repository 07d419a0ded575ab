Imports Common

Namespace DesignSurface.Drawing
    Public Module LogicalWIndow
        'CONSTANT VALUES, DEFINES THE AMOUNT OF UNITS (I.E. TWIPS)
        '   PER ONE X OR Y SCREEN PIXEL.  USED WHEN CONVERTING
        '   SCREEN PIXEL VALUES TO TWIPS VALUES (I.E. TWIPS VALUES ARE
        '   USED FOR THE ACTIONS OR CENTRAL DATA MANAGEMENT).
        Public Const UnitsPerPixelX As Integer = 1
        Public Const UnitsPerPixelY As Integer = 1

        'GLOBAL DATA MEMBERS DEFINED HERE

        'TEMPORARY VARIABLE FOR CALCULATED CENTERX AND CENTERY VALUES
        Private mf_CenterX As Double
        Private mf_CenterY As Double

        'ROUTINE: MaxCoordinate2D
        'DESCRIPTION:  returns the maximum point in the drawing
        Public Sub MaxCoordinate2D(ByRef xudt_Max As POINTAPI, ByRef xudt_2D As POINTAPI)
            ' Each axis is raised on its own, so the result can take X and Y from different
            ' points. Seed it with the smallest value the caller can accept.
            If (xudt_2D.X > xudt_Max.X) Then
                xudt_Max.X = xudt_2D.X
            End If

            If (xudt_2D.Y > xudt_Max.Y) Then
                xudt_Max.Y = xudt_2D.Y
            End If
        End Sub

        '
        'ROUTINE: MinCoordinate
        'DESCRIPTION:  returns the minimum point in the drawing
        '
        Public Sub MinCoordinate2D(ByRef xudt_Min As POINTAPI, ByRef xudt_3D As POINTAPI)
            If (xudt_3D.X < xudt_Min.X) Then
                xudt_Min.X = xudt_3D.X

            End If

            If (xudt_3D.Y < xudt_Min.Y) Then
                xudt_Min.Y = xudt_3D.Y
            End If

        End Sub
        ''' <summary>
        ''' Projects the vertex into logical coordinates without scaling. For example, with CosH=1,
        ''' SinH=0, CosV=1, SinV=0, vertex (5,3,7) and centre (0,0,0) give X=5, Y=3.
        ''' </summary>
        Public Function Convert3DtoLogicalCoordinate(ByRef xudt_Vertex As type_3D, ByRef xudt_ViewSystem As ViewSystem) As POINTAPI
            '
            'GIVEN A POINT IN 3-D CARTESIAN SPACE, AND SOME VIEW SYSTEM
            'WHICH IS CALCULATED TO CONVERT 3-D POINTS TO 2-D POINTS, PROJECT
            'THE 3-D POINT INTO THE VIEW. THE VIEW SYSTEM STRUCTURE PASSED TO
            'THIS FUNCTION REPRESENTS THE 2D PROJECTION OF 3D POINTS. THE
            'LOGICAL WINDOW IS ALWAYS POSITIONED AT THE CENTER OF THE VIEW SYSTEM
            'AND FACES THE VIEWER.
            '
            Dim target As Double
            Dim target2 As Double
            Dim z As Double

            With xudt_ViewSystem
                mf_CenterX = xudt_Vertex.X - .Center.X '
                mf_CenterY = xudt_Vertex.Y - .Center.Y '

                target = (mf_CenterX * .CosH)
                target2 = (mf_CenterY * .SinH)

                'Z only affects the Y axis based on the VV vertical angle
                z = mf_CenterX * .CosV * .SinH + mf_CenterY * .CosV * .CosH
                z += (xudt_Vertex.Z - .Center.Z) * .SinV

                Return New POINTAPI With {.X = target - target2, .Y = z}
            End With
        End Function

    End Module
End Namespace
