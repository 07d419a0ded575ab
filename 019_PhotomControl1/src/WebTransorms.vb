''' <summary>
''' Edits the candela grid held by one DataClass: the horizontal and vertical angle lists lhorA and
''' lVertA, plus lData, indexed (vertical, horizontal). Symmetry, mirror, merge, tilt, rotate and
''' hemisphere routines build new angle lists and values in local arrays. Many of these start as the
''' very array objects the DataClass holds. The routines then hand them to CopyToDataClass, which
''' swaps in exactly sized copies and by default calls InvalidateCalculations. Tilt and Rotate first
''' call CreateFullSphereOfData to spread the grid over a full sphere, then resample it: Tilt by
''' per-cell bilinear lookup (HiLo, Interpolation2D) and Rotate by a cubic spline along each
''' vertical row (Spline, Splint). Several routines end with Average0and180Verticals, and the angle
''' searches written here compare Single values exactly.
''' </summary>
Public Class WebTransorms
  ''' <summary>
  ''' The DataClass whose counts, angle arrays and lData most methods here read and replace; only
  ''' the constructor assigns it.
  ''' </summary>
  Private DC As DataClass

  ''' <summary>
  ''' Bracketing angle values for one interpolation target; CandelaInterpolation puts horizontal
  ''' angles in Dimension1 and vertical angles in Dimension2, and Interpolation2D reads them in that
  ''' order.
  ''' </summary>
  Public Structure type_2DdBoundary
    Dim Dimension1 As type_dBoundary
    Dim Dimension2 As type_dBoundary
  End Structure
  Public Structure type_dBoundary
    Dim d_Min As Double
    Dim d_Max As Double
  End Structure

  ''' <summary>
  ''' Position counterpart of type_2DdBoundary: HiLo fills l_Min and l_Max with array positions,
  ''' which CandelaInterpolation turns into bracket angles and corner values.
  ''' </summary>
  Public Structure type_2DBoundary
    Dim Dimension1 As type_Boundary
    Dim Dimension2 As type_Boundary
  End Structure
  Public Structure type_Boundary
    Dim l_Min As Long
    Dim l_Max As Long
  End Structure

  Public Const Pi As Double = 3.141592654, c_DTR As Double = 0.017453293, c_RTD As Double = 57.29577951
  Private Const e_lo As Integer = 1, e_hi As Integer = 2

  Public Sub New(ByVal Data As DataClass)
    Me.DC = Data
  End Sub

#Region "enums and constants"

  ''' <summary>
  ''' Direction for MirrorPhotometry: LeftToRight copies the planes below the 180 position onto
  ''' their mirror partners, RightToLeft copies the partners back onto them.
  ''' </summary>
  Enum MirrorTypes
    RightToLeft
    LeftToRight
  End Enum
  ''' <summary>
  ''' Chooses the fold done by CreateSymmetry and CreateSymmetry_TypeB; Asymmetric leaves values
  ''' alone but still runs the final CopyToDataClass.
  ''' </summary>
  Enum SymmetryTypes
    Axial
    Quadrilateral
    Bilateral
    Asymmetric
  End Enum
  ''' <summary>
  ''' Chooses how MergeCdTable combines another table: the hemisphere options replace cells on one
  ''' side of MergeAngle, AverageAll stores the mean and AddTogether the sum.
  ''' </summary>
  Enum MergeTypes
    UpperHemiSphere
    LowerHemiSphere
    AverageAll
    AddTogether
  End Enum
#End Region

#Region "Symmetry and Mirror"
  ''' <summary>
  ''' Swaps each horizontal plane below the 180 position with its partner at lHorNum-1-i, reflecting
  ''' the distribution across the 0–180 plane. With angles 0,90,180,270,360, 0 swaps with 360 and 90
  ''' with 270, and 180 stays. Pairing by position matches angle a with 360-a only when spacing is
  ''' symmetric about 180.
  ''' </summary>
  Public Sub FlipPhotometry()
    Dim lCurrHor As Integer, lCurrVert As Integer
    Dim lCurrintensity As Single, lCurrMirrorIntensity As Single
    Dim c_lHorNum As Integer = Me.DC.lHorNum, c_lVertNum As Integer = Me.DC.lVertNum
    Dim c_lVertA() As Single = Me.DC.lVertA, c_lhorA() As Single = Me.DC.lhorA
    Dim c_lData(,) As Single = Me.DC.lData
    Dim t_lData(,) As Single
    Dim ld_Hor180 As Single

    ' The last angle must be 360, or an exception is thrown before anything changes.
    If c_lhorA(c_lHorNum - 1) <> 360 Then Throw New System.Exception("Horizontal angle set must end with '360'.")

    ' The loop reads from this copy, so every value comes from the table as it was before the swap
    ' began.
    ReDim t_lData(Me.DC.lVertNum - 1, Me.DC.lHorNum - 1)

    For lCurrHor = 0 To Me.DC.lHorNum - 1
      For lCurrVert = 0 To Me.DC.lVertNum - 1
        t_lData(lCurrVert, lCurrHor) = Me.DC.lData(lCurrVert, lCurrHor)
      Next
    Next

    ' Position of 180 as returned by DC.C.GetHorizontalIndex; the loop stops just below it, so the
    ' 180 plane, which is its own partner, is not touched.
    ld_Hor180 = Me.DC.C.GetHorizontalIndex(180)
    For lCurrHor = 0 To ld_Hor180 - 1
      Dim snglCurrAngle As Single = Me.DC.lhorA(lCurrHor)
      Dim snglMirroredAngle As Single = Me.DC.lhorA(c_lHorNum - 1 - lCurrHor)
      For lCurrVert = 0 To c_lVertNum - 1      'proceed with mirror
        lCurrintensity = t_lData(lCurrVert, lCurrHor)
        lCurrMirrorIntensity = t_lData(lCurrVert, c_lHorNum - 1 - lCurrHor)

        ' c_lData is the same array object as DC.lData, so these writes change the DataClass at
        ' once; CopyToDataClass then rebuilds exactly sized arrays from it.
        c_lData(lCurrVert, c_lHorNum - 1 - lCurrHor) = lCurrintensity
        c_lData(lCurrVert, lCurrHor) = lCurrMirrorIntensity
      Next
    Next

    CopyToDataClass(c_lHorNum, c_lVertNum, c_lVertA, c_lhorA, c_lData, True)
  End Sub

  ''' <summary>
  ''' Makes the table symmetric across the 0–180 plane by copying one half onto the other, pairing
  ''' position i with lHorNum-1-i for each i below the 180 position. With angles 0,90,180,270,360,
  ''' LeftToRight writes the 0 and 90 columns into 360 and 270, and RightToLeft writes 360 and 270
  ''' into 0 and 90. Both directions need a last angle of 360, and any other enum value returns
  ''' without touching the data.
  ''' </summary>
  Public Sub MirrorPhotometry(ByVal Symmetry As MirrorTypes)
    Dim snglCurrAngle As Single, snglMirroredAngle As Single
    Dim lCurrHor As Integer, lCurrVert As Integer
    Dim lCurrintensity As Single, lCurrMirrorIntensity As Single, lNewintensity As Single
    Dim c_lHorNum As Integer = Me.DC.lHorNum, c_lVertNum As Integer = Me.DC.lVertNum
    Dim c_lVertA() As Single = Me.DC.lVertA, c_lhorA() As Single = Me.DC.lhorA
    Dim c_lData(,) As Single = Me.DC.lData
    Dim ld_Hor180 As Single

    Select Case Symmetry
      Case MirrorTypes.LeftToRight
        If c_lhorA(c_lHorNum - 1) <> 360 Then Throw New System.Exception("Horizontal angle set must end with '360'.")

        ld_Hor180 = Me.DC.C.GetHorizontalIndex(180)
        ' On a grid symmetric about 180, each pass writes only a partner column that no later pass
        ' reads, so the in-place edit needs no snapshot.
        For lCurrHor = 0 To ld_Hor180 - 1
          snglCurrAngle = Me.DC.lhorA(lCurrHor)
          snglMirroredAngle = Me.DC.lhorA(c_lHorNum - 1 - lCurrHor)
          For lCurrVert = 0 To c_lVertNum - 1      'proceed with mirror
            lCurrintensity = c_lData(lCurrVert, lCurrHor)
            lCurrMirrorIntensity = c_lData(lCurrVert, c_lHorNum - 1 - lCurrHor)

            lNewintensity = (lCurrintensity + lCurrMirrorIntensity) / 2

            c_lData(lCurrVert, c_lHorNum - 1 - lCurrHor) = lCurrintensity
          Next
        Next

      Case MirrorTypes.RightToLeft
        If c_lhorA(c_lHorNum - 1) <> 360 Then Throw New System.Exception("Horizontal angle set must end with '360'.")

        ld_Hor180 = Me.DC.C.GetHorizontalIndex(180)
        For lCurrHor = 0 To ld_Hor180 - 1
          snglCurrAngle = Me.DC.lhorA(lCurrHor)
          snglMirroredAngle = Me.DC.lhorA(c_lHorNum - 1 - lCurrHor)
          For lCurrVert = 0 To c_lVertNum - 1      'proceed with mirror
            lCurrintensity = c_lData(lCurrVert, lCurrHor)
            lCurrMirrorIntensity = c_lData(lCurrVert, c_lHorNum - 1 - lCurrHor)

            lNewintensity = (lCurrintensity + lCurrMirrorIntensity) / 2

            c_lData(lCurrVert, lCurrHor) = lCurrMirrorIntensity
          Next
        Next

      Case Else
        Exit Sub
    End Select

    ' The in-place edits are already in DC.lData; this call rebuilds the arrays and invalidates
    ' calculations.
    CopyToDataClass(c_lHorNum, c_lVertNum, c_lVertA, c_lhorA, c_lData, True)
  End Sub

  ''' <summary>
  ''' Swaps mirrored horizontal planes like FlipPhotometry but starts at position 1, so the first
  ''' and last planes keep their own values. It returns without error when there is at most one
  ''' plane or the last angle is not 360. It reads the live table and writes the copy t_lData, takes
  ''' the 180 position from DC.GetHorizontalIndex, and stores the result without calling
  ''' InvalidateCalculations.
  ''' </summary>
  Public Sub MirrorCdTableFor1991()
    Dim c_lHorNum As Integer = Me.DC.lHorNum
    Dim c_lVertNum As Integer, c_lVertA() As Single, c_lhorA() As Single, c_lData(,) As Single
    Dim lCurrHor As Integer, lCurrVert As Integer
    Dim lCurrintensity As Single, lCurrMirrorIntensity As Single
    Dim ld_Hor180 As Single
    Dim t_lData(,) As Single

    If c_lHorNum <= 1 Then Exit Sub

    c_lVertNum = Me.DC.lVertNum
    c_lVertA = Me.DC.lVertA
    c_lhorA = Me.DC.lhorA
    c_lData = Me.DC.lData

    ' t_lData starts as a full copy so planes outside the swapped range, including the first, the
    ' 180 plane and the last, keep their values.
    ReDim t_lData(c_lVertNum - 1, c_lHorNum - 1)

    For lCurrHor = 0 To Me.DC.lHorNum - 1
      For lCurrVert = 0 To Me.DC.lVertNum - 1
        t_lData(lCurrVert, lCurrHor) = Me.DC.lData(lCurrVert, lCurrHor)
      Next
    Next

    If c_lhorA(c_lHorNum - 1) <> 360 Then Exit Sub

    ld_Hor180 = Me.DC.GetHorizontalIndex(180)
    For lCurrHor = 1 To ld_Hor180 - 1
      Dim snglCurrAngle As Single = Me.DC.lhorA(lCurrHor)
      Dim snglMirroredAngle As Single = Me.DC.lhorA(c_lHorNum - 1 - lCurrHor)
      For lCurrVert = 0 To c_lVertNum - 1      'proceed with mirror
        lCurrintensity = Me.DC.lData(lCurrVert, lCurrHor)
        lCurrMirrorIntensity = Me.DC.lData(lCurrVert, c_lHorNum - 1 - lCurrHor)

        t_lData(lCurrVert, lCurrHor) = lCurrMirrorIntensity
        t_lData(lCurrVert, c_lHorNum - 1 - lCurrHor) = lCurrintensity
      Next
    Next

    CopyToDataClass(c_lHorNum, c_lVertNum, c_lVertA, c_lhorA, t_lData, False)
  End Sub
#End Region

  ''' <summary>
  ''' Linear search for the first horizontal angle exactly equal to Angle, returning its position or
  ''' -1; because the comparison is exact, 89.99 does not match 90.
  ''' </summary>
  Public Function GetHorizontalIndex(ByVal Angle As Single) As Integer
    Dim i As Integer
    Dim l_Index As Integer = -1

    For i = 0 To Me.DC.lHorNum - 1
      If Me.DC.lhorA(i) = Angle Then Return i
    Next

    Return -1
  End Function

  ''' <summary>
  ''' Folds the table into a smaller symmetric one and stores it with CopyToDataClass, which also
  ''' invalidates calculations. Axial averages every plane into one. Bilateral averages mirrored
  ''' planes of a 0–360 set and keeps 0–180. Quadrilateral first attempts Bilateral, then averages
  ''' mirrored planes of a 0–180 set and keeps 0–90. Asymmetric writes the table back unchanged, and
  ''' other values return at once.
  ''' </summary>
  Public Sub CreateSymmetry(ByVal Symmetry As SymmetryTypes)
    Dim lCurrHor As Integer, lCurrVert As Integer
    Dim c_lHorNum As Integer = Me.DC.lHorNum, c_lVertNum As Integer = Me.DC.lVertNum
    Dim c_lVertA() As Single = Me.DC.lVertA, c_lhorA() As Single = Me.DC.lhorA
    Dim c_lData(,) As Single = Me.DC.lData
    Dim lCurrintensity As Single, lCurrMirrorIntensity As Single, lNewintensity As Single, lSum As Single
    Dim ld_Hor180 As Single

    Select Case Symmetry
      Case SymmetryTypes.Axial

        ' Example: a row holding 10, 20, 30 across three planes stores 20 in column 0; lSum is
        ' reset after each row so rows do not add into each other.
        For lCurrVert = 0 To c_lVertNum - 1      'for this vert
          For lCurrHor = 0 To c_lHorNum - 1     'add up all the horizontal values
            lSum = c_lData(lCurrVert, lCurrHor) + lSum
          Next
          c_lData(lCurrVert, 0) = lSum / c_lHorNum    'average
          lSum = 0           'reset
        Next
        'equal all to lHorNum and mark all prev horizontals to be zero.... it should not affect values???
        c_lHorNum = 1
        ' Only the angle 0 remains, and CopyToDataClass copies column 0 alone, dropping the other
        ' columns.
        ReDim c_lhorA(0)
        c_lhorA(0) = 0

      Case SymmetryTypes.Quadrilateral
        'note that this does not work on a negative star always!!!
        'check to see if a bilateral symmetry has been established...
        'if not, need one before this can work
        Try
          ' Exceptions are swallowed so a set already ending at 180, which Bilateral rejects,
          ' carries on; the locals are reread below because a successful Bilateral replaced the
          ' DataClass arrays.
          CreateSymmetry(SymmetryTypes.Bilateral)
        Catch VBex As System.Exception

        End Try

        c_lHorNum = DC.lHorNum
        c_lVertNum = DC.lVertNum
        c_lhorA = DC.lhorA
        c_lData = DC.lData

        ' After the optional Bilateral pass the set must end at 180, so a set Bilateral could not
        ' fold fails here.
        If c_lhorA(c_lHorNum - 1) <> 180 Then Throw New System.Exception("Horizontal angle set must end with '180'.")

        ld_Hor180 = DC.C.GetHorizontalIndex(90)
        ' Averages position i with lHorNum-1-i for i from 1 to just below the 90 position, storing
        ' the mean in the lower slot; position 0 keeps its value. With 0,45,90,135,180 the 90
        ' position is 2, so only the 45 column becomes the mean of 45 and 135.
        For lCurrHor = 1 To ld_Hor180 - 1
          For lCurrVert = 0 To c_lVertNum - 1      'proceed with mirror
            lCurrintensity = c_lData(lCurrVert, lCurrHor)
            lCurrMirrorIntensity = c_lData(lCurrVert, c_lHorNum - 1 - lCurrHor)

            lNewintensity = (lCurrintensity + lCurrMirrorIntensity) / 2

            c_lData(lCurrVert, lCurrHor) = lNewintensity
          Next

        Next
        ' Keeps positions 0 through the 90 position; the angle values are taken by position from
        ' DC.C.Horizontals, and CopyToDataClass copies only the first c_lHorNum of them.
        c_lHorNum = ld_Hor180 + 1
        ReDim c_lhorA(c_lHorNum)
        For lCurrHor = 0 To c_lHorNum
          c_lhorA(lCurrHor) = DC.C.Horizontals(lCurrHor)
        Next

      Case SymmetryTypes.Bilateral

        'check to see if its a 90 or 180 already
        If c_lhorA(c_lHorNum - 1) <> 360 Then Throw New System.Exception("Horizontal angle set must end with '360'.")

        ' Same pairing around 180: with 0,90,180,270,360 the 180 position is 2, column 90 becomes
        ' the mean of 90 and 270, column 0 keeps its value, and the set is cut to 0,90,180.
        ld_Hor180 = DC.C.GetHorizontalIndex(180)
        For lCurrHor = 1 To ld_Hor180 - 1
          Dim snglCurrAngle As Single = c_lhorA(lCurrHor)
          Dim snglMirroredAngle As Single = c_lhorA(c_lHorNum - 1 - lCurrHor)
          For lCurrVert = 0 To c_lVertNum - 1      'proceed with mirror
            lCurrintensity = c_lData(lCurrVert, lCurrHor)
            lCurrMirrorIntensity = c_lData(lCurrVert, c_lHorNum - 1 - lCurrHor)

            lNewintensity = (lCurrintensity + lCurrMirrorIntensity) / 2

            c_lData(lCurrVert, lCurrHor) = lNewintensity
          Next

        Next
        c_lHorNum = ld_Hor180 + 1
        ReDim c_lhorA(c_lHorNum)
        For lCurrHor = 0 To c_lHorNum
          c_lhorA(lCurrHor) = DC.C.Horizontals(lCurrHor)
        Next

      Case SymmetryTypes.Asymmetric
        'do nothing
      Case Else
        Exit Sub

    End Select

    ' InvalidateCalcs defaults to True here, so every case that reaches this call invalidates
    ' calculations.
    CopyToDataClass(c_lHorNum, c_lVertNum, c_lVertA, c_lhorA, c_lData)

  End Sub
  ''' <summary>
  ''' Variant that averages mirrored horizontal planes around the 0 plane and writes the mean into
  ''' both partners, so the table keeps its full width. With angles -90,-45,0,45,90 the 0 position
  ''' is 2, so -45 and 45 both receive their mean and the end planes are untouched. Both folds need
  ''' the set to end at 90. Quadrilateral runs Bilateral first, but its own locals were captured
  ''' before that call and still refer to the array Bilateral averaged in place.
  ''' </summary>
  Public Sub CreateSymmetry_TypeB(ByVal Symmetry As SymmetryTypes)
    Dim lCurrHor As Integer, lCurrVert As Integer
    Dim c_lHorNum As Integer = Me.DC.lHorNum, c_lVertNum As Integer = Me.DC.lVertNum
    Dim c_lVertA() As Single = Me.DC.lVertA, c_lhorA() As Single = Me.DC.lhorA
    Dim c_lData(,) As Single = Me.DC.lData

    Select Case Symmetry
      Case SymmetryTypes.Quadrilateral

        CreateSymmetry_TypeB(SymmetryTypes.Bilateral)

        If c_lhorA(c_lHorNum - 1) <> 90 Then Throw New System.Exception("Horizontal angle set must end with '180'.")

        ' Position of 0 as returned by DC.B.GetHorizontalIndex; only positions from 1 to just
        ' below it are paired.
        Dim ld_Index0 As Single = Me.DC.B.GetHorizontalIndex(0)
        For lCurrHor = 1 To ld_Index0 - 1

          Dim lCurrintensity As Single, lCurrMirrorIntensity As Single
          For lCurrVert = 0 To c_lVertNum - 1      'proceed with mirror
            lCurrintensity = c_lData(lCurrVert, lCurrHor)
            lCurrMirrorIntensity = c_lData(lCurrVert, c_lHorNum - 1 - lCurrHor)

            Dim l_NewInt As Single = (lCurrintensity + lCurrMirrorIntensity) / 2

            c_lData(lCurrVert, lCurrHor) = l_NewInt
            c_lData(lCurrVert, c_lHorNum - 1 - lCurrHor) = l_NewInt
          Next
        Next

        For lCurrHor = 0 To c_lHorNum
        Next

      Case SymmetryTypes.Bilateral

        'check to see if its a 90 or 180 already
        If c_lhorA(c_lHorNum - 1) <> 90 Then Throw New System.Exception("Horizontal angle set must end with '90'.")

        Dim ld_Index0 As Single = Me.DC.B.GetHorizontalIndex(0)
        For lCurrHor = 1 To ld_Index0 - 1
          Dim snglCurrAngle As Single = Me.DC.lhorA(lCurrHor)
          Dim snglMirroredAngle As Single = Me.DC.lhorA(c_lHorNum - 1 - lCurrHor)
          Dim lCurrintensity As Single, lCurrMirrorIntensity As Single
          For lCurrVert = 0 To c_lVertNum - 1      'proceed with mirror
            lCurrintensity = c_lData(lCurrVert, lCurrHor)
            lCurrMirrorIntensity = c_lData(lCurrVert, c_lHorNum - 1 - lCurrHor)

            Dim l_NewInt As Single = (lCurrintensity + lCurrMirrorIntensity) / 2

            c_lData(lCurrVert, lCurrHor) = l_NewInt
            c_lData(lCurrVert, c_lHorNum - 1 - lCurrHor) = l_NewInt
          Next

        Next
        For lCurrHor = 0 To c_lHorNum
        Next

      Case SymmetryTypes.Asymmetric
        'do nothing
      Case Else
        Exit Sub
    End Select

    ' Rebuilds the DataClass arrays from the in-place result and invalidates calculations.
    CopyToDataClass(c_lHorNum, c_lVertNum, c_lVertA, c_lhorA, c_lData)

  End Sub

  ''' <summary>
  ''' Replaces the DataClass counts, angle arrays and lData with new arrays of exactly lHorNum and
  ''' lVertNum entries, copying only those leading entries. Callers may therefore pass arrays with
  ''' spare trailing slots, which many do, but never shorter ones. The passed arrays are only read,
  ''' so callers may pass the DataClass's own arrays. lVertNum arrives as a Single and is converted
  ''' with CInt.
  ''' </summary>
  Public Sub CopyToDataClass(ByVal lHorNum As Integer, ByVal lVertNum As Single, ByVal lVertA() As Single, ByVal lHorA() As Single, ByVal lData(,) As Single, Optional ByVal InvalidateCalcs As Boolean = True)
    Dim i As Integer, Q As Integer

    Me.DC.lHorNum = lHorNum          'replace the variables in the data class
    ReDim Me.DC.lhorA(Me.DC.lHorNum - 1)
    For i = 0 To Me.DC.lHorNum - 1
      Me.DC.lhorA(i) = lHorA(i)
    Next

    Me.DC.lVertNum = CInt(lVertNum)
    ReDim Me.DC.lVertA(Me.DC.lVertNum - 1)
    For Q = 0 To Me.DC.lVertNum - 1
      Me.DC.lVertA(Q) = lVertA(Q)
    Next

    ReDim Me.DC.lData(Me.DC.lVertNum - 1, Me.DC.lHorNum - 1)

    For i = 0 To Me.DC.lHorNum - 1
      For Q = 0 To Me.DC.lVertNum - 1
        Me.DC.lData(Q, i) = lData(Q, i)
      Next
    Next

    If InvalidateCalcs Then Me.DC.InvalidateCalculations()
  End Sub

  ''' <summary>
  ''' Tilts the distribution by rotating every direction about the Y axis of the Cartesian frame
  ''' built below. The table is first spread over a full sphere. Each cell's direction is then
  ''' turned into X, Y, Z, rotated in the XZ plane, and turned back into a horizontal angle
  ''' (f_NewTheta) and a vertical angle (f_NewPhi) in degrees. CandelaInterpolation then fills each
  ''' cell with the pre-tilt candela at that direction. Angles above 359 or below -359 throw before
  ''' any change.
  ''' </summary>
  Public Sub Tilt(ByVal angle As Single)
    Dim xf_TiltAngle, f_KV As Single, f_KH As Single
    Dim l_CurrHor, l_CurrVert As Long
    Dim udt_3D_Original, udt_3D_TiltLine As modGlobal.type_3D
    Dim f_NewAz, f_Yna, f_Theta As Single, new_horizontals, new_verts, f_NewPolar, f_Xna As Single
    Dim l_Multipler As Integer
    Dim boolWas360 As Boolean = False
    Dim f_NewTheta(,) As Single, f_NewPhi(,) As Single, f_NewTable(,) As Single

    ' Recorded before CreateFullSphereOfData spreads a single plane over 37, so the last step can
    ' tell that the input had one plane.
    If Me.DC.lHorNum = 1 Then boolWas360 = True

    If angle > 359 Then Throw New System.Exception("Tilt must be less than 360 deg")
    If angle < -359 Then Throw New System.Exception("Tilt must be greater than -360 deg")

    xf_TiltAngle = angle

    'just in case there is not a set of data...create it.
    CreateFullSphereOfData(True)

    f_KV = 0                     'keep the vert the same in conversion
    f_KH = 0                     'keep the horiz the same

    angle = angle * -1          '<--- the data classes angles are stored counter clockwise!!!
    ' Radians of the negated tilt: points with X >= 0 subtract it from their XZ angle and points
    ' with X < 0 add it, which turns both sides the same way.
    angle = CSng(
                 angle * Pi / 180
                 )

    ' Sized one larger than the grid in each direction; CandelaInterpolation reads only the first
    ' lVertNum by lHorNum entries.
    ReDim f_NewTheta(Me.DC.lVertNum, Me.DC.lHorNum)
    ReDim f_NewPhi(Me.DC.lVertNum, Me.DC.lHorNum)
    ReDim f_NewTable(Me.DC.lVertNum, Me.DC.lHorNum)
    '
    'the double for routine is to find..
    'e) theta'(of the tilt photometry file) -by atn(s.x/s.z)
    'f) theta'(of the tilt photometry file) -by atan(S.x/S.z)
    'g) theta (wrt the x axis of the tilt photometry file/2.31 computations
    'h) which second level system will store the data in xyz
    '
    For l_CurrHor = 0 To Me.DC.lHorNum - 1

      f_NewAz = CSng(Me.DC.lhorA(CInt(l_CurrHor)) * Pi / 180)       'redeclare Horiz variable in radians.

      For l_CurrVert = 0 To Me.DC.lVertNum - 1
        '
        'this finds the point in the first system in xyz
        '
        f_NewPolar = CSng(Pi - Me.DC.lVertA(CInt(l_CurrVert)) * Pi / 180)

        ' Unit vector with polar angle Pi minus the vertical angle, so vertical 0 points along -Z
        ' and vertical 180 along +Z; horizontal 0 lies in the XZ plane on the +X side.
        udt_3D_Original.X = CSng(Math.Sin(f_NewPolar) * Math.Cos(f_NewAz))     'find cart coord from angles 
        udt_3D_Original.Y = CSng(Math.Sin(f_NewPolar) * Math.Sin(f_NewAz))
        udt_3D_Original.Z = CSng(Math.Cos(f_NewPolar))

        ' Rounding residue, such as a cosine near Pi/2, is snapped to zero so the sign tests below
        ' treat those points as lying exactly on an axis.
        If Math.Abs(udt_3D_Original.X) < 0.000001 Then udt_3D_Original.X = 0
        If Math.Abs(udt_3D_Original.Y) < 0.000001 Then udt_3D_Original.Y = 0
        If Math.Abs(udt_3D_Original.Z) < 0.000001 Then udt_3D_Original.Z = 0

        ' Distance from the Y axis; the rotation keeps this radius and Y itself, so only the angle
        ' in the XZ plane changes.
        f_Xna = CSng(
                     (udt_3D_Original.X ^ 2 + udt_3D_Original.Z ^ 2) ^ 0.5
                     )

        ' f_Yna is the angle from +Z toward the X axis in the XZ plane, in 0..Pi, taken from |X/Z|
        ' so the side of X is handled separately; Z = 0 gives Pi/2, and vertical 0 (Z = -1, X = 0)
        ' gives Pi.
        If udt_3D_Original.Z > 0 Then            'calc phi0
          f_Yna = CSng(
                       Math.Atan(
                                 Math.Abs(
                                          udt_3D_Original.X / udt_3D_Original.Z
                                          )
                                 )
                       )
        ElseIf udt_3D_Original.Z < 0 Then
          f_Yna = CSng(
                       Pi - Math.Atan(
                                      Math.Abs(
                                               udt_3D_Original.X / udt_3D_Original.Z
                                               )
                                      )
                       )
        Else
          f_Yna = CSng(Pi / 2)
        End If

        ' For X >= 0 the turned angle is folded back into 0..Pi, and l_Multipler becomes -1 when
        ' the fold means the point crossed to negative X. Trace at tilt 0, vertical 0: f_Yna = Pi,
        ' the result stays Pi with multiplier 1.
        If udt_3D_Original.X >= 0 Then           'calc phi' this is table or polar info!
          l_Multipler = 1
          new_horizontals = CSng(f_Yna - angle)
          If new_horizontals < 0 Then
            If new_horizontals > -Pi Then       '<-- doesnt work for type A data???????
              new_horizontals = CSng(Math.Abs(new_horizontals))
              l_Multipler = -1
            Else
              new_horizontals = CSng(2 * Pi + new_horizontals)
            End If
          ElseIf new_horizontals > 2 * Pi Then
            new_horizontals = CSng(new_horizontals - 2 * Pi)
          End If

          If new_horizontals > Pi Then
            new_horizontals = CSng(2 * Pi - new_horizontals)
            l_Multipler = -1
          End If

        Else
          ' Mirror of the branch above for X < 0: the multiplier starts at -1 and the tilt is
          ' added, and folding past Pi or below 0 sets it back to 1.
          l_Multipler = -1
          new_horizontals = CSng(f_Yna + angle)

          If new_horizontals > Pi Then
            If new_horizontals < 2 * Pi Then
              new_horizontals = CSng(2 * Pi - new_horizontals)
              l_Multipler = 1
            Else
              new_horizontals = CSng(new_horizontals - 2 * Pi)
            End If

          ElseIf new_horizontals < 0 Then
            If new_horizontals > -Pi Then
              new_horizontals = CSng(Math.Abs(new_horizontals))
              l_Multipler = 1
            Else
              new_horizontals = CSng(2 * Pi + new_horizontals)
            End If

          End If

        End If

        ' Rebuilds X and Z from the folded angle at radius f_Xna. Past Pi/2, Z is negative, so the
        ' arctangent is negative and adding Pi puts the polar angle in Pi/2..Pi. Below Pi/2 it
        ' stays in 0..Pi/2, and Z = 0 gives Pi/2. The tilt 0, vertical 0 trace gives X = 0, Z =
        ' -1, polar Pi.
        If new_horizontals > Pi / 2 Then            'is it obtuse or acute
          udt_3D_TiltLine.X = CSng(
                                  Math.Sin(
                                          Pi - new_horizontals
                                           ) * f_Xna * l_Multipler
                                )
          udt_3D_TiltLine.Z = CSng(-(Math.Cos(Pi - new_horizontals) * f_Xna))

          If Math.Abs(udt_3D_TiltLine.Z) < 0.000001 Then udt_3D_TiltLine.Z = 0

          If udt_3D_TiltLine.Z <> 0 Then
            new_verts = CSng(
                             Math.Atan(
                                       (udt_3D_TiltLine.X ^ 2 + udt_3D_Original.Y ^ 2) ^ 0.5 / udt_3D_TiltLine.Z
                                       ) + Pi
                             )
          Else
            new_verts = CSng(Pi / 2)
          End If

        Else
          udt_3D_TiltLine.X = CSng(Math.Sin(new_horizontals) * f_Xna * l_Multipler)
          udt_3D_TiltLine.Z = CSng(Math.Cos(new_horizontals) * f_Xna)

          If Math.Abs(udt_3D_TiltLine.Z) < 0.000001 Then udt_3D_TiltLine.Z = 0

          If udt_3D_TiltLine.Z <> 0 Then
            new_verts = CSng(
                             Math.Atan(
                                       (udt_3D_TiltLine.X ^ 2 + udt_3D_Original.Y ^ 2) ^ 0.5 / udt_3D_TiltLine.Z
                                       )
                             )
          Else
            new_verts = CSng(Pi / 2)
          End If

        End If

        If new_verts > Pi Or new_verts < 0 Then
          new_verts = new_verts
        End If

        ' Azimuth of the turned point from its new X and the unchanged Y, placed in 0..2Pi by
        ' quadrant; at X = Y = 0 the point is on the pole, where azimuth is undefined, so the
        ' cell's own horizontal angle is kept.
        If udt_3D_TiltLine.X > 0 Then        'calculate theta
          If udt_3D_Original.Y >= 0 Then
            f_Theta = CSng(
                           Math.Atan(udt_3D_Original.Y / udt_3D_TiltLine.X)
                           )
          Else
            f_Theta = CSng(2 * Pi - Math.Atan(Math.Abs(udt_3D_Original.Y / udt_3D_TiltLine.X)))
          End If
        ElseIf udt_3D_TiltLine.X < 0 Then
          If udt_3D_Original.Y >= 0 Then
            f_Theta = CSng(Pi - Math.Atan(Math.Abs(udt_3D_Original.Y / udt_3D_TiltLine.X)))
          Else
            f_Theta = CSng(Pi + Math.Atan(Math.Abs(udt_3D_Original.Y / udt_3D_TiltLine.X)))
          End If
        Else
          If udt_3D_Original.Y > 0 Then
            f_Theta = CSng(Pi / 2)
          ElseIf udt_3D_Original.Y < 0 Then
            f_Theta = CSng(3 * Pi / 2)
          Else
            f_Theta = f_NewAz
          End If
        End If

        ' Converted to degrees and rounded to the nearest hundredth by Int(x*100 + 0.5)/100, e.g.
        ' 45.678 becomes 45.68. The vertical is 180 minus the polar angle, undoing the Pi-minus
        ' mapping used on the way in, so the tilt 0 trace ends at vertical 0 with its own
        ' horizontal angle.
        f_NewTheta(CInt(l_CurrVert), CInt(l_CurrHor)) = CSng(Int(f_Theta * 180 / Pi * 100 + 0.5) / 100)
        f_NewPhi(CInt(l_CurrVert), CInt(l_CurrHor)) = CSng(Int((180 - new_verts * 180 / Pi) * 100 + 0.5) / 100)
      Next l_CurrVert 'l_CurrVert
    Next l_CurrHor 'l_CurrHor

    ' Each cell pulls its value from its computed direction in the pre-tilt table, so every grid
    ' cell is filled.
    CandelaInterpolation(f_NewTheta, f_NewPhi)

    'invalidate calcs
    If boolWas360 And xf_TiltAngle = 180 Then
      ' A table that began with one plane and was tilted by exactly 180 is averaged back to one
      ' plane with Axial symmetry.
      CreateSymmetry(SymmetryTypes.Axial)
    End If
    ' CandelaInterpolation writes DC.lData directly rather than through CopyToDataClass, so
    ' invalidation is done here.
    Me.DC.InvalidateCalculations()
  End Sub

  ''' <summary>
  ''' Replaces each cell of DC.lData with a bilinear interpolation of the pre-call table at that
  ''' cell's direction from xf_NewHzAngle and xf_NewVtAngle, storing negative results as 0. The
  ''' angle lists and counts stay the same; only values change.
  ''' </summary>
  Private Sub CandelaInterpolation(ByVal xf_NewHzAngle(,) As Single, ByVal xf_NewVtAngle(,) As Single)
    Dim l_CurrHor As Integer, l_CurrVert As Integer
    Dim udt_2DdBoundary As type_2DdBoundary, udt_2DBoundary As type_2DBoundary
    Dim f_CandelaAtTiltAngle As Double
    Dim ad_DataSet(,) As Double
    Dim xo_CandelaTable(,) As Object
    ' Snapshot taken before any cell is overwritten; lookups read only this copy, so values
    ' already written in this loop never feed later interpolations.
    ReDim xo_CandelaTable(Me.DC.lVertNum - 1, Me.DC.lHorNum - 1)
    For l_CurrHor = 0 To Me.DC.lHorNum - 1
      For l_CurrVert = 0 To Me.DC.lVertNum - 1
        xo_CandelaTable(l_CurrVert, l_CurrHor) = CObj(Me.DC.lData(l_CurrVert, l_CurrHor))
      Next
    Next

    ' Only indices 1 and 2 are used: the first picks the low or high vertical bracket, the second
    ' the low or high horizontal bracket, as Interpolation2D expects.
    ReDim ad_DataSet(2, 2)

    'collect candela array around the tilt angle.
    For l_CurrHor = 0 To Me.DC.lHorNum - 1                             '0 to 359
      For l_CurrVert = 0 To Me.DC.lVertNum - 1                       '0 to 90

        'Find the boundary angles for the newly calculated angle & candela series
        HiLo(Me.DC.lHorNum, Me.DC.lhorA, xf_NewHzAngle(l_CurrVert, l_CurrHor), udt_2DBoundary.Dimension1.l_Min, udt_2DBoundary.Dimension1.l_Max)
        ' Angles of the brackets HiLo found; for a target outside the stored range HiLo returns
        ' the end interval, and Interpolation2D then extrapolates along it.
        udt_2DdBoundary.Dimension1.d_Max = Me.DC.lhorA(CInt(udt_2DBoundary.Dimension1.l_Max))
        udt_2DdBoundary.Dimension1.d_Min = Me.DC.lhorA(CInt(udt_2DBoundary.Dimension1.l_Min))
        HiLo(Me.DC.lVertNum, Me.DC.lVertA, xf_NewVtAngle(l_CurrVert, l_CurrHor), udt_2DBoundary.Dimension2.l_Min, udt_2DBoundary.Dimension2.l_Max)
        udt_2DdBoundary.Dimension2.d_Max = Me.DC.lVertA(CInt(udt_2DBoundary.Dimension2.l_Max))
        udt_2DdBoundary.Dimension2.d_Min = Me.DC.lVertA(CInt(udt_2DBoundary.Dimension2.l_Min))

        'Obtain the dataset for the given angle
        ad_DataSet(1, 1) = CDbl(xo_CandelaTable(CInt(udt_2DBoundary.Dimension2.l_Min), CInt(udt_2DBoundary.Dimension1.l_Min)))
        ad_DataSet(1, 2) = CDbl(xo_CandelaTable(CInt(udt_2DBoundary.Dimension2.l_Min), CInt(udt_2DBoundary.Dimension1.l_Max)))
        ad_DataSet(2, 1) = CDbl(xo_CandelaTable(CInt(udt_2DBoundary.Dimension2.l_Max), CInt(udt_2DBoundary.Dimension1.l_Min)))
        ad_DataSet(2, 2) = CDbl(xo_CandelaTable(CInt(udt_2DBoundary.Dimension2.l_Max), CInt(udt_2DBoundary.Dimension1.l_Max)))

        Interpolation2D(xf_NewHzAngle(l_CurrVert, l_CurrHor), xf_NewVtAngle(l_CurrVert, l_CurrHor), udt_2DdBoundary, ad_DataSet, f_CandelaAtTiltAngle)

        ' Extrapolation can go below zero; such results are stored as 0.
        If f_CandelaAtTiltAngle >= 0 Then
          Me.DC.lData(l_CurrVert, l_CurrHor) = CSng(f_CandelaAtTiltAngle)
        Else
          Me.DC.lData(l_CurrVert, l_CurrHor) = 0
        End If

      Next l_CurrVert   'l_CurrVert
    Next l_CurrHor   'l_CurrHor

  End Sub
  ''' <summary>
  ''' Binary search over ascending Angles for the interval around NewAngle, starting from the whole
  ''' list and halving until Hi and Lo are adjacent. Example with 0,10,20,30 and 14: middle
  ''' CLng(1.5) = 2 gives Hi = 2, then middle 1 gives Lo = 1, so the result is 1 and 2. Values below
  ''' the first angle end at 0 and 1, values at or above the last at the last two positions, and
  ''' with Num = 1 both are 0.
  ''' </summary>
  Private Sub HiLo(ByVal Num As Long, ByVal Angles() As Single, ByVal NewAngle As Single, ByRef Lo As Long, ByRef Hi As Long)
    Num -= 1

    Lo = 0 : Hi = Num

    While (Hi - Lo) > 1 : Dim middle As Long
      middle = CLng(
                    (Hi + Lo) / 2
                    )

      If Angles(CInt(middle)) > NewAngle Then
        Hi = middle
      Else
        Lo = middle
      End If

    End While

  End Sub

  ''' <summary>
  ''' Bilinear interpolation over one grid cell: d_Data(v, h) holds the corners, with v = 1 or 2 for
  ''' the low or high vertical bracket and h = 1 or 2 for the low or high horizontal bracket. It
  ''' interpolates along the horizontal at both vertical brackets with one fraction, then between
  ''' those results along the vertical. Example: corners 100, 200 (low vertical) and 300, 400 (high
  ''' vertical), horizontal 0..10 at 5 and vertical 0..10 at 2.5 give 150 and 350, then 150 +
  ''' 200*0.25 = 200. A bracket whose two angles are equal uses its low corners.
  ''' </summary>
  Private Sub Interpolation2D(ByVal xd_Dim1Target As Double, ByVal xd_Dim2Target As Double, ByVal xudt_Location As type_2DdBoundary, ByVal d_Data(,) As Double, ByRef xd_InterpolatedData As Double)
    Dim d_Dim1Slope As Double, d_Dim2Slope As Double, d_Dim1Total As Double, d_Dim2Total As Double
    Dim d_TargetLim1 As Double, d_OriginLo1 As Double, d_BaseTotal As Double, d_SlopeTotal As Double

    If xudt_Location.Dimension1.d_Max <> xudt_Location.Dimension1.d_Min Then     'make sure new angle does not fall on current angle
      d_Dim1Total = d_Data(2, 2) - d_Data(2, 1)
      d_TargetLim1 = (xd_Dim1Target - xudt_Location.Dimension1.d_Min) / (xudt_Location.Dimension1.d_Max - xudt_Location.Dimension1.d_Min)
      d_OriginLo1 = d_Data(2, 1) + d_Dim1Total * d_TargetLim1 'Y

      d_Dim2Total = d_Data(1, 2) - d_Data(1, 1)
      d_BaseTotal = d_Data(1, 1) + d_Dim2Total * d_TargetLim1
    Else
      d_OriginLo1 = d_Data(2, 1)
      d_BaseTotal = d_Data(1, 1)
    End If

    If xudt_Location.Dimension2.d_Max <> xudt_Location.Dimension2.d_Min Then     'make sure new angle does not fall on current angle
      d_Dim2Slope = d_OriginLo1 - d_BaseTotal
      d_SlopeTotal = (xd_Dim2Target - xudt_Location.Dimension2.d_Min) / (xudt_Location.Dimension2.d_Max - xudt_Location.Dimension2.d_Min)
      xd_InterpolatedData = d_BaseTotal + d_Dim2Slope * d_SlopeTotal
    Else
      xd_InterpolatedData = d_BaseTotal
    End If

  End Sub

  ''' <summary>
  ''' Rotates the distribution about the vertical axis by angle degrees. The full-sphere step runs
  ''' first, turning one-plane, 0–90 and 0–180 sets into 0–360. RotateIntensity pads the set by
  ''' placing the next-to-last plane 360 degrees earlier, and that pad matches the spacing only when
  ''' the set runs from 0 to 360.
  ''' </summary>
  Public Sub Rotate(ByVal angle As Single)
    ' *************************************
    ' Rotate intensity distribution by angle
    ' *************************************

    CreateFullSphereOfData(True)

    RotateIntensity(angle)

  End Sub

  ''' <summary>
  ''' Moves each vertical row by the rotation using a cubic spline through the row's values: the
  ''' output at horizontal a is the spline value at a minus the rotation, wrapped into 0..360. The
  ''' rotation is first normalized into 0..360, e.g. -30 becomes 330 and 725 becomes 5. Negative
  ''' results are stored as 0, the table is stored through CopyToDataClass, and the first row and
  ''' the vertical 180 row are averaged again.
  ''' </summary>
  Private Sub RotateIntensity(ByVal xf_RotationAngle As Single)
    Dim l_CurrHor As Long, l_CurrVert As Integer
    Dim d_PolarIntensity As Double
    Dim c_lHorNum As Integer = Me.DC.lHorNum, c_lVertNum As Integer = Me.DC.lVertNum
    Dim c_lVertA() As Single = Me.DC.lVertA, c_lhorA() As Single = Me.DC.lhorA
    Dim c_lData(,) As Single
    ReDim c_lData(c_lVertNum, c_lHorNum)
    Dim t_lData(,) As Single
    ' One row and one column larger than needed; CopyToDataClass copies only the grid-sized part.
    ReDim t_lData(c_lVertNum, c_lHorNum)
    ' Receives the spline second derivatives; Spline writes positions 0 through lHorNum, so it
    ' needs at least lHorNum + 1 slots.
    Dim y2a(c_lHorNum + 2) As Single

    While xf_RotationAngle >= 360 : xf_RotationAngle -= 360 : End While
    While xf_RotationAngle < 0 : xf_RotationAngle += 360 : End While

    Dim f_NewHor(c_lHorNum - 1) As Single
    For l_CurrHor = 0 To c_lHorNum - 1
      ' Source angle for each output plane: with a rotation of 30, plane 90 reads from 60 and
      ' plane 0 from -30 wrapped to 330, so the pattern moves toward larger horizontal angles.
      f_NewHor(CInt(l_CurrHor)) = c_lhorA(CInt(l_CurrHor)) - xf_RotationAngle
      If f_NewHor(CInt(l_CurrHor)) < 0 Then f_NewHor(CInt(l_CurrHor)) += 360S
    Next l_CurrHor

    ' set up interpolation array
    Dim xa(c_lHorNum) As Single
    ' The knot list is the horizontal set shifted one slot right, with a first knot at the
    ' next-to-last angle minus 360. For 0,90,180,270,360 that gives -90,0,...,360, so the spline
    ' near 0 also feels the data at 270, and every wrapped source angle lies between the knots 0
    ' and 360.
    xa(0) = c_lhorA(c_lHorNum - 2) - 360S
    For l_CurrHor = 0 To c_lHorNum - 1
      xa(CInt(l_CurrHor) + 1) = c_lhorA(CInt(l_CurrHor))
    Next l_CurrHor

    For l_CurrVert = 0 To c_lVertNum - 1
      Dim d_IntepArray(c_lHorNum + 1) As Double

      ' set up interpolation array
      d_IntepArray(0) = Me.DC.lData(l_CurrVert, c_lHorNum - 2)
      For l_CurrHor = 0 To c_lHorNum - 1
        d_IntepArray(CInt(l_CurrHor) + 1) = Me.DC.lData(l_CurrVert, CInt(l_CurrHor))
      Next l_CurrHor

      ' Both end-slope arguments exceed the 9.9E+29 threshold in Spline, so both ends use a second
      ' derivative of zero.
      Spline(xa, d_IntepArray, CLng(c_lHorNum) + 1, 1.0E+30F, 1.0E+30F, y2a)

      For l_CurrHor = 0 To c_lHorNum - 1
        If l_CurrHor = 16 Then
          Dim x As String = ""
        End If
        Splint(xa, d_IntepArray, y2a, CLng(c_lHorNum) + 1, f_NewHor(CInt(l_CurrHor)), d_PolarIntensity)

        If d_PolarIntensity < 0 Then
          t_lData(l_CurrVert, CInt(l_CurrHor)) = 0
        Else
          t_lData(l_CurrVert, CInt(l_CurrHor)) = CSng(d_PolarIntensity)
        End If
      Next l_CurrHor

    Next l_CurrVert   'l_CurrVert

    CopyToDataClass(c_lHorNum, c_lVertNum, c_lVertA, c_lhorA, t_lData)
    Average0and180Verticals()

  End Sub

  ''' <summary>
  ''' Evaluates the cubic spline at xf_KnownValue. A binary search finds the knot interval, and the
  ''' value is A*y_lo + B*y_hi plus curvature terms from xf_Y2, where A and B are the fractional
  ''' distances to the high and low knots. At a knot one of A and B is 1 and the other 0, so the
  ''' cubic terms vanish and the stored value comes back unchanged. Knots must strictly increase:
  ''' two equal bracketing knots make f_Spacer zero and the result non-finite.
  ''' </summary>
  Public Sub Splint(ByVal xf_KnownArray() As Single, ByVal xd_IntepolationArray() As Double, ByVal xf_Y2A() As Single, _
   ByVal xl_NumElements As Long, ByVal xf_KnownValue As Single, ByRef xf_InterpolatedValue As Double)
    Dim l_Lo As Long, l_Hi As Long, l_Middle As Long
    Dim f_Spacer As Single, f_HighBoundRatio As Single, f_LowBoundRatio As Single

    ' Same interval search as HiLo, over xl_NumElements knots.
    l_Lo = 0 : l_Hi = xl_NumElements - 1
    While (l_Hi - l_Lo) > 1
      l_Middle = CLng((l_Hi + l_Lo) / 2)

      If xf_KnownArray(CInt(l_Middle)) > (xf_KnownValue) Then
        l_Hi = l_Middle
      Else
        l_Lo = l_Middle
      End If
    End While

    f_Spacer = CSng(xf_KnownArray(CInt(l_Hi)) - xf_KnownArray(CInt(l_Lo)))

    f_HighBoundRatio = (xf_KnownArray(CInt(l_Hi)) - xf_KnownValue) / f_Spacer
    f_LowBoundRatio = (xf_KnownValue - xf_KnownArray(CInt(l_Lo))) / f_Spacer

    xf_InterpolatedValue = f_HighBoundRatio * xd_IntepolationArray(CInt(l_Lo)) + f_LowBoundRatio * xd_IntepolationArray(CInt(l_Hi)) + _
                           ((f_HighBoundRatio ^ 3 - f_HighBoundRatio) * xf_Y2A(CInt(l_Lo)) + (f_LowBoundRatio ^ 3 - f_LowBoundRatio) * xf_Y2A(CInt(l_Hi))) * f_Spacer ^ 2 / 6
  End Sub
  ''' <summary>
  ''' Computes the second derivatives of a cubic spline through the knots by solving a tridiagonal
  ''' system in one forward sweep and one backward substitution. During the sweep xf_Y2 holds
  ''' elimination factors and d_2ndDeriv the running right-hand side. The back substitution then
  ''' turns xf_Y2 into the second derivatives. End slopes above 9.9E+29 select a zero second
  ''' derivative at that end, which is the setting RotateIntensity passes. Knots must strictly
  ''' increase, or the divisions by spacing give non-finite values.
  ''' </summary>
  Public Sub Spline(ByVal xf_KnownArray() As Single, ByVal xd_IntepolationArray() As Double, ByVal xl_NumElements As Long, ByVal xf_YP1 As Single, _
   ByVal xf_YPN As Single, ByRef xf_Y2() As Single)

    Dim l_CurrHor As Long, l_Lo As Long
    Dim f_BoundLowerRatio As Single
    Dim d_VygParam As Double, d_HoldVar2 As Double, d_HoldVar3 As Double
    Dim d_2ndDeriv() As Double
    ReDim d_2ndDeriv(CInt(xl_NumElements))

    If xf_YP1 > 9.9E+29 Then
      xf_Y2(0) = 0 : d_2ndDeriv(0) = 0
    Else
      xf_Y2(0) = -0.5F
      d_2ndDeriv(0) = 3 / (xf_KnownArray(2) - xf_KnownArray(1)) * _
       ((xd_IntepolationArray(2) - xd_IntepolationArray(1)) / (xf_KnownArray(2) - xf_KnownArray(1)) - xf_YP1)
    End If

    ' For each inner knot, f_BoundLowerRatio is how far it sits between its neighbours (knots 0,
    ' 90, 270 give 90/270 = 1/3), and d_HoldVar3 is the diagonal term after the previous row is
    ' eliminated.
    For l_CurrHor = 1 To xl_NumElements - 2
      f_BoundLowerRatio = (xf_KnownArray(CInt(l_CurrHor)) - xf_KnownArray(CInt(l_CurrHor - 1))) / _
       (xf_KnownArray(CInt(l_CurrHor + 1)) - xf_KnownArray(CInt(l_CurrHor - 1)))

      d_HoldVar3 = f_BoundLowerRatio * xf_Y2(CInt(l_CurrHor - 1)) + 2

      xf_Y2(CInt(l_CurrHor)) = CSng((f_BoundLowerRatio - 1) / d_HoldVar3)   'the x and y are high bounds

      ' Right-hand side: the change in slope across knot i, scaled by 6 over the span of its
      ' neighbours, minus the eliminated share of the previous row.
      d_2ndDeriv(CInt(l_CurrHor)) = CDbl(
                                         (6 * ((xd_IntepolationArray(CInt(l_CurrHor + 1)) - xd_IntepolationArray(CInt(l_CurrHor))) / _
                                         (xf_KnownArray(CInt(l_CurrHor + 1)) - xf_KnownArray(CInt(l_CurrHor))) - _
                                         (xd_IntepolationArray(CInt(l_CurrHor)) - xd_IntepolationArray(CInt(l_CurrHor - 1))) / _
                                         (xf_KnownArray(CInt(l_CurrHor)) - xf_KnownArray(CInt(l_CurrHor - 1))))) / _
                                         (xf_KnownArray(CInt(l_CurrHor + 1)) - xf_KnownArray(CInt(l_CurrHor - 1))) - _
                                         f_BoundLowerRatio * d_2ndDeriv(CInt(l_CurrHor - 1))) / d_HoldVar3
    Next l_CurrHor

    If xf_YPN > 9.9E+29 Then
      d_HoldVar2 = 0S : d_VygParam = 0S
    Else
      d_HoldVar2 = 0.5
      d_VygParam = 3 / (xf_KnownArray(CInt(xl_NumElements)) - xf_KnownArray(CInt(xl_NumElements - 1))) / _
       (xf_YPN - (xd_IntepolationArray(CInt(xl_NumElements)) - xd_IntepolationArray(CInt(xl_NumElements - 1))) / _
       (xf_KnownArray(CInt(xl_NumElements)) - xf_KnownArray(CInt(xl_NumElements - 1))))
    End If

    ' Last second derivative from the end condition; with the zero-derivative choice d_VygParam
    ' and d_HoldVar2 are 0, so it is 0.
    xf_Y2(CInt(xl_NumElements - 1)) = CSng((d_VygParam - d_HoldVar2 * d_2ndDeriv(CInt(xl_NumElements - 2))) / _
     (d_HoldVar2 * xf_Y2(CInt(xl_NumElements - 2)) + 1))

    ' Back substitution from the second-to-last knot down to the first.
    For l_Lo = xl_NumElements - 2 To 0 Step -1
      xf_Y2(CInt(l_Lo)) = CSng(xf_Y2(CInt(l_Lo)) * xf_Y2(CInt(l_Lo + 1)) + d_2ndDeriv(CInt(l_Lo)))
    Next l_Lo
    Dim x As String = ""
  End Sub


#Region "Merge Tables"

  ''' <summary>
  ''' Combines another DataClass into this table at this table's own angles, sampling it through
  ''' mergeDC.C.GetCAFromC for each cell. UpperHemiSphere replaces cells at or above MergeAngle and
  ''' LowerHemiSphere those at or below it, so with MergeAngle 90 the vertical 90 row comes from
  ''' mergeDC in both modes. AverageAll stores the mean and AddTogether the sum. The result is then
  ''' stored, the first row and the vertical 180 row are averaged, and every value is rounded to an
  ''' integer.
  ''' </summary>
  Public Sub MergeCdTable(ByVal mergeDC As DataClass, ByVal MergeAs As MergeTypes, ByVal MergeAngle As Single)
    Dim c_lCurrHor As Integer, c_lCurrVert As Integer
    Dim snglCurrAngle As Single, snglCurrVert As Single
    Dim t_lData(,) As Single
    Dim snglIntensity As Single

    '**MergeIntensity and get back polar candela value
    If Me.DC.lVertA(Me.DC.lVertNum - 1) < 180 Then CreateUpperHemiSphereOfData()

    ' A table not reaching vertical 180 is first given zero-filled upper rows, which throws unless
    ' its verticals end at 90; the locals are read afterwards so they match the extended grid.
    Dim c_lHorNum As Integer = Me.DC.lHorNum, c_lVertNum As Integer = Me.DC.lVertNum
    Dim c_lVertA() As Single = Me.DC.lVertA, c_lhorA() As Single = Me.DC.lhorA

    ' Starts as a copy so cells outside the chosen range keep this table's values.
    ReDim t_lData(Me.DC.lVertNum, Me.DC.lHorNum)

    For c_lCurrHor = 0 To Me.DC.lHorNum - 1
      For c_lCurrVert = 0 To Me.DC.lVertNum - 1
        t_lData(c_lCurrVert, c_lCurrHor) = Me.DC.lData(c_lCurrVert, c_lCurrHor)
      Next
    Next

    For c_lCurrHor = 0 To Me.DC.lHorNum - 1
      For c_lCurrVert = 0 To Me.DC.lVertNum - 1
        snglCurrAngle = Me.DC.lhorA(c_lCurrHor)
        snglCurrVert = Me.DC.lVertA(c_lCurrVert)

        If MergeAs = MergeTypes.UpperHemiSphere Then
          If snglCurrVert >= MergeAngle Then
            snglIntensity = mergeDC.C.GetCAFromC(snglCurrVert, snglCurrAngle)
            t_lData(c_lCurrVert, c_lCurrHor) = snglIntensity
          End If

        ElseIf MergeAs = MergeTypes.LowerHemiSphere Then
          If snglCurrVert <= MergeAngle Then
            snglIntensity = mergeDC.C.GetCAFromC(snglCurrVert, snglCurrAngle)
            t_lData(c_lCurrVert, c_lCurrHor) = snglIntensity
          End If

        ElseIf MergeAs = MergeTypes.AverageAll Then
          snglIntensity = mergeDC.C.GetCAFromC(snglCurrVert, snglCurrAngle)
          t_lData(c_lCurrVert, c_lCurrHor) = (CSng(t_lData(c_lCurrVert, c_lCurrHor) * 0.5 + snglIntensity * 0.5))

        ElseIf MergeAs = MergeTypes.AddTogether Then
          snglIntensity = mergeDC.C.GetCAFromC(snglCurrVert, snglCurrAngle)
          t_lData(c_lCurrVert, c_lCurrHor) = t_lData(c_lCurrVert, c_lCurrHor) + snglIntensity

        End If
      Next c_lCurrVert  'c_lCurrVert
    Next c_lCurrHor  'c_lCurrHor

    CopyToDataClass(c_lHorNum, c_lVertNum, c_lVertA, c_lhorA, t_lData)
    Average0and180Verticals()

    ' CInt rounds half to even, so merged values of 12.5 and 13.5 become 12 and 14.
    RoundCdTable()

  End Sub

  ''' <summary>
  ''' Replaces every value in the first row, and in the vertical 180 row when its position is above
  ''' 1, with that row's mean across all horizontals. Example: a first row of 10, 12, 14 becomes 12
  ''' everywhere. The mean keeps as many decimals as the text of lData(0,0) shows after its last
  ''' '.': 12.5 gives one, 12 gives none, and text with no '.' under the current culture also gives
  ''' none.
  ''' </summary>
  Public Sub Average0and180Verticals()
    Dim l_Total0 As Single = 0, l_Total1 As Single = 0, lCurrHor As Integer = 0, lAngle90Index As Integer
    ' Position of vertical 180 as returned by DC.C.GetVerticalIndex; the guard below skips a
    ' result of -1, 0 or 1.
    lAngle90Index = Me.DC.C.GetVerticalIndex(180)
    Dim i_Decimals As Integer = 2
    Dim s_tempint As String = CStr(Me.DC.lData(0, 0))
    Dim i_place As Integer = s_tempint.LastIndexOf(".")
    If i_place > 0 Then

      i_Decimals = s_tempint.Length - (i_place + 1)
    Else : i_Decimals = 0
    End If

    For lCurrHor = 0 To Me.DC.lHorNum - 1
      l_Total0 = l_Total0 + Me.DC.lData(0, lCurrHor)
      If lAngle90Index > 1 Then
        l_Total1 = l_Total1 + Me.DC.lData(lAngle90Index, lCurrHor)
      End If
    Next

    For lCurrHor = 0 To Me.DC.lHorNum - 1
      Me.DC.lData(0, lCurrHor) = CSng(Math.Round(l_Total0 / Me.DC.lHorNum, i_Decimals))
      If lAngle90Index > 1 Then Me.DC.lData(lAngle90Index, lCurrHor) = CSng(Math.Round(l_Total1 / Me.DC.lHorNum, i_Decimals))
    Next

  End Sub

  ''' <summary>
  ''' Reports whether the first row and the vertical 180 row each hold a single value across all
  ''' horizontals, comparing exactly against column 0. A one-plane table counts as averaged, and
  ''' when the 180 position is not above 0 only the first row is checked.
  ''' </summary>
  Public Function Are0and180VerticalsAveraged() As Boolean
    Dim lngVert90 As Integer
    Dim snglValue0 As Single, snglValue90 As Single
    Dim i As Integer


    If Me.DC.C.HorizontalCount = 1 Then Return True
    lngVert90 = Me.DC.C.GetVerticalIndex(180)

    snglValue0 = Me.DC.lData(0, 0)

    snglValue90 = -1
    If lngVert90 > 0 Then snglValue90 = Me.DC.lData(lngVert90, 0)

    For i = 1 To Me.DC.lHorNum - 1

      If Not snglValue0 = Me.DC.lData(0, i) Then Return False

      If lngVert90 > 0 Then
        If Not snglValue90 = Me.DC.lData(lngVert90, i) Then Return False
      End If

    Next

    Return True
  End Function


#End Region

#Region "Add/ Remove / Create Hemispherical data"
  ''' <summary>
  ''' Adds zero-valued rows above vertical 90 to a table ending at 90, stepping by the last angle
  ''' gap. Example: 0,5,...,90 has 19 rows and a step of 5, so CInt(19 + 90/5) = 37 rows reach 180.
  ''' The set ends exactly at 180 only when the step divides 90. At least two verticals are needed
  ''' to measure the step, a set ending elsewhere throws, and the first and vertical 180 rows are
  ''' averaged at the end.
  ''' </summary>
  Public Sub CreateUpperHemiSphereOfData()
    Dim c_lHorNum As Integer = Me.DC.lHorNum, c_lVertNum As Integer = Me.DC.lVertNum
    Dim c_lVertA() As Single = Me.DC.lVertA, c_lhorA() As Single = Me.DC.lhorA
    Dim t_lData(,) As Single

    Dim c_lCurrHor As Integer, c_lCurrVert As Integer

    Dim snglDiff As Single
    Dim lNewVerts As Integer

    Dim snglCurrVert As Single

    If c_lVertA(c_lVertNum - 1) <> 90 Then Throw New System.Exception("Vertical angle set must end with '90'.")

    snglDiff = c_lVertA(c_lVertNum - 1) - c_lVertA(c_lVertNum - 2)
    lNewVerts = CInt(c_lVertNum + 90 / snglDiff)

    c_lVertNum = lNewVerts
    ' ReDim Preserve makes a new array, so DC.lVertA stays untouched until CopyToDataClass; the
    ' extra trailing slot is not copied.
    ReDim Preserve c_lVertA(lNewVerts)
    ReDim t_lData(lNewVerts, c_lHorNum)

    For c_lCurrHor = 0 To Me.DC.lHorNum - 1
      For c_lCurrVert = 0 To Me.DC.lVertNum - 1
        t_lData(c_lCurrVert, c_lCurrHor) = Me.DC.lData(c_lCurrVert, c_lCurrHor)
      Next
    Next

    snglCurrVert = 90

    For c_lCurrVert = Me.DC.lVertNum To lNewVerts - 1
      snglCurrVert = snglCurrVert + snglDiff
      c_lVertA(c_lCurrVert) = snglCurrVert
    Next


    CopyToDataClass(c_lHorNum, c_lVertNum, c_lVertA, c_lhorA, t_lData)
    Average0and180Verticals()

  End Sub

  ''' <summary>
  ''' Doubles the row count by mirroring the vertical angles into a lower half. The existing rows
  ''' move, in the same order, to the upper half. Each angle v also appears as 180 - v in the lower
  ''' half, whose values stay zero. Example: 90,135,180 becomes 0,45,90,90,135,180 with data only in
  ''' the last three rows, so a set starting at 90 ends up holding 90 twice.
  ''' </summary>
  Public Sub CreateLowerHemiSphereOfData()
    Dim c_lHorNum As Integer = Me.DC.lHorNum, c_lVertNum As Integer = Me.DC.lVertNum
    Dim c_lVertA() As Single, c_lhorA() As Single = Me.DC.lhorA
    Dim c_lData(,) As Single

    Dim t_lCurrHor As Integer, t_lCurrVert As Integer

    Dim l_NewVerts As Integer = c_lVertNum * 2, snglCurrentVert As Single

    c_lVertNum = l_NewVerts
    ReDim Preserve c_lVertA(l_NewVerts)

    ReDim c_lData(c_lVertNum, c_lHorNum)

    Dim l_bi As Integer = l_NewVerts - 1, l_hs As Integer = 0

    ' Walks the old rows from last to first: l_bi fills the upper half downward with the old rows
    ' while l_hs fills the lower half upward with 180 minus each angle.
    For t_lCurrVert = Me.DC.lVertNum - 1 To 0 Step -1
      snglCurrentVert = Me.DC.lVertA(t_lCurrVert)
      c_lVertA(l_bi) = snglCurrentVert

      For t_lCurrHor = 0 To Me.DC.lHorNum - 1
        c_lData(l_bi, t_lCurrHor) = Me.DC.lData(t_lCurrVert, t_lCurrHor)
      Next

      c_lVertA(l_hs) = 180 - (snglCurrentVert)

      l_bi = l_bi - 1 : l_hs = l_hs + 1
    Next

    CopyToDataClass(c_lHorNum, c_lVertNum, c_lVertA, c_lhorA, c_lData)
  End Sub

  ''' <summary>
  ''' Cuts the table to the rows up to vertical 90, sending tables whose PhotometryType is TypeB to
  ''' RemoveUpperHemiSphereOfDataTypeB. A table whose last vertical is 90 or less is left unchanged.
  ''' Example: 0,10,...,180 with 90 at position 9 keeps 10 rows.
  ''' </summary>
  Public Sub RemoveUpperHemiSphereOfData()
    If Me.DC.PhotometryType = Enums.FormatTypes.TypeB Then
      RemoveUpperHemiSphereOfDataTypeB()
      Exit Sub
    End If

    ' Number of rows to keep; a lookup result of -1 makes it 0, which throws below.
    Dim t_lVertAngle As Integer = Me.DC.C.GetVerticalIndex(90) + 1

    Dim l_CurrVert As Integer
    Dim l_TempHorNum As Integer
    Dim c_lHorNum As Integer = Me.DC.lHorNum, c_lVertNum As Integer = Me.DC.lVertNum
    Dim c_lVertA() As Single = Me.DC.lVertA, c_lhorA() As Single = Me.DC.lhorA
    Dim t_lData(,) As Single

    If c_lVertA(c_lVertNum - 1) <= 90 Then Exit Sub 'done thanks
    If t_lVertAngle = 0 Then Throw New System.Exception("Vertical angle 90 not found.")
    c_lVertNum = t_lVertAngle
    ' One slot larger than needed; CopyToDataClass keeps only the first t_lVertAngle angles.
    ReDim Preserve c_lVertA(t_lVertAngle)
    ReDim t_lData(t_lVertAngle, c_lHorNum)

    For l_TempHorNum = 0 To Me.DC.lHorNum - 1
      For l_CurrVert = 0 To t_lVertAngle - 1
        t_lData(l_CurrVert, l_TempHorNum) = Me.DC.lData(l_CurrVert, l_TempHorNum)
      Next
    Next

    CopyToDataClass(c_lHorNum, c_lVertNum, c_lVertA, c_lhorA, t_lData)
    Me.DC.InvalidateCalculations()

  End Sub

  ''' <summary>
  ''' Keeps the vertical angles from the position of 90 through the position of -90, as returned by
  ''' DC.B.GetVerticalIndex, taking each angle from DC.lVertA at those positions. Every cell is
  ''' refilled by DC.B.GetCAFromB at its vertical and horizontal angle rather than copied. Either
  ''' angle missing throws.
  ''' </summary>
  Public Sub RemoveUpperHemiSphereOfDataTypeB()
    Dim t_lVertFirst90 As Integer = Me.DC.B.GetVerticalIndex(90), t_lVertSecond90 As Integer = Me.DC.B.GetVerticalIndex(-90)
    Dim o_lVertA() As Single = Me.DC.lVertA
    Dim lCurrHor As Integer, lCurrVert As Integer
    Dim l_HorNum As Integer
    Dim l_VertNum As Integer, c_lVertA() As Single, c_lhorA() As Single
    Dim c_lData(,) As Single

    If t_lVertSecond90 = -1 Then Throw New System.Exception("Vertical angle -90 not found in Type B.")
    If t_lVertFirst90 = -1 Then Throw New System.Exception("Vertical angle 90 not found in Type B.")

    l_HorNum = Me.DC.lHorNum
    l_VertNum = 0
    ReDim c_lVertA(0)
    c_lhorA = Me.DC.lhorA
    Dim i_ElementNumIncrementor As Integer = 0
    For lCurrVert = t_lVertFirst90 To t_lVertSecond90
      ' Grows the list one slot at a time; the ReDim above already gives the first slot.
      If i_ElementNumIncrementor > 0 Then ReDim Preserve c_lVertA(i_ElementNumIncrementor)
      c_lVertA(i_ElementNumIncrementor) = Me.DC.lVertA(lCurrVert)
      i_ElementNumIncrementor = i_ElementNumIncrementor + 1
      l_VertNum = l_VertNum + 1
    Next

    ReDim c_lData(l_VertNum, l_HorNum)
    For lCurrHor = 0 To l_HorNum - 1
      For lCurrVert = 0 To l_VertNum - 1
        Dim dsng_Hor As Single = c_lhorA(lCurrHor), dsng_Vert As Single = c_lVertA(lCurrVert)
        c_lData(lCurrVert, lCurrHor) = Me.DC.B.GetCAFromB(dsng_Vert, dsng_Hor)
      Next
    Next

    CopyToDataClass(l_HorNum, l_VertNum, c_lVertA, c_lhorA, c_lData)
    Me.DC.InvalidateCalculations()
  End Sub

  ''' <summary>
  ''' Removes one row: the first whose vertical angle exactly equals vertAngle, keeping later rows
  ''' with the same angle. Example: 0,90,90,180 loses the first 90 row and keeps the second, giving
  ''' 0,90,180. DC.C.GetVerticalIndex must find the angle, or an exception is thrown.
  ''' </summary>
  Public Sub RemoveHorizontalAngle(ByVal vertAngle As Single)
    Dim t_lVertAngle As Integer = Me.DC.C.GetVerticalIndex(vertAngle)
    If t_lVertAngle = -1 Then Throw New System.Exception("Vertical angle 90 not found.")

    Dim l_CurrHor As Integer, l_CurrVert As Integer
    Dim l_TempVertNum As Integer
    Dim c_lHorNum As Integer = Me.DC.lHorNum, c_lVertNum As Integer = Me.DC.lVertNum
    Dim c_lVertA() As Single, c_lhorA() As Single = Me.DC.lhorA
    Dim t_lData(,) As Single

    l_TempVertNum = c_lVertNum - 1

    ReDim c_lVertA(c_lVertNum - 1)
    ReDim t_lData(c_lVertNum - 1, c_lHorNum)

    Dim l_CurrNewPosition As Integer = 0
    Dim boolFirstMatchFound As Boolean
    ' The flag restarts for every horizontal plane so each column drops the same row; the angle
    ' list is rebuilt the same way on each pass.
    For l_CurrHor = 0 To Me.DC.lHorNum - 1
      l_CurrNewPosition = 0
      boolFirstMatchFound = False
      For l_CurrVert = 0 To Me.DC.lVertNum - 1
        If Me.DC.lVertA(l_CurrVert) <> vertAngle Then
          c_lVertA(l_CurrNewPosition) = Me.DC.lVertA(l_CurrVert)
          t_lData(l_CurrNewPosition, l_CurrHor) = Me.DC.lData(l_CurrVert, l_CurrHor)

          l_CurrNewPosition = l_CurrNewPosition + 1
        Else
          If Me.DC.lVertA(l_CurrVert) = vertAngle AndAlso boolFirstMatchFound Then
            c_lVertA(l_CurrNewPosition) = Me.DC.lVertA(l_CurrVert)
            t_lData(l_CurrNewPosition, l_CurrHor) = Me.DC.lData(l_CurrVert, l_CurrHor)

            l_CurrNewPosition = l_CurrNewPosition + 1
          Else
            If Me.DC.lVertA(l_CurrVert) = vertAngle AndAlso Not boolFirstMatchFound Then
              boolFirstMatchFound = True
            End If
          End If
        End If
      Next

    Next

    ' l_TempVertNum, one less than the old count, limits the copy so the unused last slot is
    ' dropped.
    CopyToDataClass(c_lHorNum, l_TempVertNum, c_lVertA, c_lhorA, t_lData)
    Me.DC.InvalidateCalculations()

  End Sub

  ''' <summary>
  ''' Spreads the table over a full sphere. Vertically, a set ending below 180 gets zero upper rows
  ''' when CreateUpper is set, which needs it to end at 90, and a set starting at 90 gets zero lower
  ''' rows. Horizontally, one plane becomes 37 planes 0,10,...,360 with the same values. A 0–90 set
  ''' is unfolded by quadrant mirroring and a 0–180 set by mirroring about 180; other sets,
  ''' including 0–270, are left as they are. The first and vertical 180 rows are averaged at the end
  ''' in every case.
  ''' </summary>
  Public Sub CreateFullSphereOfData(ByVal CreateUpper As Boolean)
    Dim l_CurrHor As Integer, l_CurrVert As Integer

    If Me.DC.lVertA(Me.DC.lVertNum - 1) < 180 AndAlso CreateUpper Then CreateUpperHemiSphereOfData()
    If Me.DC.lVertA(0) = 90 Then CreateLowerHemiSphereOfData()

    ' Read after the vertical steps so counts and arrays match the updated DataClass.
    Dim c_lHorNum As Integer = Me.DC.lHorNum, c_lVertNum As Integer = Me.DC.lVertNum
    Dim c_lVertA() As Single = Me.DC.lVertA, c_lhorA() As Single = Me.DC.lhorA

    'Now take the hemis fig horizontals.... 
    Dim l_NewHor As Integer
    Dim t_lData(,) As Single

    Dim lCandelaIndex As Integer = 0
    If c_lHorNum = 1 Then
      ' The 37 new planes all copy column 0, so the table has the same values in every plane.
      l_NewHor = 37
      c_lHorNum = l_NewHor
      ReDim Preserve c_lhorA(l_NewHor)
      ReDim t_lData(c_lVertNum, l_NewHor)

      For l_CurrHor = 0 To l_NewHor - 1
        c_lhorA(l_CurrHor) = l_CurrHor * 10
        lCandelaIndex = lCandelaIndex + 1
      Next

      For l_CurrHor = 0 To c_lHorNum - 1
        For l_CurrVert = 0 To Me.DC.lVertNum - 1
          t_lData(l_CurrVert, l_CurrHor) = Me.DC.lData(l_CurrVert, 0)
        Next
      Next

      CopyToDataClass(c_lHorNum, c_lVertNum, c_lVertA, c_lhorA, t_lData)

    ElseIf c_lhorA(c_lHorNum - 1) = 90 Then       'use horizontals and add 90 to get the 
      'proper orientation on the hemis

      l_NewHor = c_lHorNum + (c_lHorNum * 3) - 3 ' to add 3 times as many horizontals to complete the sphere
      ' A 0–90 set of N angles grows to 4N - 3, e.g. 0,45,90 becomes 9 angles. Each new angle is
      ' the angle N - 1 slots earlier plus 90, so 135, 180, 225, 270, 315, 360 follow.
      c_lHorNum = l_NewHor
      ReDim Preserve c_lhorA(l_NewHor)
      ReDim t_lData(c_lVertNum, l_NewHor)

      For l_CurrHor = Me.DC.lHorNum To l_NewHor - 1
        c_lhorA(l_CurrHor) = c_lhorA(lCandelaIndex + 1) + 90
        lCandelaIndex = lCandelaIndex + 1
      Next

      For l_CurrHor = 0 To Me.DC.lHorNum - 1
        For l_CurrVert = 0 To Me.DC.lVertNum - 1
          t_lData(l_CurrVert, l_CurrHor) = Me.DC.lData(l_CurrVert, l_CurrHor)
        Next
      Next

      'add data in 90 to 270 degree range...

      For l_CurrHor = Me.DC.lHorNum To l_NewHor - 1
        ' Each new plane copies the stored plane at its folded angle: 90..180 maps to 180 - a,
        ' 180..270 to a - 180 and above 270 to 360 - a, so 135, 225 and 315 all read the 45 plane.
        ' The position comes from DC.C.GetHorizontalIndex, so the folded angle must be found there
        ' exactly.
        For l_CurrVert = 0 To Me.DC.lVertNum - 1

          Dim snglCurrHor As Single = c_lhorA(l_CurrHor)
          Dim l_CurrIndex As Integer = Me.DC.lHorNum - 1 - lCandelaIndex

          If snglCurrHor > 90 AndAlso snglCurrHor <= 180 Then
            snglCurrHor = 90 - (snglCurrHor - 90)
          ElseIf snglCurrHor > 180 AndAlso snglCurrHor <= 270 Then
            snglCurrHor = 180 - (180 - (snglCurrHor - 180))
          ElseIf snglCurrHor > 270 Then
            snglCurrHor = 360 - snglCurrHor
          End If

          l_CurrIndex = Me.DC.C.GetHorizontalIndex(snglCurrHor)
          t_lData(l_CurrVert, l_CurrHor) = Me.DC.lData(l_CurrVert, l_CurrIndex)
        Next
      Next

      'copy to dc
      CopyToDataClass(c_lHorNum, c_lVertNum, c_lVertA, c_lhorA, t_lData)

    ElseIf c_lhorA(c_lHorNum - 1) = 180 Then
      'use horizontals and add 180 to get the proper orientation on the hemis
      l_NewHor = (c_lHorNum * 2) - 1
      ' A 0–180 set of N angles grows to 2N - 1, each new angle being the angle N - 1 slots
      ' earlier plus 180: 0,90,180 gains 270 and 360.
      c_lHorNum = l_NewHor
      ReDim Preserve c_lhorA(l_NewHor)
      ReDim t_lData(c_lVertNum, l_NewHor)

      For l_CurrHor = Me.DC.lHorNum To l_NewHor - 1
        c_lhorA(l_CurrHor) = c_lhorA(lCandelaIndex + 1) + 180
        lCandelaIndex = lCandelaIndex + 1
      Next

      For l_CurrHor = 0 To Me.DC.lHorNum - 1
        For l_CurrVert = 0 To Me.DC.lVertNum - 1
          t_lData(l_CurrVert, l_CurrHor) = Me.DC.lData(l_CurrVert, l_CurrHor)
        Next
      Next

      ' New planes copy stored planes in reverse, starting just below 180, so 180 + a gets the
      ' values of 180 - a: 270 reads 90 and 360 reads 0.
      lCandelaIndex = Me.DC.lHorNum - 2
      For l_CurrHor = Me.DC.lHorNum To l_NewHor - 1
        For l_CurrVert = 0 To Me.DC.lVertNum - 1

          Dim snglCurrHor As Single = c_lhorA(l_CurrHor)
          Dim l_CurrIndex As Integer = lCandelaIndex

          t_lData(l_CurrVert, l_CurrHor) = Me.DC.lData(l_CurrVert, l_CurrIndex)

        Next
        lCandelaIndex = lCandelaIndex - 1
      Next
      'copy to dc
      CopyToDataClass(c_lHorNum, c_lVertNum, c_lVertA, c_lhorA, t_lData)

    ElseIf c_lhorA(c_lHorNum - 1) = 270 Then

    End If

    Average0and180Verticals()
  End Sub
#End Region

#Region "Convert to Type C format"
  ''' <summary>
  ''' Rebuilds the working table from DC.B after recalculating its web. Horizontals are copied in
  ''' order, verticals in reverse order and candelas by position. Values are then rounded to
  ''' integers, the type is set to B and calculations are invalidated. It always returns True;
  ''' failures surface as exceptions.
  ''' </summary>
  Public Function ConvertOriginalToCalcedTypeB() As Boolean
    Dim Success As Boolean = True
    Dim lCurrHor As Integer
    Me.DC.B.CalculatePhotometricWeb()

    Me.DC.lHorNum = Me.DC.B.HorizontalCount
    ReDim Me.DC.lhorA(Me.DC.lHorNum)
    For lCurrHor = 0 To Me.DC.lHorNum - 1
      Me.DC.lhorA(lCurrHor) = Me.DC.B.Horizontals(lCurrHor)
    Next

    Me.DC.lVertNum = Me.DC.B.VerticalCount
    ReDim Me.DC.lVertA(Me.DC.lVertNum - 1)
    ' lCurrB_Vert walks DC.B.Verticals from the end, so lVertA(0) gets the last one.
    Dim l_CurrVert As Integer, lCurrB_Vert As Integer = Me.DC.lVertNum - 1
    For l_CurrVert = 0 To Me.DC.lVertNum - 1
      Me.DC.lVertA(l_CurrVert) = Me.DC.B.Verticals(lCurrB_Vert)
      lCurrB_Vert = lCurrB_Vert - 1
    Next

    ReDim Me.DC.lData(Me.DC.lVertNum - 1, Me.DC.lHorNum - 1)

    For lCurrHor = 0 To Me.DC.lHorNum - 1

      For l_CurrVert = 0 To Me.DC.lVertNum - 1
        Dim lCurrCd As Single = Me.DC.B.Candelas(CInt(l_CurrVert), CInt(lCurrHor))
        Me.DC.lData(l_CurrVert, lCurrHor) = lCurrCd
      Next
    Next

    RoundCdTable()
    Me.DC.PhotometryTypeStr = "B"
    Me.DC.PhotometryType = Enums.FormatTypes.TypeB
    Me.DC.InvalidateCalculations()

    Return Success

  End Function

  ''' <summary>
  ''' Same rebuild from DC.C, except the web is calculated only when DC.C has no horizontals yet and
  ''' the verticals keep their order.
  ''' </summary>
  Public Function ConvertOriginalToCalcedTypeC() As Boolean
    Dim Success As Boolean = True
    Dim lCurrHor As Integer
    If Me.DC.C.HorizontalCount = 0 Then Me.DC.C.CalculatePhotometricWeb()

    Me.DC.lHorNum = Me.DC.C.HorizontalCount
    ReDim Me.DC.lhorA(Me.DC.lHorNum - 1)
    For lCurrHor = 0 To Me.DC.lHorNum - 1
      Me.DC.lhorA(lCurrHor) = Me.DC.C.Horizontals(lCurrHor)
    Next

    Me.DC.lVertNum = Me.DC.C.VerticalCount
    ReDim Me.DC.lVertA(Me.DC.lVertNum - 1)
    Dim l_CurrVert As Integer
    For l_CurrVert = 0 To Me.DC.lVertNum - 1
      Me.DC.lVertA(l_CurrVert) = Me.DC.C.Verticals(l_CurrVert)
    Next

    ReDim Me.DC.lData(Me.DC.lVertNum - 1, Me.DC.lHorNum - 1)

    For lCurrHor = 0 To Me.DC.lHorNum - 1
      For l_CurrVert = 0 To Me.DC.lVertNum - 1
        Dim lCurrCd As Single = Me.DC.C.Candelas(CInt(l_CurrVert), CInt(lCurrHor))
        Me.DC.lData(l_CurrVert, lCurrHor) = lCurrCd
      Next
    Next
    RoundCdTable()
    Me.DC.PhotometryTypeStr = "C"
    Me.DC.PhotometryType = Enums.FormatTypes.TypeC
    Me.DC.InvalidateCalculations()


    Return Success

  End Function

  ''' <summary>
  ''' Sets every cell whose vertical angle is at or below angle to 0, in all planes.
  ''' </summary>
  Public Sub ZeroOutCdAtAndBelowThisVertAngle(ByVal angle As Single)
    Dim lCurrHor As Integer, lCurrVert As Integer

    For lCurrHor = 0 To Me.DC.lHorNum - 1
      For lCurrVert = 0 To Me.DC.lVertNum - 1
        If Me.DC.lVertA(lCurrVert) <= angle Then
          Me.DC.lData(lCurrVert, lCurrHor) = 0
        End If
      Next
    Next

  End Sub

  ''' <summary>
  ''' Sets every cell whose vertical angle is at or above angle to 0, in all planes.
  ''' </summary>
  Public Sub ZeroOutCdAtAndAboveThisVertAngle(ByVal angle As Single)
    Dim lCurrHor As Integer, lCurrVert As Integer

    For lCurrHor = 0 To Me.DC.lHorNum - 1
      For lCurrVert = 0 To Me.DC.lVertNum - 1
        If Me.DC.lVertA(lCurrVert) >= angle Then
          Me.DC.lData(lCurrVert, lCurrHor) = 0
        End If
      Next
    Next

  End Sub

  ''' <summary>
  ''' Zeroes the rows whose vertical angle exactly equals angle; a near value such as 89.99 against
  ''' 90 changes nothing.
  ''' </summary>
  Public Sub ZeroOutCdAtThisVertAngle(ByVal angle As Single)
    Dim lCurrHor As Integer, lCurrVert As Integer

    For lCurrHor = 0 To Me.DC.lHorNum - 1
      For lCurrVert = 0 To Me.DC.lVertNum - 1
        If Me.DC.lVertA(lCurrVert) = angle Then
          Me.DC.lData(lCurrVert, lCurrHor) = 0
        End If
      Next
    Next

  End Sub

  ''' <summary>
  ''' Scales each positive value by mult and rounds with CInt, half to even (2.5 becomes 2). Zero
  ''' and negative values become 0 first, but a negative mult still yields negative results, and a
  ''' product beyond Integer range throws OverflowException.
  ''' </summary>
  Public Sub MultipleCandelaTable(ByVal mult As Single)
    Dim lCurrHor As Integer, lCurrVert As Integer, snglIntensity As Single
    For lCurrHor = 0 To Me.DC.lHorNum - 1
      For lCurrVert = 0 To Me.DC.lVertNum - 1
        snglIntensity = Me.DC.lData(lCurrVert, lCurrHor)
        If snglIntensity <= 0 Then
          Me.DC.lData(lCurrVert, lCurrHor) = 0
        Else : Me.DC.lData(lCurrVert, lCurrHor) = CInt(snglIntensity * mult)
        End If
      Next
    Next

  End Sub
  ''' <summary>
  ''' Rounds every value to the nearest integer with CInt, half to even (12.5 to 12, 13.5 to 14);
  ''' values beyond Integer range throw OverflowException.
  ''' </summary>
  Public Sub RoundCdTable()
    Dim lCurrHor As Integer, lCurrVert As Integer
    For lCurrHor = 0 To Me.DC.lHorNum - 1
      For lCurrVert = 0 To Me.DC.lVertNum - 1
        Me.DC.lData(lCurrVert, lCurrHor) = CInt(Me.DC.lData(lCurrVert, lCurrHor))
      Next
    Next

  End Sub
  ''' <summary>
  ''' Sets one cell found by an exact match on both angles, using the first match of each. It
  ''' returns False and changes nothing when either angle is absent, and it does not call
  ''' InvalidateCalculations.
  ''' </summary>
  Public Function ModifyOriginalCdValue(ByVal vert As Single, ByVal hor As Single, ByVal Cd As Single) As Boolean
    Dim Success As Boolean = False
    Dim horIndex As Integer = -1, vertIndex As Integer = -1, i As Integer

    For i = 0 To Me.DC.lHorNum - 1
      If Me.DC.lhorA(i) = hor Then
        horIndex = i
        Exit For
      End If
    Next

    For i = 0 To Me.DC.lVertNum - 1
      If Me.DC.lVertA(i) = vert Then
        vertIndex = i
        Exit For
      End If
    Next

    If horIndex < 0 Then GoTo EndIt
    If vertIndex < 0 Then GoTo EndIt

    Me.DC.lData(vertIndex, horIndex) = Cd
    Success = True

EndIt:
    Return Success
  End Function

#End Region


End Class
