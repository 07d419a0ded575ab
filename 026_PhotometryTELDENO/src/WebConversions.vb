''' <summary>
''' Converts photometric candela grids in the shared DataClass between the Type B and Type C angle
''' systems, in either direction. CovertBtoC builds a new C angle grid from the spacing of the B
''' verticals and fills each C point by turning its angles into B angles with GetCCoords_B and
''' reading DC.B.GetCAFromB. CovertCtoB picks a B template with MakeAnglesForB, which leaves it in
''' the sVerticals, sHorizontals and index-count fields, then expands that template to a symmetric
''' grid and fills it block by block from DC.C.GetCAFromC. On success each direction overwrites the
''' target's angles, counts and candelas in place.
''' </summary>
Public Class WebConversions

	''' <summary>
	''' Shared data set; each conversion reads one of its B and C members and overwrites the other,
	''' and CovertCtoB may also flip C and then restore it.
	''' </summary>
	Protected DC As DataClass
	''' <summary>
	''' Selects the template MakeAnglesForB writes; Zeroto180at2Degree has no case body, so choosing
	''' it leaves the template fields as they were.
	''' </summary>
	Public Enum BAngleTypes
		Zeroto90Standard
		Zeroto90SmalllInc
		Zeroto180SmallInc
		Zeroto180at1Degree
		Zeroto180at2Degree
		Zeroto180atHalfDegree
	End Enum

	''' <summary>
	''' Selects the C vertical grid MakeVerticalAnglesForC builds; CovertBtoC picks one from the
	''' uplight flag and the smallest B vertical step.
	''' </summary>
	Public Enum CAngleTypes
		Zeroto90Standard
		Zeroto90atHalfDegree
		Zerpto180Normal
		Zeroto180atHalfDegree
	End Enum
	Public Enum CAngleTypes_Hor
		Standard
		Small
	End Enum

	''' <summary>
	''' Template angles from MakeAnglesForB, stored descending so index 0 holds the largest angle
	''' and the last index holds 0; CovertCtoB mirrors them into the full B grid.
	''' </summary>
	Private sVerticals() As Single
	Private sHorizontals() As Single
	''' <summary>
	''' These hold the highest index of the template arrays, not their length: 36 means 37 angles.
	''' </summary>
	Private intVAngleCount As Integer
	Private intHAngleCount As Integer

	Public Function CovertBtoC() As Boolean
		Dim X As Single
		Dim Y As Single
		Dim HB As Single
		Dim VB As Single
		Dim I As Short
		Dim J As Short
		Dim zMinV_Inc_Bangle As Single
		Dim Hc As Single
		Dim ZMinH_Inc_Cangle As Single
		Dim HCount As Integer

		' A B grid with any step of 0.5 degrees or less gets a half-degree C vertical grid and a
		' 2-degree horizontal step; otherwise C uses the fixed 2.5-degree lists and 5-degree
		' horizontals.
		zMinV_Inc_Bangle = GetMinVertIncrement_TypeB() 'Get the mim inc in VAngles for B
		'Create the C vertical angles based on the B anlges
		If DC.B.HasUplightOnTypeB = True Then
			If zMinV_Inc_Bangle <= 0.5 Then
				MakeVerticalAnglesForC(CAngleTypes.Zeroto180atHalfDegree)
			Else
				MakeVerticalAnglesForC(CAngleTypes.Zerpto180Normal)
			End If
		Else
			If zMinV_Inc_Bangle <= 0.5 Then
				MakeVerticalAnglesForC(CAngleTypes.Zeroto90atHalfDegree)
			Else
				MakeVerticalAnglesForC(CAngleTypes.Zeroto90Standard)
			End If
		End If

		'Creat the horinzontal angles for C
		ZMinH_Inc_Cangle = 5
		HCount = 360
		If zMinV_Inc_Bangle <= 0.5 Then ZMinH_Inc_Cangle = 2
		' HCount stays 360 unless quadrants 2 and 3 are not both set while quadrant 1 is, which
		' gives 180.
		If DC.B.Quadrants(2) And DC.B.Quadrants(3) Then
			HCount = 360
		ElseIf DC.B.Quadrants(1) = True Then 'if only one Quad
			HCount = 180
		End If
		' Example: 360 / 5 + 1 = 73 planes at 0, 5, ..., 360; 360 / 2 + 1 = 181; a 180-degree half
		' at 5 degrees gives 37.
		DC.C.HorizontalCount = (HCount / ZMinH_Inc_Cangle) + 1

		ReDim DC.C.Horizontals(0 To DC.C.HorizontalCount - 1)
		For Hc = 0 To DC.C.HorizontalCount - 1
			DC.C.Horizontals(Hc) = Hc * ZMinH_Inc_Cangle
		Next Hc

		'Convert candelas on the converted coords (VC & HC) the Sharing class function
		'To find what you candela value is on the B angle system

		ReDim DC.C.Candelas(0 To DC.C.VerticalCount - 1, 0 To DC.C.HorizontalCount - 1)
		' Each C point's horizontal angle is folded to within 90 of zero before conversion, and
		' the range it came from sets the signs of the resulting B angles.
		For J = 0 To DC.C.VerticalCount - 1
			For I = 0 To DC.C.HorizontalCount - 1
				X = Math.Abs(DC.C.Horizontals(I))
				Y = Math.Abs(DC.C.Verticals(J))

				If X >= 0 And X <= 90 Then
					GetCCoords_B(Y, X, VB, HB)
					DC.C.Candelas(J, I) = DC.B.GetCAFromB(VB, HB)
				ElseIf X > 90 And X <= 180 Then	'1
					X = 90 - (X - 90)
					GetCCoords_B(Y, X, VB, HB)
					VB = -VB
					DC.C.Candelas(J, I) = DC.B.GetCAFromB(VB, HB)
				ElseIf X > 180 And X <= 270 Then	'2
					X = 180 - X
					GetCCoords_B(Y, X, VB, HB)
					VB = -VB
					HB = -HB
					DC.C.Candelas(J, I) = DC.B.GetCAFromB(VB, HB)
				ElseIf X > 270 Then	'3
					X = 270 - (X - 90)
					GetCCoords_B(Y, X, VB, HB)
					HB = -HB
					DC.C.Candelas(J, I) = DC.B.GetCAFromB(VB, HB)
				End If
			Next I
		Next J
		Return True
	End Function

	''' <summary>
	''' Writes DC.C.VerticalCount and DC.C.Verticals in ascending order; fixed lists set the count
	''' from their length, the half-degree cases from range / 0.5 + 1, e.g. 90 / 0.5 + 1 = 181 and
	''' 180 / 0.5 + 1 = 361.
	''' </summary>
	Private Sub MakeVerticalAnglesForC(ByRef index As CAngleTypes)
		Select Case index
			Case CAngleTypes.Zeroto90Standard
				Dim sVertAngles() As Single = New Single() {0, 1, 2.5, 3, 5, 7.5, 10, 12.5,
					15, 17.5, 20, 22.5, 25, 27.5, 30, 32.5, 35, 37.5, 40, 42.5, 45, 47.5,
					50, 52.5, 55, 57.5, 60, 62.5, 65, 67.5, 70, 72.5, 75, 77.5, 80, 82.5, 85, 87.5, 90}

				DC.C.VerticalCount = sVertAngles.Length
				ReDim DC.C.Verticals(0 To DC.C.VerticalCount)

				For I As Integer = 0 To sVertAngles.Length - 1
					DC.C.Verticals(I) = sVertAngles(I)
				Next I

			Case CAngleTypes.Zerpto180Normal
				Dim sVertAngles() As Single = New Single() {0, 1, 2.5, 5, 7.5, 10, 12.5,
					15, 17.5, 20, 22.5, 25, 27.5, 30, 32.5, 35, 37.5, 40, 42.5, 45, 47.5,
					50, 52.5, 55, 57.5, 60, 62.5, 65, 67.5, 70, 72.5, 75, 77.5, 80, 82.5,
					85, 87.5, 90, 92.5, 95, 97.5, 100, 102.5, 105, 107.5, 110, 112.5, 115,
					117.5, 120, 122.5, 125, 127.5, 130, 132.5, 135, 137.5, 140, 142.5, 145,
					147.5, 150, 152.5, 155, 157.5, 160, 162.5, 165, 167.5, 170, 172.5, 175, 177.5, 180}

				DC.C.VerticalCount = sVertAngles.Length
				ReDim DC.C.Verticals(0 To DC.C.VerticalCount)

				For I As Integer = 0 To sVertAngles.Length - 1
					DC.C.Verticals(I) = sVertAngles(I)
				Next I
			Case CAngleTypes.Zeroto90atHalfDegree

				Dim vInc As Single = 0.5
				DC.C.VerticalCount = 90 / vInc + 1
				ReDim DC.C.Verticals(0 To DC.C.VerticalCount)
				For I As Integer = 0 To DC.C.VerticalCount - 1
					DC.C.Verticals(I) = I * vInc
				Next I
				vInc = vInc

			Case CAngleTypes.Zeroto180atHalfDegree
				Dim vInc As Single = 0.5
				DC.C.VerticalCount = 180 / vInc + 1
				ReDim DC.C.Verticals(0 To DC.C.VerticalCount)
				For I As Integer = 0 To DC.C.VerticalCount - 1
					DC.C.Verticals(I) = I * vInc
				Next I
				vInc = vInc

		End Select
	End Sub

	''' <summary>
	''' Takes the absolute gap between neighbours, so list order does not matter; with fewer than
	''' two verticals the loop never runs and Single.MaxValue comes back, which selects the coarse C
	''' grids.
	''' </summary>
	Private Function GetMinVertIncrement_TypeB() As Single
		GetMinVertIncrement_TypeB = Single.MaxValue
		Dim Inc As Single
		Dim I As Integer
		Dim V1 As Single
		Dim V2 As Single

		For I = 0 To DC.B.VerticalCount - 2
			V1 = DC.B.Verticals(I)
			V2 = DC.B.Verticals(I + 1)

			Inc = DC.B.Verticals(I + 1) - DC.B.Verticals(I)
			If V1 > V2 Then
				Inc = V1 - V2
			Else
				Inc = V2 - V1
			End If
			If Inc < GetMinVertIncrement_TypeB Then
				GetMinVertIncrement_TypeB = Inc
			End If
		Next I
	End Function
	''' <summary>
	''' Converts a C point (vertical Vc, horizontal L, in degrees) to B angles through its direction
	''' vector X = cos Vc, Y = sin Vc cos L, Z = sin Vc sin L; Radian serves as the
	''' degrees-per-radian factor both ways.
	''' </summary>
	Private Sub GetCCoords_B(ByRef Vc As Single, ByRef L As Single, ByRef Vb As Single, ByRef Hb As Single)
		Dim X As Single
		Dim Y As Single
		X = Math.Cos((Vc / Radian))
		Y = Math.Sin((Vc / Radian)) * Math.Cos((L / Radian))

		Dim Z As Single = Math.Sin((Vc / Radian)) * Math.Sin((L / Radian))

		' Vb is 90 minus atan(|X| / Y). Example: Vc = 45, L = 0 gives X = Y = 0.707, so Vb = 90 -
		' 45 = 45 and, with Z = 0, Hb = 0.
		If Y = 0 Then
			Vb = 0
		Else
			Vb = Math.Abs(X) / Y
			Vb = Math.Atan(Vb) * Radian
			Vb = 90 - Vb
		End If

		' Hb is 90 minus atan(sqrt(X² + Y²) / |Z|). Example: Vc = 60, L = 90 gives X = 0.5, Y near
		' 0, Z = 0.866, so Hb = 90 - 30 = 60 and Vb comes out near 0.
		If Z = 0 Then
			Hb = 0
		Else
			Hb = Math.Pow(X ^ 2 + Y ^ 2, 0.5)
			Hb = Math.Abs(Hb / Z)
			Hb = Math.Atan(Hb) * Radian
			Hb = 90 - Hb
		End If

		' Because |X| drops the sign of cos Vc, points past 90 are mirrored here: Vc = 135, L = 0
		' first gives 45, then 180 - 45 = 135.
		If Vc > 90 Then
			Vb = 180 - Vb
		End If

	End Sub

	''' <summary>
	''' Returns False without filling B when C has no downlight and its last vertical is not 180;
	''' otherwise builds and fills the B grid and returns True.
	''' </summary>
	Public Function CovertCtoB() As Boolean

		Dim Success As Boolean = True
		Dim X As Single
		Dim Y As Single
		Dim HC As Single
		Dim VC As Single
		DC.B.UplightWasReversed = False
		' An uplight-only C set ending at 180 is flipped about nadir so it reads as 0..90 data;
		' the flag makes the end of this method flip it back.
		If DC.C.HasDownlight = False Then

			If DC.C.Verticals(DC.C.VerticalCount - 1) = 180 Then
				If Not FlipC_Coords180aboutNadir() Then
					Return False
				End If
				DC.B.UplightWasReversed = True
			Else
				Return False
			End If
		End If

		Dim HV As Single
		Dim I As Integer
		Dim H As Integer
		Dim V As Integer
		Dim ZMinVInc_ForBV As Single
		' An uplight share above 0.01 forces the finer template; otherwise the finest C vertical
		' step, capped at 10 and searched only until a vertical passes 30, decides, with 2.5 or
		' more giving the 2.5-degree template.
		If Not DC.B.UplightWasReversed AndAlso DC.C.LumensUpPercent > 0.01 Then
			MakeAnglesForB(BAngleTypes.Zeroto90SmalllInc)
		Else
			ZMinVInc_ForBV = 10
			For I = 0 To DC.C.VerticalCount - 2
				HV = DC.C.Verticals(I + 1) - DC.C.Verticals(I)
				If HV < ZMinVInc_ForBV Then ZMinVInc_ForBV = HV
				If DC.C.Verticals(I) > 30 Then
					Exit For 'Looked enough to find the our min vert inc for B
				End If
			Next I

			If ZMinVInc_ForBV >= 2.5 Then
				MakeAnglesForB(BAngleTypes.Zeroto90Standard)
			Else
				MakeAnglesForB(BAngleTypes.Zeroto90SmalllInc)
			End If
		End If

		'Reset the figure Class B for the conversion
		DC.B.HorizontalCount = (intHAngleCount * 2) + 1
		DC.B.VerticalCount = (intVAngleCount * 2) + 1


		ReDim DC.B.Horizontals(0 To DC.B.HorizontalCount - 1)
		ReDim DC.B.Verticals(0 To DC.B.VerticalCount - 1)

		'Setup the B class variables
		ReDim DC.B.Candelas(0 To DC.B.VerticalCount - 1, 0 To DC.B.HorizontalCount - 1)

		'Fill the vertical angles based on the Web type
		For V = 0 To intVAngleCount
			' Verticals run 90 down to 0 at index n, then down to -90 at 2n; index n is written
			' twice, both times 0.
			DC.B.Verticals(V) = sVerticals(V)
			DC.B.Verticals(intVAngleCount + V) = -(sVerticals(intVAngleCount - V))
		Next V

		' Horizontals run -90 up to 0 at index n, then up to 90 at 2n, which relies on
		' sHorizontals ending in 0 as the templates do.
		For H = 0 To intHAngleCount
			DC.B.Horizontals(H) = -(sHorizontals(H))
		Next H

		For H = 0 To intHAngleCount
			DC.B.Horizontals(intHAngleCount + H) = sHorizontals(intHAngleCount - H)
		Next H

		' The four blocks cover the grid's corners and share row n and column n; later blocks
		' overwrite those shared cells, so the centre column comes from the blocks over columns
		' n..2n.
		For V = 0 To intVAngleCount
			For I = 0 To intHAngleCount

				X = Math.Abs(DC.B.Horizontals(I))
				Y = Math.Abs(DC.B.Verticals(V))

				''''''''''''Q1'''''''''
				GetCCoordsFromB(X, Y, HC, VC)
				' The angle from GetCCoordsFromB is moved into the C quadrant that holds data:
				' unchanged for 0, plus 180 for 2, 180 - VC for 1, and 360 - VC whenever quadrant
				' 3 is set, so 30 becomes 330.
				If DC.C.Quadrants(3) = False Then
					If DC.C.Quadrants(0) = True Then
						VC = VC
					ElseIf DC.C.Quadrants(2) = True Then
						VC = VC + 180
					ElseIf DC.C.Quadrants(1) = True Then
						VC = (90 - VC) + 90
					End If
				Else
					VC = (90 - VC) + 270
				End If
				DC.B.Candelas(V, I) = DC.C.GetCAFromC(HC, VC)
			Next I
		Next V

		''''''''''''''''Q2'''''''''
		For V = intVAngleCount To intVAngleCount * 2
			For I = 0 To intHAngleCount

				X = Math.Abs(DC.B.Horizontals(I))
				Y = Math.Abs(DC.B.Verticals(V))
				Call GetCCoordsFromB(X, Y, HC, VC)
				' Lower rows, left columns: quadrant 2 data adds 180; otherwise 180 - VC for
				' quadrant 1 or 360 - VC for quadrant 3, else the angle is kept.
				If DC.C.Quadrants(2) = False Then
					If DC.C.Quadrants(1) = True Then
						VC = 90 - VC + 90
					ElseIf DC.C.Quadrants(3) = True Then
						VC = (90 - VC) + 270
					End If
				Else
					VC = VC + 180
				End If
				DC.B.Candelas(V, I) = DC.C.GetCAFromC(HC, VC)
			Next I
		Next V
		'Get most of our C values from Q3
		For V = 0 To intVAngleCount 'Look through verticles only once for C (for now Q2 also included)
			For I = intHAngleCount To (intHAngleCount * 2)

				X = Math.Abs(DC.B.Horizontals(I))
				Y = Math.Abs(DC.B.Verticals(V))

				Call GetCCoordsFromB(X, Y, HC, VC)

				' Upper rows, right columns: the angle is kept unless quadrant 0 is empty and
				' quadrant 1 is set, then it becomes 180 - VC.
				If DC.C.Quadrants(0) = False Then
					If DC.C.Quadrants(1) = True Then
						VC = 90 - VC + 90
					End If
				End If
				DC.B.Candelas(V, I) = DC.C.GetCAFromC(HC, VC)
			Next I
		Next V

		'' ''''''''''''''Q4''''''''''
		For V = intVAngleCount + 1 To intVAngleCount * 2
			For I = intHAngleCount To intHAngleCount * 2
				X = Math.Abs(DC.B.Horizontals(I))
				Y = Math.Abs(DC.B.Verticals(V))

				Call GetCCoordsFromB(X, Y, HC, VC)
				' Starting at n + 1 leaves the centre row as set above; quadrant 1 data maps to
				' 180 - VC, otherwise the angle is kept.
				If DC.C.Quadrants(1) = False Then
					If DC.C.Quadrants(0) = True Then
						VC = VC
					End If
				Else
					VC = 90 - VC + 90
				End If
				DC.B.Candelas(V, I) = DC.C.GetCAFromC(HC, VC)
			Next I
		Next V

		'flip about 180 to match Q1
		Dim TmpCA(,) As Single

		' Mirrors every row left to right through a copy, so the candela at -H moves to +H; with
		' 73 columns, column 0 receives column 72.
		ReDim TmpCA(0 To DC.B.VerticalCount, 0 To DC.B.HorizontalCount)
		For V = 0 To DC.B.VerticalCount - 1
			For I = 0 To DC.B.HorizontalCount - 1
				TmpCA(V, I) = DC.B.Candelas(V, DC.B.HorizontalCount - 1 - I)
			Next I
		Next V
		For V = 0 To DC.B.VerticalCount - 1
			For I = 0 To DC.B.HorizontalCount - 1
				DC.B.Candelas(V, I) = TmpCA(V, I)
			Next I
		Next V
		'Now maybe we can swtichem if the reverse coords are not straight off
		If DC.B.UplightWasReversed Then
			' Flipping twice restores C's original angles and candelas, so C ends as it began
			' while B keeps values read from the flipped view.
			FlipC_Coords180aboutNadir()
		End If
		Return Success
	End Function

	''' <summary>
	''' Every filled case stores angles descending from index 0, and the two 0–90 cases copy
	''' verticals into horizontals; the 180-degree cases give differing ranges, e.g. at 1 degree 181
	''' verticals from 180 to 0 and 91 horizontals from 90 to 0.
	''' </summary>
	Private Sub MakeAnglesForB(ByRef index As BAngleTypes)


		Dim I As Integer
		Dim H As Integer

		Select Case index
			Case BAngleTypes.Zeroto90SmalllInc

				intVAngleCount = 42
				intHAngleCount = intVAngleCount
				ReDim sVerticals(0 To intVAngleCount)
				ReDim sHorizontals(0 To intHAngleCount)
				sVerticals(42) = 0
				sVerticals(41) = 1
				sVerticals(40) = 2
				sVerticals(39) = 2.5
				sVerticals(38) = 3.5
				sVerticals(37) = 4
				sVerticals(36) = 5
				sVerticals(35) = 7.5
				sVerticals(34) = 10
				sVerticals(33) = 12.5
				sVerticals(32) = 15
				sVerticals(31) = 16
				sVerticals(30) = 17.5
				sVerticals(29) = 19.5
				sVerticals(28) = 20
				sVerticals(27) = 22.5
				sVerticals(26) = 25
				sVerticals(25) = 27.5
				sVerticals(24) = 30
				sVerticals(23) = 32.5
				sVerticals(22) = 35
				sVerticals(21) = 37.5
				sVerticals(20) = 40
				sVerticals(19) = 42.5
				sVerticals(18) = 45
				sVerticals(17) = 47.5
				sVerticals(16) = 50
				sVerticals(15) = 52.5
				sVerticals(14) = 55
				sVerticals(13) = 57.5
				sVerticals(12) = 60
				sVerticals(11) = 62.5
				sVerticals(10) = 65
				sVerticals(9) = 67.5
				sVerticals(8) = 70
				sVerticals(7) = 72.5
				sVerticals(6) = 75
				sVerticals(5) = 77.5
				sVerticals(4) = 80
				sVerticals(3) = 82.5
				sVerticals(2) = 85
				sVerticals(1) = 87.5
				sVerticals(0) = 90

				For H = 0 To intHAngleCount
					sHorizontals(H) = sVerticals(H)
				Next H
			Case BAngleTypes.Zeroto90Standard
				intVAngleCount = 36
				intHAngleCount = intVAngleCount
				ReDim sVerticals(0 To intVAngleCount)
				ReDim sHorizontals(0 To intHAngleCount)
				sVerticals(36) = 0
				sVerticals(35) = 2.5
				sVerticals(34) = 5
				sVerticals(33) = 7.5
				sVerticals(32) = 10
				sVerticals(31) = 12.5
				sVerticals(30) = 15
				sVerticals(29) = 17.5
				sVerticals(28) = 20
				sVerticals(27) = 22.5
				sVerticals(26) = 25
				sVerticals(25) = 27.5
				sVerticals(24) = 30
				sVerticals(23) = 32.5
				sVerticals(22) = 35
				sVerticals(21) = 37.5
				sVerticals(20) = 40
				sVerticals(19) = 42.5
				sVerticals(18) = 45
				sVerticals(17) = 47.5
				sVerticals(16) = 50
				sVerticals(15) = 52.5
				sVerticals(14) = 55
				sVerticals(13) = 57.5
				sVerticals(12) = 60
				sVerticals(11) = 62.5
				sVerticals(10) = 65
				sVerticals(9) = 67.5
				sVerticals(8) = 70
				sVerticals(7) = 72.5
				sVerticals(6) = 75
				sVerticals(5) = 77.5
				sVerticals(4) = 80
				sVerticals(3) = 82.5
				sVerticals(2) = 85
				sVerticals(1) = 87.5
				sVerticals(0) = 90

				For H = 0 To intHAngleCount
					sHorizontals(H) = sVerticals(H)
				Next H
			Case BAngleTypes.Zeroto180SmallInc
				intVAngleCount = 80
				ReDim sVerticals(0 To intVAngleCount)
				sVerticals(80) = 0
				sVerticals(79) = 2.5
				sVerticals(78) = 5
				sVerticals(77) = 7.5
				sVerticals(76) = 10
				sVerticals(75) = 12.5
				sVerticals(74) = 15
				sVerticals(73) = 16
				sVerticals(72) = 17.5
				sVerticals(71) = 19.5
				sVerticals(70) = 20
				sVerticals(69) = 22.5
				sVerticals(68) = 25
				sVerticals(67) = 27.5
				sVerticals(66) = 30
				sVerticals(65) = 32.5
				sVerticals(64) = 35
				sVerticals(63) = 37.5
				sVerticals(62) = 40
				sVerticals(61) = 42.5
				sVerticals(60) = 45
				sVerticals(59) = 47.5
				sVerticals(58) = 50
				sVerticals(57) = 52.5
				sVerticals(56) = 55
				sVerticals(55) = 57.5
				sVerticals(54) = 60
				sVerticals(53) = 62.5
				sVerticals(52) = 65
				sVerticals(51) = 67.5
				sVerticals(50) = 70
				sVerticals(49) = 72.5
				sVerticals(48) = 75
				sVerticals(47) = 77.5
				sVerticals(46) = 80
				sVerticals(45) = 81
				sVerticals(44) = 82
				sVerticals(43) = 83
				sVerticals(42) = 84
				sVerticals(41) = 84.5
				sVerticals(40) = 85
				sVerticals(39) = 85.5
				sVerticals(38) = 86
				sVerticals(37) = 86.5
				sVerticals(36) = 87
				sVerticals(35) = 87.5
				sVerticals(35) = 88
				sVerticals(34) = 88.5
				sVerticals(33) = 89
				sVerticals(32) = 89.5
				sVerticals(31) = 90
				sVerticals(30) = 90.5
				sVerticals(29) = 91
				sVerticals(28) = 91.5
				sVerticals(27) = 92
				sVerticals(26) = 92.5
				sVerticals(25) = 93
				sVerticals(24) = 93.5
				sVerticals(23) = 94
				sVerticals(22) = 94.5
				sVerticals(21) = 95
				sVerticals(20) = 95.5
				sVerticals(19) = 96
				sVerticals(18) = 97
				sVerticals(17) = 98
				sVerticals(16) = 99
				sVerticals(15) = 101
				sVerticals(14) = 103
				sVerticals(13) = 105
				sVerticals(12) = 107
				sVerticals(11) = 109.5
				sVerticals(10) = 112.5
				sVerticals(9) = 119
				sVerticals(8) = 123
				sVerticals(7) = 127.5
				sVerticals(6) = 132.5
				sVerticals(5) = 137.5
				sVerticals(4) = 145
				sVerticals(3) = 155
				sVerticals(2) = 165
				sVerticals(1) = 175
				sVerticals(0) = 180

				H = 0
				intHAngleCount = 49
				ReDim sHorizontals(0 To intHAngleCount)
				' Horizontals take the tail of the verticals from index 31, which holds 90, giving
				' 50 angles down to 0.
				For I = 31 To 80
					sHorizontals(H) = sVerticals(I)
					H = H + 1
				Next I
			Case BAngleTypes.Zeroto180at1Degree
				Dim Inc As Integer = 1
				intVAngleCount = 180 / Inc
				ReDim sVerticals(0 To intVAngleCount)
				For I = 0 To intVAngleCount
					sVerticals(I) = 180 - (I * Inc)
				Next I
				intHAngleCount = intVAngleCount / 2
				ReDim sHorizontals(0 To intHAngleCount)
				For I = 0 To intHAngleCount
					sHorizontals(I) = 90 - (I * Inc)
				Next I
			Case BAngleTypes.Zeroto180atHalfDegree
				Dim Inc As Single = 0.5
				intVAngleCount = 180 / Inc
				ReDim sVerticals(0 To intVAngleCount)

				For I = 0 To intVAngleCount
					sVerticals(I) = 180 - (I * Inc)
				Next

				intHAngleCount = intVAngleCount / 2
				ReDim sHorizontals(0 To intHAngleCount)
				For I = 0 To intHAngleCount
					sHorizontals(I) = 90 - (I * Inc)
				Next

			Case BAngleTypes.Zeroto180at2Degree
		End Select

	End Sub

	''' <summary>
	''' Reverses C's vertical order and maps each angle v to 180 - v, reversing candela rows to
	''' match, so verticals 90..180 become 0..90; horizontals are not changed, and a second call
	''' gives back the original data.
	''' </summary>
	Public Function FlipC_Coords180aboutNadir() As Boolean

		Dim H As Integer
		Dim V As Integer

		Dim zMab_CA(1, 1) As Single 'Set it up as at least a 2x2 array
		Dim zHAngs(1) As Single
		Dim zVAngs(1) As Single
		Dim XVertCount As Short = DC.C.HorizontalCount
		ReDim zHAngs(0 To (XVertCount - 1))
		For H = 0 To (XVertCount - 1)
			zHAngs(H) = DC.C.Horizontals(H)
		Next

		Dim TempVertCount As Short = DC.C.VerticalCount
		ReDim zVAngs(0 To (TempVertCount - 1))

		For V = 0 To (TempVertCount - 1)
			' Example with verticals 90, 135, 180: new entry 0 is 180 - 180 = 0, then 45, then 90.
			zVAngs(V) = 180 - DC.C.Verticals(DC.C.VerticalCount - 1 - V)
		Next
		ReDim zMab_CA(0 To (TempVertCount - 1), 0 To (XVertCount - 1))

		For H = 0 To (XVertCount - 1)
			For V = 0 To (TempVertCount - 1)
				' Row V takes the old row counted from the end, so each candela stays with the
				' angle it was measured at.
				zMab_CA(V, H) = DC.C.Candelas(TempVertCount - V - 1, H)
			Next
		Next

		For V = 0 To (TempVertCount - 1)
			DC.C.Verticals(V) = zVAngs(V)
		Next

		For H = 0 To (XVertCount - 1)
			For V = 0 To (TempVertCount - 1)
				DC.C.Candelas(V, H) = zMab_CA(V, H)
			Next V
		Next H
		Return True
	End Function

	''' <summary>
	''' Conversions act on the given DataClass in place, so it must already hold the source grid
	''' before either conversion is called.
	''' </summary>
	Public Sub New(ByVal Data As DataClass)

		DC = Data
	End Sub

End Class
