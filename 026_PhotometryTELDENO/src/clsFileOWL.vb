''' <summary>
''' Loads OWL goniophotometer text into the line array List and parses it into the shared DataClass:
''' header keywords from [SECTION] key=value lines, the horizontal and vertical angle lists, and the
''' candela grid lData from the [DATA] section. Openfile fills List from index 1 after a counting
''' pass, while OpenFileFromString splits text from index 0. Both set rows to the last used index
''' and then call ParseText. The lookup helpers scan List from index 1 to rows, so rows must be set
''' before ParseText runs.
''' </summary>
Class clsFileOWL
   Public DC As DataClass
   Private r As Integer
   Private c As Integer
   Private dp As Short
   Private Verts As Short
   Private cSlot As Short
   Private Hors As Short
   Private dps As Short
   ''' <summary>
   ''' Last index of List that holds a line; every scan loop runs up to it.
   ''' </summary>
   Private cRow As Long
   Private rows As Long
   Private FirstCAPoint As Boolean
   Private List() As String

   Public Function Openfile(ByVal MyFileName As String, Optional ByVal ParseComplete As Boolean = True, Optional SearchText As String = "") As String
      Dim myErrorMSG As String
      ' i counts the lines read in the first pass.
      Dim i As Integer
      Using myReader As IO.StreamReader = IO.File.OpenText(MyFileName)
         Do While myReader.Peek >= 0
            i += 1
            myReader.ReadLine()
         Loop
      End Using
      ' Sizes List so lines i can be stored at 1..i, leaving List(0) as Nothing and one spare slot
      ' at the end.
      ReDim List(i + 1)

      Using myReader2 As IO.StreamReader = IO.File.OpenText(MyFileName)
         rows = 0
         Do While myReader2.Peek >= 0
            rows += 1
            List(rows) = myReader2.ReadLine()
         Loop
      End Using

      DC.Filename = MyFileName
      myErrorMSG = ParseText(ParseComplete, SearchText)
      Return myErrorMSG
   End Function

   Public Function OpenFileFromString(ByVal FileText As String, ParseComplete As Boolean, SearchText As String, UseMultFactor As Boolean, ByVal FileName As String) As String

      List = Split(FileText, vbCrLf)
      ' Text with only LF line ends comes back from the CRLF split as a single piece, so it is
      ' split again on LF.
      If List.Length = 1 Then List = Split(FileText, vbLf)
      ' Lines sit at 0..rows here, but the lookup helpers start at 1, so they skip the first line.
      rows = List.Length - 1
      DC.Filename = FileName
      DC.FileFormatType = Enums.FileFormatTypes.OWLPhotometry

      Return ParseText(ParseComplete, SearchText)
   End Function

   Private Function ParseText(ByVal ParseComplete As Boolean, ByVal SearchText As String) As String
      Dim bItemOnly As Boolean = (SearchText <> "")
      ' The OWL header may be at index 0 (string input) or index 1 (file input), so either
      ' position is accepted.
      If (List(0) Is Nothing OrElse Not List(0).ToUpper.StartsWith("OWL")) AndAlso (List(1) Is Nothing OrElse Not List(1).ToUpper.StartsWith("OWL")) Then
         Return "File is not an OWL GonioPhotometer data file"
      End If
      cSlot = 0
      Verts = 0
      Hors = 0
      dp = 0
      dps = 0
      Dim owl As New OWLPhotometry(DC)
      DC.OWL = owl
      DC.TiltType = Enums.TiltTypes.None
      DC.IsAbsolutePhotometry = False
      DC.FileDir95Int = 1
      DC.CandelaMult = 1
      DC.KeyWords.MISCFILEKEYWORDS = ""
      DC.UOM = Enums.DistanceTypes.Feet
      DC.PhotometryTypeStr = "C"
      DC.PhotometryType = Enums.FormatTypes.TypeC
      DC.FileFormatType = Enums.FileFormatTypes.OWLPhotometry
      DC.KeyWords.TEST = GetValue("[IDENTIFICATION]", "TestNo")
      DC.KeyWords.TESTDATE = GetValue("[IDENTIFICATION]", "Date")
      DC.KeyWords.MANUFAC = GetValue("[LUMINAIRE]", "Manufacturer")
      DC.KeyWords.LUMCAT = GetValue("[LUMINAIRE]", "CatNo")
      DC.KeyWords.LUMINAIRE = GetValueUnderSection("[NOTES]", " ")
      DC.KeyWords.BALLAST = GetValue("[LUMINAIRE]", "Ballast")
      DC.KeyWords.LAMPCAT = GetValue("[LAMP]", "CatNo")
      DC.KeyWords.LAMP = GetValue("[LAMP]", "Type")
      DC.KeyWords.LAMPWATTAGE = GetValue("[LAMP]", "Wattage")
      DC.NumOfLamps = CSng(GetValue("[LAMP]", "Quantity"))
      ' A missing Watts value gives an empty string, which CSng rejects; the Catch then leaves
      ' InputWattage as it was.
      Try
         DC.InputWattage = CSng(GetValue("[STABILIZATION]", "Watts"))
      Catch ex As Exception
         'may not have input wattage as OWL doesn't seem to require it in their setup program
      End Try
      owl.FineGain = CSng(GetValue("[SETTINGS]", "FineGain"))
      owl.GainRange = CSng(GetValue("[SETTINGS]", "GainRange"))
      DC.IsAbsolutePhotometry = True
      DC.LampRatedLU = 0
      ' With SearchText given, only the header keywords are read and the angle and data sections
      ' are skipped.
      If bItemOnly Then Return ""
      'need to figure out horizontal angles
      Dim lis() As String
      Dim i As Integer
      Dim bHorUsesFractionValues As Boolean = False
      ' Lines under [LIST-OF-PLANES], up to a blank line, are joined with commas and split into
      ' plane angles.
      lis = (GetValueUnderSection("[LIST-OF-PLANES]", ",")).Split(","c)
      Dim bHasOnly90Range As Boolean = False
      ' There are three layouts. One plane gives that plane plus a closing angle. A last plane
      ' above 270 means the list covers the full circle, so one closing column is added. Otherwise
      ' each plane also gets a mirrored plane at +180, plus one closing column, so planes 0,90
      ' give lHorNum 5.
      If lis.Length = 1 Then
         bHorUsesFractionValues = True
         DC.lHorNum = 2
      ElseIf CDbl(lis(lis.Length - 1)) > 270 Then
         DC.lHorNum = lis.Length + 1
         bHasOnly90Range = True
      Else
         DC.lHorNum = (lis.Length * 2) + 1
      End If
      ReDim DC.lhorA(DC.lHorNum)
      If bHasOnly90Range Then
         For i = 0 To lis.Length - 1
            DC.lhorA(i) = Single.Parse(lis(i))
         Next
      Else
         For i = 0 To lis.Length - 1
            DC.lhorA(i) = Single.Parse(lis(i))
            Dim newIndex As Integer = i + lis.Length
            Dim nVal As Single = Single.Parse(lis(i)) + 180
            DC.lhorA(newIndex) = nVal
         Next
      End If
      For i = 0 To DC.lHorNum - 1
      Next
      Dim LastValBeforeAdjust As Single = DC.lhorA(DC.lHorNum - 2)
      ' Picks the closing angle from the one before it. With planes 0,90 that angle is 270, giving
      ' 360, so the columns are 0,90,180,270,360; a single plane 0 gives 0,180.
      If LastValBeforeAdjust = 0 Then DC.lhorA(DC.lHorNum - 1) = 180 Else If LastValBeforeAdjust < 90 Then DC.lhorA(DC.lHorNum - 1) = 90 Else If LastValBeforeAdjust < 180 Then DC.lhorA(DC.lHorNum - 1) = 180 Else If LastValBeforeAdjust < 360 Then DC.lhorA(DC.lHorNum - 1) = 360

      lis = (GetValueUnderSection("[LIST-OF-ANGLES]", ",")).Split(","c)
      If bHasOnly90Range Then
         DC.lVertNum = lis.Length
         ReDim DC.lVertA(DC.lVertNum)
         For i = 0 To DC.lVertNum - 1
            DC.lVertA(i) = Single.Parse(lis(i))
         Next
         ' The last vertical slot is forced to 180, whatever the list held there.
         DC.lVertA(DC.lVertNum - 1) = 180

      Else
         ' Only the first half of the angle list, plus one, is kept, because the rest of each data
         ' row goes into the mirrored plane. For example, 36 angles give 19 verticals, the last
         ' forced to 180. The / is floating division rounded by CInt.
         DC.lVertNum = (lis.Length / 2) + 1
         ReDim DC.lVertA(DC.lVertNum)
         For i = 0 To DC.lVertNum - 1
            DC.lVertA(i) = Single.Parse(lis(i))
         Next
         DC.lVertA(DC.lVertNum - 1) = 180

      End If
      For i = 0 To DC.lVertNum - 1
      Next
      ' lData is indexed (vertical, horizontal).
      ReDim DC.lData(DC.lVertNum, DC.lHorNum)

      ' A missing [DATA] header makes GetSectionIndex return -1, so reading starts at index 0.
      Dim index As Integer = GetSectionIndex("[DATA]") + 1
      Dim CurHor As Integer = -1
      Dim CurVert As Integer = -1
      Dim Sindex As Integer = 0
      Try
         ' The loop stops at the last stored line. For files read from disk, the unused extra
         ' slot in List is not read.
         For i = index To CInt(rows)
            If List(i).Trim() <> "" Then
               ' Each Plane= line opens the next column and restarts at the first vertical.
               ' Numbers before any Plane= line use column -1, fail, and raise the error below.
               If List(i).StartsWith("Plane=") Then
                  CurHor += 1
                  CurVert = 0
               Else
                  lis = List(i).Split(","c)
                  For j As Integer = 0 To lis.Length - 1
                     Dim f As Single = Single.Parse(lis(j))
                     ' Full-circle layout: values fill the column from the top down, and plane 0
                     ' is also copied into the closing column.
                     If bHasOnly90Range Then
                        Try
                           DC.lData(CurVert, CurHor) = f
                        Catch ex As Exception
                        End Try
                        If CurHor = 0 Then
                           DC.lData(CurVert, DC.lHorNum - 1) = f
                        End If
                        CurVert += 1
                     Else
                        ' Mirrored layout, with planes 0,90, verticals 0,90,180 and a plane-0 row
                        ' a,b,c,d. Value a fills (0°, plane 0) and (0°, 180). Value b fills (90°,
                        ' 0). Value c fills (180°, 0) and (180°, 180). Value d, past the end,
                        ' fills (90°, 180).
                        If CurVert = 0 Then
                           'DO FIRST VERTICAL ANGLE
                           DC.lData(CurVert, CurHor) = f
                           CurVert += 1

                           Dim m2 As Single = DC.lhorA(CurHor) + 180
                           ModifyOriginalCdValue(0, m2, f)
                        ElseIf CurVert + 1 = DC.lVertNum Then

                           DC.lData(CurVert, CurHor) = f

                           Dim m2 As Single = DC.lhorA(CurHor) + 180

                           ModifyOriginalCdValue(180, m2, f)
                           Sindex = CurVert - 1
                           CurVert += 1
                        Else
                           If CurVert < DC.lVertNum Then
                              DC.lData(CurVert, CurHor) = f
                              CurVert += 1
                           Else
                              ' Values past the 180 slot walk back down the verticals through
                              ' Sindex, into the plane 180 degrees away.
                              Dim m1 As Single = DC.lVertA(Sindex)
                              Dim m2 As Single = DC.lhorA(CurHor) + 180
                              If Not bHasOnly90Range Then ModifyOriginalCdValue(m1, m2, f)
                              Sindex -= 1
                           End If
                        End If
                     End If
                  Next
               End If
            End If
         Next
         ' The closing column repeats column 0, except in the single-plane layout, where column 1
         ' holds the mirrored 180 plane.
         If Not bHasOnly90Range Then
            If Not bHorUsesFractionValues Then
               For v As Integer = 0 To DC.lVertNum - 1
                  DC.lData(v, DC.lHorNum - 1) = DC.lData(v, 0)
               Next
            End If
         End If
      Catch e As Exception
         ' Any parse or index failure is reported with the plane counter; -1 means no Plane= line
         ' had been read yet.
         Throw New Exception("Cannot parse OWL plane data starting at plane #" & CurHor & ".")
      End Try
      CurHor = 0

      Return ""
   End Function

   ''' <summary>
   ''' Finds the first line after the section header that starts with key, and returns the rest
   ''' after the key and one separator character, so TestNo=1234 gives 1234. Returns empty if the
   ''' section or key is absent, if the next [ header comes first, or if any [LIST-OF line appears
   ''' before a match. Matching is by prefix, so a key also matches longer names that start with it.
   ''' </summary>
   Private Function GetValue(ByVal section As String, ByVal key As String) As String

      Dim ret As String = ""
      Dim bSectionFound As Boolean = False
      For i As Integer = 1 To CInt(rows)
         If List(i).StartsWith("[LIST-OF") Then
            'we must have missed the start of the file. This is Rev 5.09b of output where the start is missing
            Return ""
         End If
         If List(i).StartsWith(section) Then
            bSectionFound = True
         Else
            If bSectionFound Then
               If List(i).StartsWith(key) Then
                  Return List(i).Substring(key.Length + 1, List(i).Length - (key.Length + 1))
               ElseIf List(i).StartsWith("[") Then 'starting next section 
                  Return ""
               End If
            End If
         End If
      Next i
      Return ret
   End Function

   ''' <summary>
   ''' Joins every line after the section header, using seperator, until the first blank line or the
   ''' end of List. Headers do not stop it, so a section without a trailing blank line runs on into
   ''' the next.
   ''' </summary>
   Private Function GetValueUnderSection(ByVal section As String, seperator As String) As String

      Dim ret As String = ""
      Dim c As Integer = 0
      Dim bSectionFound As Boolean = False
      For i As Integer = 1 To CInt(rows)

         If List(i).StartsWith(section) Then
            bSectionFound = True
         ElseIf bSectionFound Then
            If List(i).Trim = "" Then
               Return ret
            End If
            If c = 0 Then
               ret = List(i)
            Else
               ret &= seperator & List(i)
            End If
            c += 1
         End If
      Next i
      Return ret
   End Function
   ''' <summary>
   ''' Returns the index of the first line starting with section, or -1 if there is none.
   ''' </summary>
   Private Function GetSectionIndex(ByVal section As String) As Integer
      For i As Integer = 1 To CInt(rows)
         If List(i).StartsWith(section) Then
            Return i
         End If
      Next i
      Return -1
   End Function
   ''' <summary>
   ''' Writes Cd at the row and column whose angles equal vert and hor exactly, taking the first
   ''' match when an angle repeats. If either angle is not in the lists, nothing changes and False
   ''' is returned. In the mirrored layout, a plane above 180 gives hor above 360, which has no
   ''' column.
   ''' </summary>
   Public Function ModifyOriginalCdValue(ByVal vert As Single, ByVal hor As Single, ByVal Cd As Single) As Boolean
      Dim bValueModified As Boolean = False
      'determine index of horizontal
      Dim h As Integer = -1
      Dim v As Integer = -1
      For i As Integer = 0 To DC.lHorNum - 1
         If DC.lhorA(i) = hor Then
            h = i
            Exit For
         End If
      Next
      For i As Integer = 0 To DC.lVertNum - 1
         If DC.lVertA(i) = vert Then
            v = i
            Exit For
         End If
      Next
      If h >= 0 Then
         If v >= 0 Then
            DC.lData(v, h) = Cd
            bValueModified = True
         End If
      End If

      Return bValueModified

   End Function

   ''' <summary>
   ''' DC must be given here, because both open methods write into it before parsing.
   ''' </summary>
   Public Sub New(ByVal Data As DataClass)
      DC = Data

   End Sub
End Class
