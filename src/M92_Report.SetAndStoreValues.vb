Imports Torlafen.Net.M02_Declar
Imports Torlafen.Net.M11_DESC2
Imports Torlafen.Net.M11_Main_menu

Namespace Torlafen.Net
Partial Module M92_Report

#Region " Public Sub SortList2 "
    Public Sub SortList2(ByRef vntList As Object, Optional Upwards As Object = False)
        'vntList(0, ) - elements values
        'vntList(1, ) - elements counts (1..100)
        Dim lngCount1 As Integer, lngTotalCount As Integer, vntTmp As Object, lngTmp As Integer, strTmp As String

        ' A single non-array value is turned into a one-element list with count 1; an empty string
        ' leaves the argument as it is.
        If Not IsArray(vntList) Then
            strTmp = vntList
            If strTmp <> "" Then
                ReDim vntList(1, 0)
                vntList(0, 0) = strTmp : vntList(1, 0) = 1
            End If
            Exit Sub
        End If
        lngTotalCount = 0 : strTmp = ""
        ReDim vntTmp(1, 0)
        For lngCount1 = LBound(vntList, 2) To UBound(vntList, 2)
            lngTmp = vntList(1, lngCount1)
            'Prepare the array for list "sort out"
            If lngTmp > UBound(vntTmp, 2) Then
                ReDim Preserve vntTmp(1, lngTmp)
            End If
            vntTmp(0, lngTmp) = vntList(0, lngCount1)
            ' Slots are indexed by count, so values sharing a count fall into one slot and only
            ' the last of them is kept.
            vntTmp(1, lngTmp) = lngTmp
            ' This adds up all counts; the percentages below are shares of this total.
            lngTotalCount = lngTotalCount + lngTmp
        Next lngCount1

        ' With all counts zero there is nothing to share out, and the list is left unsorted.
        If lngTotalCount = 0 Then Exit Sub
        lngTmp = -1
        'Sort list in descending order
        For lngCount1 = UBound(vntTmp, 2) To LBound(vntTmp, 2) Step -1
            strTmp = vntTmp(0, lngCount1)
            If strTmp <> "" Then
                'Do not list values with empty proportions
                lngTmp = lngTmp + 1
                vntList(0, lngTmp) = strTmp
                'Extract the percent
                vntList(1, lngTmp) = Format(
                 100 * CInt(vntTmp(1, lngCount1)) / lngTotalCount, "##0") & "%"
            End If
        Next lngCount1

    End Sub
#End Region

#Region " SetValue1 "
    Sub SetValue1(SourceChr As String, iCell As Integer, AddVal As Double, AddStr As String, DayShift As Integer)
        'Reads the cell formula and makes accumulation for MRPS, MRPA, MRPX, or MRPN formulas
        Dim lngN As Integer, intY As Integer
        With RFR(iCell) 'optimization, not checked
            'ReportDay = 1..len(period)
            Select Case .FN

                Case "RDA", "RDAV", "RDS", "RDSV", "RDX", "RDXV", "RDN", "RDNV" 'Daily values
                    ' Daily values are accumulated only on the first report day, while periodical
                    ' ones below are accumulated on every day inside the period.
                    SetValue2(G_RepDay = 1, .Attr, .Dbl, AddVal)
                    Exit Sub

                Case "RPS", "RPSV" 'Periodical Sum
                    SetValue2(G_RepDay <= G_PeriodLen, .Attr, .Dbl, AddVal)
                    Exit Sub

                Case "RPA", "RPAV" 'Periodical Average
                    SetValue2(G_RepDay <= G_PeriodLen, .Attr, .Dbl, AddVal)
                    Exit Sub

                Case "RPX", "RPXV" 'Periodical Max
                    SetValue2(G_RepDay <= G_PeriodLen, .Attr, .Dbl, AddVal)
                    Exit Sub

                Case "RPN", "RPNV" 'Periodical min
                    SetValue2(G_RepDay <= G_PeriodLen, .Attr, .Dbl, AddVal)
                    Exit Sub

                Case "RK", "RKV"
                    SetValue2(G_RepDay = 1, .Attr, .Dbl, AddVal)
                    Exit Sub

                Case "RSK", "RSKV"
                    SetValue2(G_RepDay <= G_PeriodLen, .Attr, .Dbl, AddVal)
                    Exit Sub

                Case "+>RDA", "+>RDAV", "SRK", "SRKV"
                    .str = AddStr ' "+" & .String <-- MUST be done in Calc routine
                    .Attr = ""
                    ' The day shift goes in as the third argument here and as the second in the
                    ' "^" cases below.
                    Call WriteData_Any(iCell, 0, DayShift)
                    Exit Sub

                Case "->RDA", "->RDAV", "-SRK", "-SRKV"
                    'Subtraction of vertical offsets
                    .str = AddStr ' "-" & .String <-- MUST be done in Calc routine
                    .Attr = ""
                    intY = DayShift
                    WriteData_Any(iCell, 0, intY)
                    Exit Sub

                Case "+^RDA", "+^RDAV", "RRK", "RRKV"
                    'Addition of horizontal offsets
                    '4. +^<Format> Put the word (after the formula execution) to the current cell, and upward
                    .str = AddStr ' "+" & .String <-- MUST be done in Calc routine
                    .Attr = ""
                    WriteData_Any(iCell, DayShift, 0)
                    Exit Sub

                Case "-^RDA", "-^RDAV", "-RRK", "-RRKV"
                    'Addition of horizontal offsets
                    '4. -^<Format> Put the word (after the formula execution) to the current cell, and upward
                    .str = AddStr ' "-" & .String <-- MUST be done in Calc routine
                    .Attr = ""
                    lngN = DayShift
                    WriteData_Any(iCell, lngN, 0)
                    Exit Sub

                Case "KSR", "KSRV", "-KSR", "-KSRV"
                    .str = AddStr
                    .Attr = ""
                    ' StoreData_Any reads ShiftHoriz for the KSR group and ShiftVert for the KRR
                    ' group, so both groups end up using DayShift.
                    StoreData_Any(iCell, 0, DayShift)
                    Exit Sub

                Case "KRR", "KRRV", "-KRR", "-KRRV"
                    '4. -^<Format> Put the word (after the formula execution) to the current cell, and upward
                    .str = AddStr
                    .Attr = ""
                    StoreData_Any(iCell, DayShift, 0)
                    Exit Sub

                Case "RSO", "RSOV"
                    ' Opening stock is taken only on the cumulative stock day, and RSC1 only on
                    ' its single stock day.
                    SetValue2(G_RepDay = G_StockDayCum, .Attr, .Dbl, AddVal)
                    Exit Sub

                Case "RSC1", "RSC1V"
                    SetValue2(G_RepDay = G_StockDayOne, .Attr, .Dbl, AddVal)
                    Exit Sub

                Case "RSC", "RSCV"
                    SetValue2(G_RepDay = 1, .Attr, .Dbl, AddVal)
                    Exit Sub

                Case "ZL", "ZL1" 'null
                    Exit Sub

                Case "RR24", "RR24V", "SR24", "SR24V", "-RR24", "-RR24V", "-SR24", "-SR24V"
                    '-- Calculated in GetDayData
                    Call ErrBeep()
                    Exit Sub

                Case "NP", "NP1"
                    'Do nothing (not included in DEF151)
                    Exit Sub

                Case Else
                    ' Any formula name not listed here is treated as an error and beeps.
                    AddVal = 8.0E+29
                    Call ErrBeep() 'B02
            End Select
        End With
    End Sub
#End Region

#Region " SetValue2 "
    Sub SetValue2(PosCase As Boolean, ByRef Attrib As String, ByRef BaseVal As Double, AddVal As Double)
        'Compute the value "AddVal" and write it on "BaseVal"
        'Used for accumulation functions SUMD, COUNTD, ...
        Dim dblTmp As Double
        ' An "I" attribute marks a value as non-numeric, and further additions are ignored.
        If Trim(Attrib) = "I" Then Exit Sub
        If PosCase Then
            dblTmp = BaseVal + AddVal
            ' Values of 8.0E+29 or more stand for non-numeric input; this sets the "I" attribute
            ' and the same marker value.
            If AddVal < 8.0E+29 Then
                'Adding the numeric value
                BaseVal = dblTmp
                If Trim(Attrib) = "E" Then Attrib = ""
            Else
                'Adding non-numeric value
                Attrib = "I"
                BaseVal = 8.0E+29
            End If
        End If
    End Sub
#End Region

    Public Sub StoreData_Any(iCell As Integer, ShiftVert As Integer, ShiftHoriz As Integer)
        'Recognizes the cell RFR_FN and
        'puts the cell RFR_Str to the proper day (ShiftHoriz or ShiftVert)
        Dim intShift As Integer
        ' Any runtime error jumps to the end and leaves the sub without storing anything.
        On Error GoTo L_Err
        Select Case RFR(iCell).FN
            'All values are shifting according to the following rule:
            '  Add to the row  - for shifts EXCEPT "Shift - RR", "Shift - SR";
            ' Subtract from the row - for shifts "Shift - RR", "Shift - SR"
            'RRI- index should be MORE THAN 0 and LESS THAN Period length,
            ' defined for current report column and cluster
            '1. ^ Word. Put the word to the cells, shifted up by the Argument 1 value
            '2. ~ Word. Put the word to cells, shifted left by the Argument 1 value
            '3. >* Word. Put the word to cells, shifted down by the Argument 1 value
            '4. <* Word. Put the word to cells, shifted right by the Argument 1 value
            Case "KSR", "KSRV", "-KSR", "-KSRV"
                '2. ~ Word. Put the word to cells, shifted left by the Argument- 1 value.
                intShift = ShiftHoriz
            Case "KRR", "KRRV", "-KRR", "-KRRV"
                '03.03.2015
                '1. <*Word Right. Place the word to cells, shifted right 1 down by <Argument>-1 value
                ' the default is - current cell !
                intShift = ShiftVert
        End Select

        ' When no listed formula name matches, the shift stays 0 and the value goes to the first
        ' day.
        If intShift < 0 Then Exit Sub

        'Shift removed from the Case--> moved from 1 to <N>
        Select Case RFR(iCell).Type
            ' Only cells of type E, S or R are stored; other types are skipped silently.
            Case "E", "S", "R"
                Select Case RFR(iCell).FN
                    Case "KSR", "KSRV", "KRR", "KRRV", "-KSR", "-KSRV", "-KRR", "-KRRV"
                        Select Case RFR(iCell).FN
                            Case "KSR", "KSRV", "KRR", "KRRV"
                            Case "-KSR", "-KSRV", "-KRR", "-KRRV"
                                ' Minus variants count back from the period end: with a period of
                                ' 7 and a shift of 2 the index is 7 - 2 - 1 = 4. A shift equal to
                                ' or above the period length gives a negative index, which
                                ' StoreData_Offset ignores.
                                intShift = G_PeriodLen - intShift - 1
                        End Select
                End Select
                StoreData_Offset(iCell, intShift, RFR(iCell).str)
        End Select

        Exit Sub
L_Err:
    End Sub

    Public Sub StoreData_Offset(iCell As Integer, intShift As Integer, Optional vntVal As Object = Nothing)
        'Puts the value to the daily array of the cell, shifted by intShift days
        If intShift < 0 Then Exit Sub
        ' An index past the array bounds raises an error that is swallowed, so that value is
        ' dropped.
        On Error Resume Next
        Dim dblTmp As Double
        If IsNothing(vntVal) Then
            If IsAppDbl(RFR(iCell).str, dblTmp) Then
                G_DailyArr2(iCell, intShift) = dblTmp
            Else
                G_DailyArr2(iCell, intShift) = RFR(iCell).str
                ' Blank text sets the flag back to False, so it can clear an earlier non-numeric
                ' mark for the cell.
                G_NonNum(iCell) = Trim(RFR(iCell).str) <> ""
            End If
        ElseIf IsDBNull(vntVal) Then
            ' A database null is stored as an empty string and leaves the non-numeric flag as it
            ' was.
            G_DailyArr2(iCell, intShift) = ""
        ElseIf TypeName(vntVal) = "Date" Then
            ' Dates are kept as dates but still count as non-numeric for the cell.
            G_DailyArr2(iCell, intShift) = CDate(vntVal)
            G_NonNum(iCell) = True
        ElseIf IsAppDbl(CStr(vntVal), dblTmp) Then
            G_DailyArr2(iCell, intShift) = dblTmp
        Else
            G_DailyArr2(iCell, intShift) = CStr(vntVal)
            G_NonNum(iCell) = Trim(CStr(vntVal)) <> ""
        End If
        On Error GoTo 0
    End Sub

    Public Function GetSrcValues(ByRef cellRFR As TypeRFR) As String()
        'Reads the source values of the cell tag for the report period
        Dim intDays As Integer, intNo As Integer
        Dim blnLastVal As Boolean, blnDaySum As Boolean, blnHourly As Boolean
        Dim datFrom As Date
        Dim strTag As String = ""
        Dim AgrFun As String = ""
        Dim strMsg As String = ""
        Dim strValues() As String = {}
        DefQueryParams(cellRFR, AgrFun, blnLastVal, datFrom, intDays, blnDaySum, blnHourly)
        intNo = cellRFR.No
        strTag = cellRFR.tag
        strMsg = Msg(184, -1) & " " & strTag & "  - " & Msg(311, -1) & " "
        strMsg &= GetAppDate(datFrom)
        ' The last day is datFrom + intDays - 1; for example, a start on the 1st with 3 days shows
        ' the range 1st-3rd.
        If intDays > 1 Then strMsg = strMsg & "-" & GetAppDate(datFrom.AddDays(intDays - 1))
        strMsg &= " ..."
        MessBar(G_CurForm, strMsg, 4)
        strValues = GetSrcValuesForTag(intNo, strTag, AgrFun, blnLastVal, datFrom, intDays, blnDaySum, blnHourly)
        strValues = GetSrcValues2(cellRFR, strTag, intDays, blnHourly, strValues)
        ' Clears the progress text once both reads have returned.
        MessBar(G_CurForm, "", 4)
        Return strValues
    End Function

End Module
End Namespace
