''' <summary>
''' Loads OWL goniophotometer text into the shared DataClass. The text is first split into the List
''' line array, from disk or from a string, and rows records its last index. ParseText then checks
''' the OWL header, copies keywords found by GetValue and GetValueUnderSection, builds the
''' horizontal and vertical angle arrays from the plane and angle lists, and fills DC.lData from the
''' [DATA] section. The DataClass must come from the constructor before any load, and each load
''' replaces DC.OWL with a new OWLPhotometry holding the gain settings.
''' </summary>
Friend Class clsFileOWL

    Public DC As DataClass
    Dim r, c As Integer
    Dim dp, Verts As Short
    Dim cSlot, Hors As Short
    Dim dps As Short
    Dim cRow As Long
    Dim rows As Long
    Dim FirstCAPoint As Boolean

    ''' <summary>
    ''' Openfile stores lines from index 1 and leaves index 0 empty, while OpenFileFromString stores
    ''' them from index 0. Either way, rows is the last used index.
    ''' </summary>
    Dim List() As String

    ''' <summary>
    ''' Reads the file twice: once to count lines and size List, once to fill it. The count is a
    ''' Short, which caps the file at 32,767 lines.
    ''' </summary>
    Function Openfile(ByVal MyFileName As String, Optional ByVal ParseComplete As Boolean = True, Optional ByVal SearchText As String = "") As String
        Dim myCharCount As Short
        Dim sr As System.IO.StreamReader = System.IO.File.OpenText(MyFileName)
        Do While (sr.Peek >= 0)
            myCharCount += 1
            sr.ReadLine()
        Loop
        ReDim List(myCharCount + 1)

        sr.Close()
        rows = 0
        Dim inFile As System.IO.StreamReader = System.IO.File.OpenText(MyFileName)
        Do While (inFile.Peek >= 0)
            rows += 1

            List(CInt(rows)) = inFile.ReadLine
        Loop
        sr.Close()
        sr = Nothing
        inFile.Close()
        inFile = Nothing
        DC.Filename = MyFileName
        Return ParseText(ParseComplete, SearchText)
    End Function

    ''' <summary>
    ''' Falls back to bare LF when splitting on CR+LF yields a single element, so either line ending
    ''' is read.
    ''' </summary>
    Function OpenFileFromString(ByVal FileText As String, ByVal ParseComplete As Boolean, ByVal SearchText As String, ByVal UseMultFactor As Boolean, ByVal FileName As String) As String ' save this in xml format
        List = Split(FileText, vbCrLf)
        If List.Length = 1 Then
            List = Split(FileText, vbLf)
        End If

        rows = List.Length - 1
        DC.Filename = FileName
        DC.FileFormatType = Enums.FileFormatTypes.OWLPhotometry
        Return ParseText(ParseComplete, SearchText)
    End Function

    ''' <summary>
    ''' Returns an empty string on success or a message when the header is not OWL. The header is
    ''' looked for at index 0 for string input and at index 1 for disk files.
    ''' </summary>
    Private Function ParseText(ByVal ParseComplete As Boolean, ByVal SearchText As String) As String

        Dim tmpSearch As Boolean = (SearchText <> "")
        If Not List(0) Is Nothing AndAlso List(0).ToUpper.StartsWith("OWL") Then

        ElseIf Not List(1) Is Nothing AndAlso List(1).ToUpper.StartsWith("OWL") Then
        Else
            Return ("File is not an OWL GonioPhotometer data file")
        End If


        cSlot = 0 : Verts = 0 : Hors = 0 : dp = 0 : dps = 0

        Dim iOWL As New OWLPhotometry(DC)
        DC.OWL = iOWL
        DC.TiltType = Enums.TiltTypes.None
        DC.IsAbsolutePhotometry = False
        DC.FileDir95Int = 1
        DC.CandelaMult = 1.0F
        DC.KeyWords.MISCFILEKEYWORDS = ""
        DC.UOM = Enums.DistanceTypes.Feet

        DC.PhotometryTypeStr = ("C")
        DC.PhotometryType = Enums.FormatTypes.TypeC
        DC.FileFormatType = Enums.FileFormatTypes.OWLPhotometry

        DC.KeyWords.TEST = Me.GetValue("[IDENTIFICATION]", "TestNo")

        DC.KeyWords.TESTDATE = Me.GetValue("[IDENTIFICATION]", "Date")
        DC.KeyWords.MANUFAC = Me.GetValue("[LUMINAIRE]", "Manufacturer")
        DC.KeyWords.LUMCAT = Me.GetValue("[LUMINAIRE]", "CatNo")
        DC.KeyWords.LUMINAIRE = Me.GetValueUnderSection("[NOTES]", " ")
        DC.KeyWords.BALLAST = Me.GetValue("[LUMINAIRE]", "Ballast")
        DC.KeyWords.LAMPCAT = Me.GetValue("[LAMP]", "CatNo")
        DC.KeyWords.LAMP = Me.GetValue("[LAMP]", "Type")

        DC.KeyWords.LAMPWATTAGE = Me.GetValue("[LAMP]", "Wattage")
        DC.NumOfLamps = CType(Me.GetValue("[LAMP]", "Quantity"), Single)
        ' An absent Watts gives an empty string, which fails the conversion; InputWattage then
        ' keeps its previous value. Quantity and the gains have no such guard.
        Try 'might not be in the file (no big deal)
            DC.InputWattage = CType(Me.GetValue("[STABILIZATION]", "Watts"), Single)
        Catch ex As Exception
            'ignore
        End Try
        iOWL.FineGain = CType(Me.GetValue("[SETTINGS]", "FineGain"), Single)
        iOWL.GainRange = CType(Me.GetValue("[SETTINGS]", "GainRange"), Single)

        DC.IsAbsolutePhotometry = True
        DC.LampRatedLU = 0

        ' A search load stops here with only the keywords filled in.
        If tmpSearch Then
            Return ""


        End If

        Dim oneVert As Boolean = False
        Dim hString As String = Me.GetValueUnderSection("[LIST-OF-PLANES]", ",")
        Dim hArray As String() = hString.Split(CChar(","))
        Dim has180 As Boolean = False


        ' One plane gives 2 columns: the plane and its opposite. A last plane above 270 means a
        ' full circle, so the planes are used as listed plus a closing column. Otherwise each
        ' plane is paired with plane+180 and a closing column is added, so 0,45,90,135 gives 0 to
        ' 315 in steps of 45, then 360.
        If hArray.Length = 1 Then 'eg Type A single vertical
            oneVert = True


            DC.lHorNum = 2

        ElseIf CDbl(hArray(hArray.Length - 1)) > 270 Then 'then has 180

            DC.lHorNum = hArray.Length + 1

            has180 = True

        Else

            DC.lHorNum = hArray.Length * 2 + 1
        End If


        ReDim DC.lhorA(DC.lHorNum)


        Dim i As Integer
        If has180 Then

            For i = 0 To hArray.Length - 1

                DC.lhorA(i) = Single.Parse(hArray(i))
            Next

        Else
            For i = 0 To hArray.Length - 1
                DC.lhorA(i) = Single.Parse(hArray(i))
                DC.lhorA(i + hArray.Length) = Single.Parse(hArray(i)) + 180
            Next
        End If
        For i = 0 To DC.lHorNum - 1
            Debug.WriteLine(DC.lhorA(i))
        Next

        ' The closing column follows from the one before it: 0 gives 180, below 90 gives 90, below
        ' 180 gives 180, below 360 gives 360, so 345 leads to 360.
        If DC.lhorA(DC.lHorNum - 2) = 0 Then
            DC.lhorA(DC.lHorNum - 1) = 180
        ElseIf DC.lhorA(DC.lHorNum - 2) < 90 Then
            DC.lhorA(DC.lHorNum - 1) = 90
        ElseIf DC.lhorA(DC.lHorNum - 2) < 180 Then
            DC.lhorA(DC.lHorNum - 1) = 180
        ElseIf DC.lhorA(DC.lHorNum - 2) < 360 Then
            DC.lhorA(DC.lHorNum - 1) = 360
        End If
        Dim indx As Integer = -1
        Dim vString As String = GetValueUnderSection("[LIST-OF-ANGLES]", ",")
        Dim vArray() As String = vString.Split(CChar(","))



        ' Without full-circle planes the angle list runs through the plane into its opposite half,
        ' so only half plus one entry is kept: 0,10,...,350 gives 19 verticals, 0 to 180.
        If has180 Then
            DC.lVertNum = vArray.Length
            ReDim DC.lVertA(DC.lVertNum)
            For i = 0 To DC.lVertNum - 1
                DC.lVertA(i) = Single.Parse(vArray(i))
            Next
            DC.lVertA(DC.lVertNum - 1) = 180
        Else
            DC.lVertNum = (vArray.Length / 2) + 1
            ReDim DC.lVertA(DC.lVertNum)
            For i = 0 To DC.lVertNum - 1
                DC.lVertA(i) = Single.Parse(vArray(i))
            Next
            DC.lVertA(DC.lVertNum - 1) = 180
        End If
        For i = 0 To DC.lVertNum - 1
            Debug.WriteLine(DC.lVertA(i))
        Next
        ReDim DC.lData(DC.lVertNum, DC.lHorNum)

        Dim rowIndex As Integer = Me.GetSectionIndex("[DATA]") + 1
        Dim PlaneIndex As Integer = -1
        Dim VertIndex As Integer = -1
        Dim VertOriginalValueIndex As Integer = 0

        Try
            ' The loop stops at the last stored line. For files read from disk, the unused extra
            ' slot in List is not read.
            For i = rowIndex To CInt(rows)
                If List(i).Trim = "" Then
                    Continue For
                End If
                ' Each Plane= line starts the next column, the first being 0, and resets the
                ' vertical position.
                If List(i).StartsWith("Plane=") Then

                    PlaneIndex += 1
                    VertIndex = 0
                Else
                    Dim myList As String() = List(i).Split(CChar(","))
                    Dim j, myValue As Single
                    For jj As Integer = 0 To myList.Length - 1
                        j = Single.Parse(myList(jj))
                        If has180 Then
                            Try
                                DC.lData(VertIndex, PlaneIndex) = j
                            Catch

                            End Try
                            ' Plane 0 values also fill the closing column, so 360 repeats 0.
                            If PlaneIndex = 0 Then DC.lData(VertIndex, DC.lHorNum - 1) = j
                            VertIndex += 1
                        Else
                            ' For plane 45 with verticals 0 to 180 in steps of 10, the 19 values
                            ' up to 180 fill its column. The values at 0 and 180 are also copied
                            ' to plane 225, and the 17 values after that go to plane 225 at 170
                            ' down to 10.
                            If VertIndex = 0 Then
                                DC.lData(VertIndex, PlaneIndex) = j
                                VertIndex += 1
                                Dim zeroHor As Single = DC.lhorA(PlaneIndex) + 180
                                ModifyOriginalCdValue(0, zeroHor, j)
                            Else

                                ' modify VertOriginalValue

                                If VertIndex + 1 = DC.lVertNum Then

                                    DC.lData(VertIndex, PlaneIndex) = j
                                    Dim newHor As Single = DC.lhorA(PlaneIndex) + 180
                                    ModifyOriginalCdValue(180, newHor, j)
                                    VertOriginalValueIndex = VertIndex - 1
                                    VertIndex += 1
                                ElseIf VertIndex < DC.lVertNum Then
                                    DC.lData(VertIndex, PlaneIndex) = j
                                    VertIndex += 1

                                Else
                                    ' VertIndex stays at lVertNum here, so each further value
                                    ' lands in the opposite plane, one vertical lower.
                                    Dim newVert As Single = DC.lVertA(VertOriginalValueIndex)
                                    Dim newHor As Single = DC.lhorA(PlaneIndex) + 180
                                    If Not has180 Then ModifyOriginalCdValue(newVert, newHor, j)
                                    VertOriginalValueIndex -= 1
                                End If


                            End If
                        End If
                    Next
                End If

            Next
            ' With a single plane, the second column already holds the opposite half.
            If Not has180 Then
                If Not oneVert Then

                    For v As Integer = 0 To DC.lVertNum - 1
                        DC.lData(v, DC.lHorNum - 1) = DC.lData(v, 0)
                    Next
                End If
            End If
        Catch ex As Exception
            ' Any failure is reported with the zero-based plane index reached.
            Throw New Exception("Cannot parse OWL plane data starting at plane #" & CStr(PlaneIndex) & ".")
        End Try

        PlaneIndex = 0
        Return ""

    End Function

    ''' <summary>
    ''' Stops at the first [LIST-OF line, so keywords must come before the angle lists. Inside the
    ''' section, the first line starting with key returns the text after the key and one separator,
    ''' so "Wattage=150" gives "150". The next [ line, or no match, gives an empty string.
    ''' </summary>
    Private Function GetValue(ByVal section As String, ByVal key As String) As String
        Dim v As String = ""
        Dim IsInSection As Boolean = False
        For i As Integer = 1 To CInt(rows)
            If List(i).StartsWith("[LIST-OF") Then
                Return ""

            ElseIf List(i).StartsWith(section) Then
                IsInSection = True
            ElseIf IsInSection AndAlso List(i).StartsWith(key) Then
                ' parse out value 

                Return List(i).Substring(key.Length + 1, List(i).Length - (key.Length + 1))
            ElseIf IsInSection Then
                If List(i).StartsWith("[") Then
                    Return ""
                End If
            End If
        Next

        Return v
    End Function
    ''' <summary>
    ''' Joins the lines after the header up to the first blank line with seperator, so "0,45" and
    ''' "90,135" give "0,45,90,135". Without a blank line it runs on to the end.
    ''' </summary>
    Private Function GetValueUnderSection(ByVal section As String, ByVal seperator As String) As String
        Dim v As String = ""
        Dim elements As Integer = 0
        Dim IsInSection As Boolean = False
        For i As Integer = 1 To CInt(rows)
            If List(i).StartsWith(section) Then
                IsInSection = True

            ElseIf IsInSection Then
                If List(i).Trim = "" Then
                    Return v
                Else
                    If elements = 0 Then v = List(i) Else v &= seperator & List(i)
                    elements += 1
                End If
            End If
        Next
        Return v

    End Function
    Private Function GetSectionIndex(ByVal section As String) As Integer
        Dim v As String = ""

        For i As Integer = 1 To CInt(rows)
            If List(i).StartsWith(section) Then
                Return i
            End If
        Next

        Return -1
    End Function

    ''' <summary>
    ''' Angles must match stored ones exactly. Callers compute them as the stored values were built,
    ''' as plane+180 or as a value read from lVertA. If either angle is absent, nothing is written
    ''' and False is returned.
    ''' </summary>
    Public Function ModifyOriginalCdValue(ByVal vert As Single, ByVal hor As Single, ByVal Cd As Single) As Boolean
        Dim BeentFound As Boolean = False
        Dim HorIndex As Integer = -1
        Dim VertIndex As Integer = -1

        For i As Integer = 0 To DC.lHorNum - 1
            If DC.lhorA(i) = hor Then
                HorIndex = i
                Exit For
            End If
        Next
        For i As Integer = 0 To DC.lVertNum - 1
            If DC.lVertA(i) = vert Then
                VertIndex = i
                Exit For
            End If
        Next
        If HorIndex >= 0 AndAlso VertIndex >= 0 Then
            DC.lData(VertIndex, HorIndex) = Cd
            BeentFound = True
        End If
        Return BeentFound


    End Function

    Sub New(ByVal Data As DataClass)
        DC = Data

    End Sub

End Class
