' Sorts ListView rows by one column and marks the sorted column's header. The constructor fixes
' the column, decides once whether every row's text in it is numeric, and captures the list's
' Sorting value. Compare then uses those three values for every pair, so a new comparer is needed
' when the column, the rows or the direction change. Text columns get a natural comparison in
' which embedded digit runs are compared as numbers. The two SetSortIcons methods mark the header
' either by appending an arrow to the column text or by setting native header sort flags through
' SendMessage.
Imports System.Runtime.InteropServices
Friend Class ListViewItemComparer
    Implements System.Collections.IComparer
    ''' <summary>
    ''' Index into SubItems, where 0 is the item's own text.
    ''' </summary>
    Dim col As Integer

    ''' <summary>
    ''' Starts as String and becomes Number in the constructor only when the scan finds no
    ''' non-numeric cell.
    ''' </summary>
    Dim ColumnType As ColumnTypes = ColumnTypes.String
    ''' <summary>
    ''' Any Sorting value other than Ascending, including None, maps to Desc.
    ''' </summary>
    Dim thisSortOrder As SortType = SortType.Asc

    Private Enum ColumnTypes
        [String]
        Number
    End Enum

    Private Enum SortType
        Asc
        Desc
    End Enum

#Region "Set the sort graphic in a column header"


    ''' <summary>
    ''' Uses sequential layout so it marshals as the Win32 header item structure. This code fills
    ''' only mask and fmt.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure HDITEM
        Public mask As Int32
        Public cxy As Int32
        <MarshalAs(UnmanagedType.LPTStr)>
        Public pszText As String
        Public hbm As IntPtr
        Public cchTextMax As Int32
        Public fmt As Int32
        Public lParam As Int32
        Public iImage As Int32
        Public iOrder As Int32
    End Structure

    ''' <summary>
    ''' HDI_FORMAT as the mask makes HDM_GETITEM and HDM_SETITEM touch only fmt, leaving text, width
    ''' and image as they are.
    ''' </summary>
    Private Const HDI_FORMAT As Integer = &H4
    Private Const HDF_LEFT As Integer = &H0
    Private Const HDF_STRING As Integer = &H4000
    Private Const HDF_SORTUP As Integer = &H400
    Private Const HDF_SORTDOWN As Integer = &H200

    Private Const LVM_GETHEADER As Integer = &H101F
    ''' <summary>
    ''' Sent with LVM_GETHEADER, this returns the handle of the list view's column header control,
    ''' which then receives the HDM messages.
    ''' </summary>
    <DllImport("USER32.DLL", EntryPoint:="SendMessage")>
    Public Shared Function GetHeaderHnd(
            ByVal hWnd As IntPtr, ByVal Msg As Integer,
            ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
    End Function

    Private Const HDM_GETITEM As Integer = &H1203
    Private Const HDM_SETITEM As Integer = &H1204

    ''' <summary>
    ''' ANSI SendMessage that takes the header item by reference, so HDM_GETITEM can write fmt back
    ''' into the caller's structure.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="SendMessageA",
        CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)>
    Public Shared Function SendMessage(
        ByVal Handle As IntPtr, ByVal msg As Integer,
        ByVal wParam As IntPtr, ByRef lParam As HDITEM) As IntPtr
    End Function

    Private Delegate Function GetSetHDITEMDelegate(
            ByVal Handle As IntPtr, ByVal msg As Integer,
            ByVal wParam As IntPtr, ByRef lParam As HDITEM) As IntPtr

    ''' <summary>
    ''' All header reads and writes go through this delegate, which is bound to the SendMessage
    ''' declaration above.
    ''' </summary>
    Private Shared SendMessageITEM As GetSetHDITEMDelegate =
      New GetSetHDITEMDelegate(AddressOf SendMessage)

    ''' <summary>
    ''' Marks the sorted column in its text. Old arrows are first stripped from every header. With
    ''' newSortColumn -1, the ASC and DESC text is also removed from each Tag and no arrow is added.
    ''' Moving to a different column forces ascending: with previous 2, new 3 and Descending, column
    ''' 3 shows its text plus " ▼". previouslySortedColumn is read but not updated here.
    ''' </summary>
    Public Shared Sub SetSortIcons(
            ByVal lstView As ListView,
            ByRef previouslySortedColumn As Integer,
            ByVal newSortColumn As Integer, ByVal SortOrder As SortOrder)

        Dim DOWN_ARROW As String = " ▼"
        Dim UP_ARROW As String = " ▲"

        For Each col As ColumnHeader In lstView.Columns

            col.Text = col.Text.Replace(UP_ARROW, "").Replace(DOWN_ARROW, "")
            If newSortColumn = -1 Then
                col.Tag = col.Tag.Replace("DESC", "").Replace("ASC", "")
            End If
        Next

        If newSortColumn >= 0 Then
            Dim newColumnText As String = lstView.Columns(newSortColumn).Text
            If previouslySortedColumn >= 0 And newSortColumn <> previouslySortedColumn Then
                SortOrder = SortOrder.Ascending
            End If

            If SortOrder = SortOrder.Ascending Then
                newColumnText = newColumnText & DOWN_ARROW
            Else
                newColumnText = newColumnText & UP_ARROW
            End If
            lstView.Columns(newSortColumn).Text = newColumnText
        End If

    End Sub

    ''' <summary>
    ''' Marks the sorted column with the native header arrow. Each header change is a
    ''' read-modify-write: HDM_GETITEM fills fmt, only the sort bits change, and HDM_SETITEM writes
    ''' it back, so alignment and other format bits survive. The direction comes from
    ''' lstView.Sorting rather than a parameter, so Sorting must be set before this call.
    ''' previouslySortedColumn is updated for the next call.
    ''' </summary>
    Public Sub SetSortIcons(
            ByVal lstView As ListView,
            ByRef previouslySortedColumn As Integer,
            ByVal newSortColumn As Integer)

        Dim hdr As IntPtr = GetHeaderHnd(lstView.Handle, LVM_GETHEADER,
        IntPtr.Zero, IntPtr.Zero)

        Dim newColIndex As IntPtr = New IntPtr(newSortColumn)
        Dim oldColIndex As IntPtr = New IntPtr(previouslySortedColumn)

        ' The old column's arrow is cleared only if a column was recorded and it differs from the
        ' new one. Re-sorting the same column only rewrites its flags below.
        If previouslySortedColumn <> -1 AndAlso previouslySortedColumn <>
                newSortColumn Then

            Dim colHDI As New HDITEM
            colHDI.mask = HDI_FORMAT

            Dim result As IntPtr = SendMessageITEM(hdr,
                HDM_GETITEM, oldColIndex, colHDI)
            colHDI.fmt = colHDI.fmt And Not HDF_SORTDOWN And Not _
                HDF_SORTUP

            result = SendMessageITEM(hdr, HDM_SETITEM, oldColIndex,
                colHDI)

        End If

        Dim colHDI2 As New HDITEM
        colHDI2.mask = HDI_FORMAT

        Dim result2 As IntPtr = SendMessageITEM(hdr,
            HDM_GETITEM, newColIndex, colHDI2)

        If lstView.Sorting = Windows.Forms.SortOrder.Ascending Then
            colHDI2.fmt = colHDI2.fmt And Not HDF_SORTDOWN
            colHDI2.fmt = colHDI2.fmt Or HDF_SORTUP

        Else
            colHDI2.fmt = colHDI2.fmt And Not HDF_SORTUP
            colHDI2.fmt = colHDI2.fmt Or HDF_SORTDOWN

        End If

        result2 = SendMessageITEM(hdr, HDM_SETITEM, newColIndex,
            colHDI2)

        previouslySortedColumn = newSortColumn
    End Sub
#End Region

    ''' <summary>
    ''' An exception while scanning, such as a row with fewer sub-items than the column index, ends
    ''' the scan and keeps the verdict reached so far. An empty list counts as numeric.
    ''' </summary>
    Public Sub New(ByVal column As Integer, ByVal lstView As ListView)

        col = column
        Dim isNumber As Boolean = True
        Try
            For Each lvi As ListViewItem In lstView.Items
                Dim t As String = lvi.SubItems(column).Text
                If Not IsNumeric(t) Then
                    isNumber = False
                End If
            Next
        Catch

        End Try
        If isNumber Then
            ColumnType = ColumnTypes.Number
        End If


        If lstView.Sorting = SortOrder.Ascending Then
            thisSortOrder = SortType.Asc
        Else
            thisSortOrder = SortType.Desc
        End If
    End Sub

    ''' <summary>
    ''' With Desc the result is x compared with y, and with Asc the operands are swapped. This holds
    ''' in every branch, including the fallback.
    ''' </summary>
    Public Function Compare(ByVal x, ByVal y) As Integer _
            Implements System.Collections.IComparer.Compare

        Try

            If ColumnType = ColumnTypes.String Then
                Dim sX As String = CType(x, ListViewItem).SubItems(Me.col).Text
                Dim sY As String = CType(y, ListViewItem).SubItems(Me.col).Text
                ' Only the first characters decide which path runs. An empty text throws here and
                ' goes to the fallback.
                Dim s2X As String = sX.Chars(0)
                Dim s2Y As String = sY.Chars(0)
                If Not IsNumeric(s2X) AndAlso Not IsNumeric(s2Y) Then
                    ' Both texts start with the same non-digit character. The scan looks for the
                    ' first position where both have differing digits, or else takes the digit run
                    ' the scan ends in, and trims each text back to the start of that digit run.
                    ' Example: "A2" against "A10" compares 2 with 10
                    ' instead of the text "2" against "10".
                    If s2X = s2Y Then  'begin with same text: compare numbers, if any
                        Dim minLen As Integer
                        If sX.Length > sY.Length Then minLen = sY.Length Else minLen = sX.Length
                        Dim start1 As Integer = 0
                        Dim start2 As Integer = 0
                        Dim foundDigits As Boolean = False
                        s2X = ""
                        s2Y = ""
                        For i As Integer = 1 To minLen - 1
                            Dim s1 As String = sX.Chars(i)
                            Dim s2 As String = sY.Chars(i)
                            ' Digits at matching positions are collected in s2X and s2Y, and
                            ' start1 marks where the current run began. A non-digit pair resets
                            ' the run, and a digit facing a non-digit ends the scan.
                            If IsNumeric(s1) AndAlso IsNumeric(s2) Then
                                foundDigits = True
                                If s2X = "" Then start1 = i
                                s2X = s2X & s1
                                s2Y = s2Y & s2
                                If s1 <> s2 Then
                                    Dim k As Integer = i - 1
                                    For k = i - 1 To 0 Step -1
                                        If Not IsNumeric(sX.Chars(k)) Then
                                            start1 = k + 1
                                            sX = sX.Substring(start1, sX.Length - start1)
                                            Exit For
                                        End If
                                    Next k
                                    For k = i - 1 To 0 Step -1
                                        If Not IsNumeric(sY.Chars(k)) Then
                                            start2 = k + 1
                                            sY = sY.Substring(start2, sY.Length - start2)
                                            Exit For
                                        End If
                                    Next k
                                    Exit For
                                End If
                            ElseIf Not IsNumeric(s1) AndAlso Not IsNumeric(s2) Then
                                s2X = ""
                                s2Y = ""
                            Else
                                Exit For
                            End If
                        Next
                        ' If the scan ended inside a digit run without trimming, both texts are
                        ' cut at that run's start in the first text. Example: "R5" against "R5a"
                        ' becomes "5" and "5a". The numbers are equal, so "" is then compared with
                        ' "a".
                        If IsNumeric(s2X) AndAlso Not IsNumeric(sX.Chars(0)) Then
                            sX = sX.Substring(start1)
                            sY = sY.Substring(start1)
                        End If
                    End If
                End If
                Dim numX As Double
                Dim numY As Double
                ' Reached for texts that start with digits, such as "12 lamps" against "9 lamps",
                ' or that the scan trimmed to a digit run. Each leading digit run is cut off and
                ' parsed, so 12 is compared with 9.
                If IsNumeric(s2X) AndAlso IsNumeric(s2Y) Then
                    Dim j1 As Integer
                    For j1 = 0 To sX.Length - 1
                        If Not IsNumeric(sX.Chars(j1)) Then
                            Exit For
                        End If
                    Next
                    s2X = sX.Substring(0, j1)
                    Dim j2 As Integer
                    For j2 = 0 To sY.Length - 1
                        If Not IsNumeric(sY.Chars(j2)) Then
                            Exit For
                        End If
                    Next
                    s2Y = sY.Substring(0, j2)
                    numX = Double.Parse(s2X)
                    numY = Double.Parse(s2Y)
                    If numX <> numY Then
                        If thisSortOrder = SortType.Desc Then
                            Return numX.CompareTo(numY)
                        Else
                            Return numY.CompareTo(numX)
                        End If
                    Else  'numbers are equal: compare remaining texts, or if no remaining text compare the end numbers 
                        ' Drops the number, then compares the rest
                        ' as text.
                        sX = sX.Substring(j1)
                        sY = sY.Substring(j2)
                        If thisSortOrder = SortType.Desc Then
                            Return String.Compare(sX, sY)
                        Else
                            Return String.Compare(sY, sX)
                        End If

                    End If

                Else  'compare strings as is
                    ' Used whenever s2X and s2Y are not both numeric, including a digit-first text
                    ' against a letter-first one. The full cell texts are then compared unchanged.
                    If thisSortOrder = SortType.Desc Then
                        Return String.Compare(
                            CType(x, ListViewItem).SubItems(Me.col).Text,
                            CType(y, ListViewItem).SubItems(Me.col).Text)
                    Else
                        Return String.Compare(
                            CType(y, ListViewItem).SubItems(Me.col).Text,
                            CType(x, ListViewItem).SubItems(Me.col).Text)
                    End If
                End If

            Else
                ' A column judged numeric compares whole cell values, so 9.5 is compared with 10
                ' by value. A cell that fails to parse drops to the fallback.
                Dim qX As Double = Double.Parse(CType(x,
                    ListViewItem).SubItems(Me.col).Text)
                Dim qY As Double = Double.Parse(CType(y,
                    ListViewItem).SubItems(Me.col).Text)
                If thisSortOrder = SortType.Desc Then
                    Return qX.CompareTo(qY)
                Else
                    Return qY.CompareTo(qX)
                End If

            End If

        Catch
            ' Any failure, such as empty text or an unparseable number, compares the whole texts
            ' as strings, with a missing sub-item counting as empty text.
            If thisSortOrder = SortType.Desc Then
                Return String.Compare(ItemText(x), ItemText(y))
            Else
                Return String.Compare(ItemText(y), ItemText(x))
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns empty text instead of throwing when the row has no sub-item at the comparer's
    ''' column, so short rows still compare in the fallback.
    ''' </summary>
    Private Function ItemText(ByVal item As Object) As String
        Dim lvi As ListViewItem = CType(item, ListViewItem)
        If Me.col < lvi.SubItems.Count Then Return lvi.SubItems(Me.col).Text
        Return ""
    End Function

End Class
