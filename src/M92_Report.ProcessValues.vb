Imports FileDialogExtenders
Imports Torlafen.Constants.Report.ReportType
Imports Torlafen.Constants.SourceF
Imports Torlafen.Constants.SourceD
Imports Spire.Xls
Imports System.Data.OleDb
Imports System.Data.Common
Imports System.Threading.Thread

Namespace Torlafen.Net
Partial Module M92_Report

    'List of report cells


    ' ------------------------------------------------------------------------------------------------------
    ' Input :           cellRFR     - cell of report
    '                   vntVals   - values of records by day
    ' Purpose :         Place the daily values in the cell of the report (for RD types of cells)

    Public Sub ProcessRecValuesRD(ByRef cellRFR As TypeRFR, vntVals() As String)

        Dim rCounter As Integer 'Record counter (days of month)
        Dim totRecText As String
        Dim dblTimes As Double
        Dim i As Integer

        Dim acFldName As String 'Name of the active fld
        Dim IsFullAddr As Boolean

        'Reading RFR cell passport
        acFldName = UCase(Trim(cellRFR.FN))

        ' If the address W>Cell24 of the parser is given, then you need to fill in the entire Cell room
        If Right(acFldName, 2) = "24" Then
            ' A trailing "24" selects hourly mode and is removed before the pattern tests. So
            ' "+>RD24" becomes "+>RD", which matches no pattern below and writes "*".
            acFldName = Left(acFldName, Len(acFldName) - 2)
            IsFullAddr = True
        End If

        dblTimes = cellRFR.Times
        totRecText = ""

        If Not IsFullAddr Then
            ' This pads with Nothing or truncates to one value per day. The padding becomes "N" in
            ' the loop below.
            ReDim Preserve vntVals(G_PeriodLen - 1) 'Adjust the size of the array of daily values of G_PeriodLen
        Else
            ' Hourly mode expects 24 values per day, e.g. 30 days gives 720 entries.
            ReDim Preserve vntVals(G_PeriodLen * 24 - 1) 'Adjust the size of the array of daily values of G_PeriodLen*24
        End If

        '-------The beginning of the fulfillment of the cell of the "computer" index------------
        On Error Resume Next

        ' From here on, a runtime error (a bad index or a failing write) skips only the failing
        ' statement. The routine carries on and raises nothing.
        Dim j As Integer
        Dim iCount As Integer
        Dim vals(,) As Object
        Dim countH As Integer 'Counter by hour
        Dim iAddHourInd As Integer

        'Replacement of empty values in the array vntVals()
        For i = 0 To UBound(vntVals)
            If String.IsNullOrEmpty(vntVals(i)) Then
                vntVals(i) = "N"
            End If
        Next i

        'Place the values of the daily indices in the report cell-----------

        For rCounter = 1 To G_PeriodLen ' For each day of the reporting period

            G_RepDay = rCounter
            ' In hourly mode the day loop only sets G_RepDay to 1 and leaves. The hourly branches
            ' below do the writing.
            If IsFullAddr Then Exit For

            ' Filling in the index records
            i = G_RepDay
            j = i - 1

            ' Like treats +, > and ^ literally, and "?*" needs at least one character after RD. A
            ' leading + keeps day order and - reverses it. > passes the offset j as the third
            ' argument of WVal, ^ as the second.
            If acFldName Like "+>RD?*" Then
                totRecText = vntVals(j)
                WVal(cellRFR, 0, j, totRecText, dblTimes)
            ElseIf acFldName Like "->RD?*" Then
                ' This is the reversed order, e.g. with 30 days j = 0 reads vntVals(29).
                totRecText = vntVals(G_PeriodLen - j - 1)
                WVal(cellRFR, 0, j, totRecText, dblTimes)
            ElseIf acFldName Like "+^RD?*" Then
                totRecText = vntVals(j)
                WVal(cellRFR, j, 0, totRecText, dblTimes)
            ElseIf acFldName Like "-^RD?*" Then
                totRecText = vntVals(G_PeriodLen - j - 1)
                WVal(cellRFR, j, 0, totRecText, dblTimes)
            Else
                ' An unrecognised tag marks the cell with "*".
                WVal(cellRFR, 0, 0, "*", 1)
            End If

        Next rCounter 'At the end of a cycle by day

        ' Day mode ends here; the rest handles hourly mode only.
        If Not IsFullAddr Then Exit Sub

        ' This is the start of the last day's 24 hours, e.g. 30 days gives 696, so 696..719 are
        ' written. Only the last day reaches the report in RD hourly mode.
        iAddHourInd = (G_PeriodLen - 1) * 24
        ' This is the last index (719 for 30 days), so the "-" branches read the last day's hours
        ' from 23 down to 0.
        iCount = vntVals.Length - 1

        If acFldName Like "+>RD?*" Then

            'If the entire Cell room is filled in changes by day and by hour in the room

            ReDim vals(0, 24 - 1)
            ' vals.Length is 24 here, whether the array is 1x24 or 24x1.
            For countH = 0 To vals.Length - 1
                vals(0, countH) = CheckedRecValue(vntVals(iAddHourInd + countH), dblTimes)
            Next countH
            WArr(cellRFR, vals, "", dblTimes)


        ElseIf acFldName Like "->RD?*" Then

            'If the entire Cell room is filled days descending 85by hour in the room

            ReDim vals(0, 24 - 1)
            For countH = 0 To vals.Length - 1
                vals(0, countH) = CheckedRecValue(vntVals(iCount - countH), dblTimes)
            Next countH
            WArr(cellRFR, vals, "", dblTimes)

        ElseIf acFldName Like "+^RD?*" Then

            'If the entire Cell room is filled in changes by day and by lane in the room

            ReDim vals(24 - 1, 0)
            For countH = 0 To vals.Length - 1
                vals(countH, 0) = CheckedRecValue(vntVals(iAddHourInd + countH), dblTimes)
            Next countH
            WArr(cellRFR, vals, "", dblTimes)


        ElseIf acFldName Like "-^RD?*" Then

            'If the entire Cell room is filled days descending 85by hour in the room

            ReDim vals(24 - 1, 0)
            For countH = 0 To vals.Length - 1
                vals(countH, 0) = CheckedRecValue(vntVals(iCount - countH), dblTimes)
            Next countH
            WArr(cellRFR, vals, "", dblTimes)

        Else
            WVal(cellRFR, 0, 0, "*", 1)
        End If

        On Error GoTo 0

    End Sub

    ' ------------------------------------------------------------------------------------------------------
    ' Input :           cellRFR     - cell of report
    '                   vntVals   - values of records by day
    ' Purpose :         Place the daily values in the cell of the report (for RP types of cells)

    Public Sub ProcessRecValuesRP(ByRef cellRFR As TypeRFR, vntVals() As String)

        Dim i As Integer 'Day Counter
        Dim rCounter As Integer 'Record counter (days of month)
        Dim totRecText As String
        Dim dblTimes As Double

        Dim acFldName As String 'Name of the active fld
        Dim IsFullAddr As Boolean

        'Reading RFR cell passport
        acFldName = UCase(Trim(cellRFR.FN))

        ' If the address W>Cell24 of the parser is given, then you need to fill in the entire Cell room
        If Right(acFldName, 2) = "24" Then
            acFldName = Left(acFldName, Len(acFldName) - 2)
            IsFullAddr = True
        End If

        dblTimes = cellRFR.Times
        totRecText = ""

        If Not IsFullAddr Then
            ReDim Preserve vntVals(G_PeriodLen - 1) 'Adjust the size of the array of daily values of the G_PeriodLen
        Else
            ReDim Preserve vntVals(G_PeriodLen * 24 - 1) 'Adjust the size of the array of daily values of G_PeriodLen*24
        End If

        '-------The beginning of the fulfillment of the cell of the "computer" index------------
        On Error Resume Next

        Dim j As Integer
        Dim vals(,) As Object
        Dim countH As Integer 'Counter by hour
        Dim iAddHourInd As Integer 'index of cells for the current day*24
        Dim iLstValInd As Integer 'Last index in array of data vntVals()
        Dim iRepDayInd As Integer 'Day index in array of data vntVals()

        'Replacement of empty values in the array vntVals()
        For i = 0 To UBound(vntVals)
            If String.IsNullOrEmpty(vntVals(i)) Then
                vntVals(i) = "N"
            End If
        Next i


        For rCounter = 1 To G_PeriodLen ' For each day of the reporting period

            G_RepDay = rCounter
            If IsFullAddr Then Exit For

            ' Filling in the index records
            i = G_RepDay
            j = i - 1

            If acFldName Like "+>RP?*" Then
                totRecText = vntVals(j)
                WVal(cellRFR, 0, j, totRecText, dblTimes)
            ElseIf acFldName Like "->RP?*" Then
                totRecText = vntVals(G_PeriodLen - j - 1)
                WVal(cellRFR, 0, j, totRecText, dblTimes)
            ElseIf acFldName Like "+^RP?*" Then
                totRecText = vntVals(j)
                WVal(cellRFR, j, 0, totRecText, dblTimes)
            ElseIf acFldName Like "-^RP?*" Then
                totRecText = vntVals(G_PeriodLen - j - 1)
                WVal(cellRFR, j, 0, totRecText, dblTimes)
            Else
                WVal(cellRFR, 0, 0, "*", 1)
            End If

        Next rCounter 'At the end of a cycle by day

        If Not IsFullAddr Then Exit Sub

        iLstValInd = vntVals.Length - 25 + 1
        iAddHourInd = (G_PeriodLen - 1) * 24
        iRepDayInd = -1

        ' RP hourly mode writes the whole period, not only the last day. With 30 days that is 720
        ' values in one row or column.
        If acFldName Like "+>RP?*" Then
            ReDim vals(0, G_PeriodLen * 24 - 1)
            For countH = 0 To vals.Length - 1
                vals(0, countH) = CheckedRecValue(vntVals(countH), dblTimes)
            Next
            WArr(cellRFR, vals, "", dblTimes)


        ElseIf acFldName Like "->RP?*" Then
            'If the entire Cell room is filled days descending 85by hour in the room

            ReDim vals(0, G_PeriodLen * 24 - 1)
            For countH = 0 To vals.Length - 1
                ' The order is reversed: with 30 days, countH = 0 reads vntVals(719).
                vals(0, countH) = CheckedRecValue(vntVals(vals.Length - 1 - countH), dblTimes)
            Next
            WArr(cellRFR, vals, "", dblTimes)


        ElseIf acFldName Like "+^RP?*" Then
            'If the entire Cell room is filled in changes by day and by lane in the room

            ReDim vals(G_PeriodLen * 24 - 1, 0)
            For countH = 0 To vals.Length - 1
                vals(countH, 0) = CheckedRecValue(vntVals(countH), dblTimes)
            Next
            WArr(cellRFR, vals, "", dblTimes)


        ElseIf acFldName Like "-^RP?*" Then
            'If the entire Cell room is filled days descending 85by hour in the room

            ReDim vals(G_PeriodLen * 24 - 1, 0)
            For countH = 0 To vals.Length - 1
                vals(countH, 0) = CheckedRecValue(vntVals(vals.Length - 1 - countH), dblTimes)
            Next
            WArr(cellRFR, vals, "", dblTimes)
        Else
            WVal(cellRFR, 0, 0, "*", 1)
        End If

        On Error GoTo 0

    End Sub

    '     ------------------------------------------------------------------------------------------------------
    '     Purpose :     Input data from SQLite
    '
    Public Sub ProcessSrcValues()

        If Count_S < 1 Then Return


        ' Only the first source entry's Used flag is checked.
        If Not Src_S(1).Used Then Exit Sub

        If src.n = 0 Then ReadSources("", "")

        CursorWait2Current()

        Dim i As Integer
        Dim acFldName As String
        Dim vntVals() As String

        MessBar(G_CurForm, Msg(1013, -1), 4) '  ( Шукаємо дані: )

        ' RFR is walked from 1, so element 0 is never read.
        For i = 1 To UBound(RFR)

            If RFR(i).Type = "S" Then

                ' SQL cells are keyed by tag, not by FN.
                acFldName = UCase(Trim(RFR(i).tag))

                If acFldName <> "" Then
                    vntVals = GetSrcValues(RFR(i))
                    ' A missing or empty result becomes one empty entry, so ProcessRecValues2
                    ' always gets an array.
                    If vntVals Is Nothing OrElse vntVals.Length = 0 Then
                        vntVals = New String(0) {}
                    End If
                    ProcessRecValues2(RFR(i), vntVals, "S", Nothing)
                End If
                ' Type is cleared even when the tag is blank, so each S cell is visited once per
                ' run.
                RFR(i).Type = "" ' do not process again
            End If
        Next i

        MessBar(G_CurForm, "", 4)
        CursorDefault2Current()

    End Sub

    Public Sub ProcessUdfValues()

        'Input data from UDF
        Dim i As Integer
        Dim acFldName As String
        Dim vntVal As String = ""
        Dim aVal As Double
        Dim isTimes As Boolean

        If Count_U = 0 Then
            Exit Sub
        Else
            If Not Src_U(1).Used Then
                Exit Sub
            End If
        End If

        On Error Resume Next

        CursorWait2Current()

        MessBar(G_CurForm, Msg(1013, -1), 4) '  ( Шукаємо дані: )

        For i = 1 To UBound(RFR)
            If RFR(i).Type = "U" Then
                ' Type is cleared before calculating, so a cell that fails under On Error Resume
                ' Next is not retried.
                RFR(i).Type = ""
                acFldName = UCase(Trim(RFR(i).FN))
                If acFldName <> "" Then
                    ' Any Times other than 1 turns the isTimes flag on.
                    isTimes = Not (RFR(i).Times = 1)
                    vntVal = ""
                    CalculateUDE("", "", acFldName, False, isTimes, vntVal, False, 0)
                    ' A result that does not parse as a number shows "*"; a blank FN shows "N".
                    If Not IsAppDbl(vntVal, aVal) Then
                        RFR(i).Addr.Value = "*"
                    Else
                        RFR(i).Addr.Value = aVal
                    End If
                Else
                    RFR(i).Addr.Value = "N"
                End If
            End If
        Next i

        On Error GoTo 0

        MessBar(G_CurForm, "", 4)
        CursorDefault2Current()

    End Sub

    ' -----------------------------------------------------------------------------------------------------
    '
    ' Purpose : Get values for day from external Excel sources
    '
    Public Sub ProcessExcValues()

        If Count_E < 1 Then
            Exit Sub
        End If

        GetDataXls()

        CursorWait2Current()

        Dim i As Integer
        Dim DayShift As Integer
        Dim Done As Boolean
        MessBar(G_CurForm, Msg(1013, -1), 4) ' "Шукаємо дані"
        ' This runs G_PeriodLen + 1 passes, with DayShift going from G_PeriodLen - 1 down to -1 (30
        ' days: 29 down to -1).
        For G_RepDay = 1 To G_PeriodLen + 1
            DayShift = G_PeriodLen - G_RepDay
            For i = 1 To UBound(RFR)
                If RFR(i).Type = "E" Then
                    If Not UnusedFunction(RFR(i).FN, G_RepDay) Then
                        ' A cell whose Cell field points to itself reads the source. Others copy
                        ' from the cell they point to.
                        If i = RFR(i).Cell Then
                            ProcessExcValues2(RFR(i).Type, RFR(i).No, i, DayShift, Dat_E, Done)
                        Else
                            CopyRefer(i, RFR(i).Cell)
                        End If
                    End If
                    ' Type is cleared on the first pass that sees the cell, so each E cell is
                    ' handled only at G_RepDay = 1, whether or not UnusedFunction skipped it.
                    RFR(i).Type = "" ' do not get data again
                End If
            Next i
        Next G_RepDay

        MessBar(G_CurForm, "", 4)
        CursorDefault2Current()

    End Sub

End Module
End Namespace
