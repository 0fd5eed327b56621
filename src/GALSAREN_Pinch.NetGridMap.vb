' Maps a grid of stream rows, exchanger cells and a pinch column onto an Excel sheet as drawing
' instructions, then draws and formats it. MapNetGrid walks the stream rows and builds the Address
' table of lines and their colours. For each exchanger cell it calls MapExchHS or MapExchCS, which
' use GetDutyAcross to work out the duty across the pinch. DrawNetGrid later reads that table,
' with the FirstRowHS and LastRowCS that MapNetGrid returned, and calls FillMissingNames for each
' paired exchanger. Everywhere, grid row i sits on sheet row HeadRow + 1 + i and grid column c on
' sheet column c + 1.
Namespace Torlafen.Net
    Partial Module GALSAREN_Pinch

        'Starting at FirstRow, Col HotName
        Public Sub MapNetGrid(ByVal HeadRow As Integer, _
        ByVal tpHot As Double, ByVal tpCold As Double, ByRef nHot As Integer, ByRef nCold As Integer, _
        ByVal ForGrid2D As String(,), ByVal NetGrid As String(,), _
        ByRef FirstRowHS As Integer, ByRef LastRowCS As Integer, ByRef Address As String(,))
            Dim i, ii, j As Integer
            Dim Thot, Tcold As Double
            Dim FirstRow As Integer
            Dim TheHotEnd, TheColdStart As Integer
            Dim nRow As Integer
            Dim LastCol As Integer, iPinch As Integer
            Dim LineColor, LineStyle As Integer
            Dim ExchID As String
            Dim OneCol As String, FirstColLetter As String, PinchColLetter As String
            Dim HotSides(), ColdSides() As String

            ' Each Address row is one drawing instruction. Column 0 is the kind, 1 and 2 are the
            ' end cells, 3 the colour, 4 the style, 5 to 8 the grid row and column of each end, 9
            ' the column gap, 10 and 11 the location codes, 12 the ID, 13 the duty and 14 the duty
            ' across the pinch.
            ReDim Address((BDT.Strm.n + BDT.Node.n + BDT.Exch.n + 1) * 6, 14)
            nHot = 0 : nCold = 0
            ' ii starts at -1 because every writer increments it before writing, so the first
            ' entry lands in row 0.
            ii = -1 : FirstRowHS = 0 : LastRowCS = 0
            nRow = UBound(NetGrid, 1) : LastCol = UBound(NetGrid, 2)
            ' This is the grid column index of the PINCH header, searched from column 5 of row 0.
            ' Sheet columns are index plus one, so PinchColLetter is the pinch column on the sheet.
            iPinch = GetColIdx(5, G_PINCH, NetGrid, 0)
            FirstColLetter = ConvertColNumberToLetter(5)
            PinchColLetter = ConvertColNumberToLetter(iPinch + 1)
            ' OneCol is one sheet column past the grid's last column, so stream lines extend
            ' beyond the last exchanger column.
            OneCol = ConvertColNumberToLetter(LastCol + 2)
            ReDim HotSides(nHot), ColdSides(nCold)
            ' A HeadRow below 1 falls back to 7. For example, HeadRow 7 gives FirstRow 8, which
            ' puts grid row 5 on sheet row 13.
            HeadRow = CInt(IIf(HeadRow < 1, 7, HeadRow))
            FirstRow = HeadRow + 1

            FirstRowHS = FirstRow + 5
            TheHotEnd = FirstRow
            ' The loop skips the five header rows and the last four footer rows of the grid.
            For i = 5 To nRow - 4
                '       Check if first 3 columns are filled
                If NetGrid(i, 1) <> "" _
                And NetGrid(i, 2) <> "" _
                And NetGrid(i, 3) <> "" Then
                    ' Column 3 is parsed into Tcold and column 2 into Thot. The parse results are
                    ' not checked.
                    If IsAppDbl(NetGrid(i, 3), Tcold) Then
                    End If
                    If IsAppDbl(NetGrid(i, 2), Thot) Then
                    End If
                    If NetGrid(i, 0) = "HS" Then
                        ReDim Preserve HotSides(nHot)
                        HotSides(nHot) = NetGrid(i, 1)
                        nHot += 1 : ii += 1
                        Address(ii, 0) = NetGrid(i, 0)
                        Address(ii, 1) = FirstColLetter & CStr(FirstRow + i)
                        Address(ii, 2) = OneCol & CStr(FirstRow + i)
                        LineColor = RGB(255, 0, 0)
                        Address(ii, 3) = CStr(LineColor)
                        LineStyle = 1
                        Address(ii, 4) = CStr(1)
                        ' A hot stream whose column 3 value is at or above tpHot stops at the
                        ' pinch column. One whose column 2 value is at or below it starts there.
                        ' For example, with tpHot 100 and values 150 and 120, 120 - 100 >= 0, so
                        ' the line runs from E to the pinch.
                        If IsGEZero(Tcold - tpHot) Then
                            Address(ii, 2) = PinchColLetter & CStr(FirstRow + i)
                        ElseIf IsLEZero(Thot - tpHot) Then
                            Address(ii, 1) = PinchColLetter & CStr(FirstRow + i)
                        End If
                        ' TheHotEnd counts hot rows upward from FirstRowHS, so it matches real
                        ' sheet rows only while hot rows follow each other from grid row 5.
                        TheHotEnd = FirstRowHS + nHot - 1
                    ElseIf NetGrid(i, 0) = "CS" Then
                        ReDim Preserve ColdSides(nCold)
                        ColdSides(nCold) = NetGrid(i, 1)
                        nCold += 1 : ii += 1
                        ' Only the first cold row's sheet row is kept. LastRowCS below ends up on
                        ' the last cold row seen.
                        If TheColdStart = 0 Then TheColdStart = FirstRow + i
                        Address(ii, 0) = NetGrid(i, 0)
                        Address(ii, 1) = OneCol & CStr(FirstRow + i)
                        Address(ii, 2) = FirstColLetter & CStr(FirstRow + i)
                        LineColor = RGB(0, 0, 255)
                        Address(ii, 3) = CStr(LineColor)
                        LineStyle = 1
                        Address(ii, 4) = CStr(1)
                        ' After the swap Thot holds column 3 (the supply) and Tcold column 2 (the
                        ' target). Cold lines run right to left, so Address(ii, 1) is the right end.
                        Swap(Thot, Tcold)
                        ' A cold supply at or above tpCold moves the right end to the pinch. A
                        ' target at or below tpCold moves the left end there.
                        If IsGEZero(Thot - tpCold) Then
                            Address(ii, 1) = PinchColLetter & CStr(FirstRow + i)
                        ElseIf IsLEZero(Tcold - tpCold) Then
                            Address(ii, 2) = PinchColLetter & CStr(FirstRow + i)
                        End If
                        LastRowCS = FirstRow + i
                    End If
                End If
            Next i
            '   Write the Boundary Line
            ii += 1 : Address(ii, 0) = G_PINCH : Address(ii, 1) = PinchColLetter & CStr(FirstRowHS - 1) : Address(ii, 2) = PinchColLetter & CStr(LastRowCS + 1)
            '   set up the Boundary Line Color
            LineColor = RGB(34, 139, 34)          'Green
            Address(ii, 3) = CStr(LineColor)


            ' If there are no hot streams, TheHotEnd stays at FirstRow, so this range runs 5 To 0
            ' and does nothing. ii is passed ByRef, so each call appends one entry.
            For i = FirstRowHS - FirstRow To TheHotEnd - FirstRow
                For j = 5 To LastCol
                    ExchID = NetGrid(i, j)
                    If ExchID <> "" Then
                        MapExchHS(ExchID, ii, FirstRow, TheColdStart, LastRowCS, _
                                iPinch, i, j, ForGrid2D, NetGrid, Address)
                    End If
                Next j
            Next i
            ' This is guarded because TheColdStart stays 0 without cold rows, which would make the
            ' start index negative.
            If nCold > 0 Then
                For i = TheColdStart - FirstRow To LastRowCS - FirstRow
                    For j = 5 To LastCol
                        ExchID = NetGrid(i, j)
                        If ExchID <> "" Then
                            MapExchCS(ExchID, ii, FirstRow, FirstRowHS, TheHotEnd, _
                                      iPinch, i, j, ForGrid2D, NetGrid, Address)
                        End If
                    Next j
                Next i
            End If
            ' ii, the last row written, is passed as the first-dimension bound.
            RedimPreserveStr2(Address, ii, UBound(Address, 2))
        End Sub
        ''' <summary>
        ''' Adds one entry for the exchanger cell at hot grid row i, column j. The entry starts as
        ''' kind "C" with one end. It becomes "E" with a second end once the same ID is found on a
        ''' cold row.
        ''' </summary>
        Public Sub MapExchHS(ByVal ExchID As String, ByRef ii As Integer, _
          ByVal FirstRow As Integer, ByVal FirstRowCS As Integer, ByVal LastRowCS As Integer, _
         ByVal jPinch As Integer, ByVal i As Integer, ByVal j As Integer, _
          ByVal ForGrid2D As String(,), ByVal NetGrid As String(,), ByRef Address As String(,))

            Dim ExchCol, Style As Integer
            Dim Color As Long
            Dim OneCol As String, PinchColLetter As String


            OneCol = ConvertColNumberToLetter(j + 1)
            PinchColLetter = ConvertColNumberToLetter(jPinch + 1)

            ii += 1 : Address(ii, 0) = "C" : Address(ii, 1) = OneCol & CStr(FirstRow + i) : Address(ii, 2) = ""
            Address(ii, 5) = CStr(i) : Address(ii, 6) = CStr(j) : Address(ii, 9) = CStr(0)
            ' Column 10 holds this end's location code relative to the pinch column. GetDutyAcross
            ' tests it against "P" and "A".
            Address(ii, 10) = WhereExchLies(j, jPinch)

            '   Find the connected cold stream and write its position
            For k As Integer = FirstRowCS - FirstRow To LastRowCS - FirstRow
                ExchCol = GetColIdx(5, ExchID, NetGrid, k)
                If ExchCol <> 4 Then
                    Address(ii, 0) = "E"
                    Dim VarSheetCol As String = ConvertColNumberToLetter(ExchCol + 1)
                    Address(ii, 2) = VarSheetCol & CStr(FirstRow + k) : Address(ii, 7) = CStr(k) : Address(ii, 8) = CStr(ExchCol)
                    ' Column 9 is the column gap between the ends. For example, a hot end in
                    ' column 8 and a cold end in column 6 give 2, and 0 means a vertical
                    ' exchanger.
                    Address(ii, 9) = CStr(j - ExchCol)
                    Address(ii, 11) = WhereExchLies(ExchCol, jPinch)
                    Exit For
                End If
            Next k

            If Address(ii, 3) = "" Then
                Color = RGB(0, 0, 0) : Address(ii, 3) = CStr(Color)
            End If
            If Address(ii, 4) = "" Then
                Style = 1 : Address(ii, 4) = CStr(Style)
            End If
            Address(ii, 12) = ExchID
            '   If the Exchanger carries duty across the pinch, recolor it and change its style
            If Address(ii, 13) = "" Then
                Dim idx As Integer = GetRowIdx(0, ExchID, ForGrid2D, 0)
                If idx < 0 Then
                    idx = GetArrayIdx_Like(0, ExchID & ">*", ForGrid2D, 0)
                End If
                If idx > -1 Then
                    Address(ii, 13) = ForGrid2D(idx, 7)
                    Address(ii, 14) = Str(GetDutyAcross("HS", idx, Address(ii, 10), Address(ii, 11), ForGrid2D))
                    ' Str adds a leading space that Val reads back. Any nonzero duty across the
                    ' pinch turns the entry violet with style 7.
                    If Val(Address(ii, 14)) <> 0 Then
                        Color = RGB(143, 0, 255) : Address(ii, 3) = CStr(Color)
                        Style = 7 : Address(ii, 4) = CStr(Style)
                    End If
                End If
                ' An unpaired "C" entry has an empty column 11, so GetDutyAcross returned 0. When
                ' its own end lies at "A", the full duty is used instead.
                If Address(ii, 0) = "C" Then
                    If Address(ii, 10) = "A" Then
                        Address(ii, 14) = Address(ii, 13)
                    End If
                End If
            End If
        End Sub
        ''' <summary>
        ''' Mirrors MapExchHS for a cold-row cell. The default kind is "H", the partner is searched
        ''' on the hot rows, and the fallback pattern matches IDs ending in "&gt;" plus the ID.
        ''' There is no "A" override.
        ''' </summary>
        Public Sub MapExchCS(ByVal ExchID As String, ByRef ii As Integer, _
        ByVal FirstRow As Integer, ByVal FirstRowHS As Integer, ByVal LastRowHS As Integer, _
        ByVal jPinch As Integer, ByVal i As Integer, ByVal j As Integer, _
        ByVal ForGrid2D As String(,), ByVal NetGrid As String(,), ByRef Address As String(,))

            Dim ExchCol, Style As Integer
            Dim Color As Long
            Dim OneCol As String, PinchColLetter As String

            OneCol = ConvertColNumberToLetter(j + 1)
            PinchColLetter = ConvertColNumberToLetter(jPinch + 1)
            ii += 1 : Address(ii, 0) = "H" : Address(ii, 1) = OneCol & CStr(FirstRow + i) : Address(ii, 2) = ""
            Address(ii, 5) = CStr(i) : Address(ii, 6) = CStr(j) : Address(ii, 9) = CStr(0)
            Address(ii, 10) = WhereExchLies(j, jPinch)
            For k As Integer = FirstRowHS - FirstRow To LastRowHS - FirstRow
                ExchCol = GetColIdx(5, ExchID, NetGrid, k)
                If ExchCol <> 4 Then
                    Address(ii, 0) = "E"
                    Dim VarSheetCol As String = ConvertColNumberToLetter(ExchCol + 1)
                    Address(ii, 2) = VarSheetCol & CStr(FirstRow + k) : Address(ii, 7) = CStr(k) : Address(ii, 8) = CStr(ExchCol)
                    Address(ii, 9) = CStr(j - ExchCol)
                    Address(ii, 11) = WhereExchLies(ExchCol, jPinch)
                    Exit For
                End If
            Next k
            If Address(ii, 3) = "" Then
                Color = RGB(0, 0, 0) : Address(ii, 3) = CStr(Color)
            End If
            If Address(ii, 4) = "" Then
                Style = 1 : Address(ii, 4) = CStr(Style)
            End If
            Address(ii, 12) = ExchID

            If Address(ii, 13) = "" Then
                Dim idx As Integer = GetRowIdx(0, ExchID, ForGrid2D, 0)
                If idx < 0 Then
                    idx = GetArrayIdx_Like(0, "*>" & ExchID, ForGrid2D, 0)
                End If
                If idx > -1 Then
                    Address(ii, 13) = ForGrid2D(idx, 7)
                    Address(ii, 14) = Str(GetDutyAcross("CS", idx, Address(ii, 10), Address(ii, 11), ForGrid2D))
                    If Val(Address(ii, 14)) <> 0 Then
                        Color = RGB(143, 0, 255) : Address(ii, 3) = CStr(Color)
                        Style = 7 : Address(ii, 4) = CStr(Style)
                    End If
                End If
            End If
        End Sub
        ''' <summary>
        ''' Returns 0 when either location is empty, which covers every unpaired entry. Otherwise it
        ''' reads the duty from column 7 and four values from columns 8 to 11.
        ''' </summary>
        Public Function GetDutyAcross(ByVal SType As String, ByVal iii As Integer, ByVal LocHS As String, ByVal LocCS As String, ByVal ForGrid2D As String(,)) As Double
            Dim Duty, TotalDuty, dTinHS, dToutCS, dTinCS, dToutHS As Double

            TotalDuty = 0 : GetDutyAcross = 0
            If LocHS = "" Or LocCS = "" Then
                Exit Function
            End If
            Duty = Val(ForGrid2D(iii, 7))
            dTinHS = Val(ForGrid2D(iii, 9))
            dToutCS = Val(ForGrid2D(iii, 8))
            dToutHS = Val(ForGrid2D(iii, 11))
            dTinCS = Val(ForGrid2D(iii, 10))

            ' For a cold-row entry the pairs are swapped: column 9 goes to dToutCS, column 8 to
            ' dTinHS, column 11 to dTinCS and column 10 to dToutHS.
            If SType = "CS" Then
                Swap(dToutCS, dTinHS)
                Swap(dTinCS, dToutHS)
            End If

            Dim dH As Double = dTinHS - dToutHS
            Dim dC As Double = dToutCS - dTinCS

            ' When both ends are at the pinch, the larger absolute difference wins. For example,
            ' for "HS" with columns 8 to 11 set to 100, 120, 70 and 80, dH is 40 and dC is 30, so
            ' the result is 40.
            If LocHS = "P" And LocCS = "P" Then
                TotalDuty = GetMax(Math.Abs(dH), Math.Abs(dC))
                GetDutyAcross = TotalDuty
                Exit Function
            End If

            ' With exactly one end at "P", a single column value is returned, chosen by whether
            ' the other end is "A".
            If LocHS = "P" Then
                If LocCS = "A" Then
                    TotalDuty = dToutCS
                Else
                    TotalDuty = dTinHS
                End If
            ElseIf LocCS = "P" Then
                If LocHS = "A" Then
                    TotalDuty = dTinCS
                Else
                    TotalDuty = dToutHS
                End If
            Else
                ' When neither end is at the pinch, different codes return the whole duty and
                ' equal codes return 0.
                If LocHS <> LocCS Then
                    TotalDuty = Duty
                Else
                    TotalDuty = 0
                End If
            End If
            GetDutyAcross = TotalDuty
        End Function
        ''' <summary>
        ''' Draws the Address table built by MapNetGrid and needs that call's FirstRowHS and
        ''' LastRowCS. It first clears cell contents from sheet column 6 to LastCol over those rows.
        ''' </summary>
        Public Sub DrawNetGrid(ByVal objExc As Microsoft.Office.Interop.Excel.Application, ByVal strSheet As String, ByVal FirstRowHS As Integer, ByVal LastRowCS As Integer, _
       ByVal LastCol As Integer, ByRef Address As String(,))

            Dim LineColor = RGB(0, 0, 0), LineStyle As Integer
            Dim FirstCol As Integer = 6
            Dim strCells As String, Value As Double
            Dim NetCellsFoot As String, NetCellsHead As String


            Dim objExcelApp As Microsoft.Office.Interop.Excel.Application = objExc.Application

            objExcelApp.Sheets(strSheet).Activate()

            NetCellsHead = ConvertColNumberToLetter(FirstCol)
            NetCellsFoot = ConvertColNumberToLetter(LastCol)
            strCells = NetCellsHead & CStr(FirstRowHS) & ":" & NetCellsFoot & CStr(LastRowCS)

            objExcelApp.ActiveSheet.Range(strCells).Select()
            objExcelApp.Selection.ClearContents()       'REFRESH
            strCells = CStr(FirstRowHS) & ":" & CStr(LastRowCS)
            objExcelApp.ActiveSheet.Rows(strCells).Select()
            ' Colour and style are read back with Val, so an empty cell such as the pinch style
            ' gives 0.
            For i As Integer = 0 To UBound(Address, 1)
                LineColor = CInt(Val(Address(i, 3)))
                LineStyle = CInt(Val(Address(i, 4)))
                Select Case Address(i, 0)
                    Case "HS", "CS"
                        DrawGridStream(objExc, Address(i, 1), Address(i, 2), LineColor, "")

                    Case G_PINCH
                        DrawGridStream(objExc, Address(i, 1), Address(i, 2), LineColor, "LINE")


                    Case "E"
                        ' Each paired exchanger first gets its name cells completed, then its
                        ' line, then its duty from column 13.
                        FillMissingNames(objExc, FirstRowHS, LastRowCS, i, Address)
                        DrawGridExchanger(objExc, Address(i, 0), Address(i, 1), Address(i, 2), LineStyle)
                        Value = Val(Address(i, 13))
                        DrawHeatDuty(objExc, Address(i, 1), Address(i, 2), Value, LineStyle, LineColor, "")

                    Case "C"
                        DrawGridExchanger(objExc, Address(i, 0), Address(i, 1), Address(i, 2), LineStyle)
                    Case "H"
                        DrawGridExchanger(objExc, Address(i, 0), Address(i, 1), Address(i, 2), LineStyle)

                End Select
            Next i
            objExcelApp = Nothing
        End Sub
        ''' <summary>
        ''' Handles only vertical exchangers. It reads the cell five rows above FirstRow and the one
        ''' four rows below LastRow, both in the exchanger's sheet column. If exactly one is blank,
        ''' it copies the other's text into it. Both blank or both filled leaves them unchanged.
        ''' </summary>
        Public Sub FillMissingNames(ByVal objBook As Object, ByVal FirstRow As Integer, ByVal LastRow As Integer, ByVal i As Integer, ByRef Address As String(,))

            Dim CellHS As String
            Dim StartCol, EndCol As Integer
            Dim PreviousRow As String, FollowingRow As String
            Dim objExc As Object

            StartCol = CInt(Val(Address(i, 6)))
            EndCol = CInt(Val(Address(i, 8)))
            ' Only an exchanger with both ends in one column is handled.
            If StartCol <> EndCol Then Exit Sub

            objExc = objBook.Application
            ' Offset(-5, StartCol) from column 1 lands on row FirstRow - 5 and sheet column
            ' StartCol + 1, which is grid column StartCol.
            objExc.ActiveSheet.Cells(FirstRow, 1).Offset(-5, StartCol).Select()

            PreviousRow = CStr(objExc.Selection.Text)

            objExc.ActiveSheet.Cells(LastRow, 1).Offset(4, EndCol).Select()

            FollowingRow = CStr(objExc.Selection.Text)
            objExc = Nothing

            If PreviousRow = "" And FollowingRow = "" Then
                Exit Sub
            End If
            Dim objExcelApp As Object = objBook.Application
            '   For the sake of graphichs, we'll do the Oper on top, if we can.
            If PreviousRow = "" Then
                objExcelApp.ActiveSheet.Cells(FirstRow, 1).Offset(-5, StartCol).Select()
                objExcelApp.Selection.Value = FollowingRow
            ElseIf FollowingRow = "" Then
                objExcelApp.ActiveSheet.Cells(LastRow, 1).Offset(4, EndCol).Select()
                objExcelApp.Selection.Value = PreviousRow
            End If
            objExcelApp = Nothing
            CellHS = Address(i, 12)

        End Sub
        ''' <summary>
        ''' Writes NetGrid to the sheet below HeadRow and formats its numbers, as the EPPlus
        ''' FormatNetGridNumbers does: temperatures with one decimal, duties without decimals, the
        ''' exchanger cells empty and the pinch comments beside the PINCH column.
        ''' </summary>
        Public Sub FormatNetGridNumbers(ByVal objExc As Microsoft.Office.Interop.Excel.Application, ByVal strSheet As String,
                                        ByVal HeadRow As Integer, ByVal NetGrid(,) As String)
            Dim NetGridDbl(,) As String = {}
            Dim Num As Double
            CopyMatr(NetGrid, NetGridDbl)
            Dim PinchCol As Integer = GetColIdx(5, G_PINCH, NetGrid, 0)
            Dim UC1 As Integer = UBound(NetGrid, 1)
            Dim LastCol As Integer = UBound(NetGrid, 2)
            Dim a0 As String = ConvertColNumberToLetter(LastCol + 1)
            ' The exchanger area of the copy is blanked, including the pinch column when it lies
            ' before LastCol. NetGrid itself stays intact for the comments below.
            For r As Integer = 5 To UC1 - 4
                For c As Integer = 5 To LastCol - 1
                    NetGridDbl(r, c) = ""
                Next
            Next
            For r As Integer = 2 To UC1 - 1
                For c As Integer = 2 To LastCol
                    ' Any cell that IsAppDbl parses is rewritten as CStr of the parsed value.
                    If IsAppDbl(NetGridDbl(r, c), Num) Then NetGridDbl(r, c) = CStr(Num)
                Next
            Next
            Dim Sheet As Object = objExc.Application.Sheets(strSheet)
            ' The range covers UC1 + 1 rows and LastCol + 1 columns, matching the copy's bounds.
            ' Grid row r goes on sheet row HeadRow + 1 + r, the same as MapNetGrid's FirstRow + i.
            Sheet.Range("A" & (HeadRow + 1) & ":" & a0 & (HeadRow + 1 + UC1)).Value = NetGridDbl
            ' Columns C and D hold grid columns 2 and 3, formatted from grid row 1 to UC1 - 1.
            ' Header row 0 and the last row are excluded.
            With Sheet.Range("C" & (HeadRow + 2) & ":D" & (HeadRow + UC1))
                .HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignRight
                .NumberFormat = "#,##0.0"
            End With
            Sheet.Range("E" & (HeadRow + 2) & ":" & a0 & (HeadRow + UC1)).NumberFormat = "#,##0"
            Sheet.Range("E" & (HeadRow + 1) & ":" & ConvertColNumberToLetter(LastCol) & (HeadRow + 1 + UC1)).HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignCenter
            Dim ClmL As String = ConvertColNumberToLetter(PinchCol + 1)
            For r As Integer = 5 To UC1 - 4
                ' Pinch entries that differ from AKZ0 become cell comments on the pinch column,
                ' using the same row mapping.
                If NetGrid(r, PinchCol) <> AKZ0 Then Sheet.Range(ClmL & (HeadRow + 1 + r)).AddComment(NetGrid(r, PinchCol))
            Next
            Sheet.Range("C:" & a0).EntireColumn.AutoFit()
        End Sub
    End Module
End Namespace
