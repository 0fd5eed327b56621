' Runs one report pass. RunReport resets the shared source, cell-reference and daily arrays and
' derives the period globals from the two timestamps. It then calls template processing, data
' collection, writing, temp cleanup and saving in a fixed order, and shrinks the arrays again
' afterwards. ProcessTemp prepares each selected report group, and CollectData sizes the daily
' table from RFR before running the date pass and then the value passes. ProcessDates fills
' date-type entries and blanks their type so WriteData skips them, leaving only E, S and R entries
' to be written.
Option Strict Off
Option Explicit On

Imports System.IO
Imports Excel = Microsoft.Office.Interop.Excel
Namespace Torlafen.Net
Partial Module M92_Report


    ''' <summary>
    ''' Matching ignores case and surrounding spaces, so " dmon " counts as in use; any other code,
    ''' including an empty one, gives False.
    ''' </summary>
    Function DateInUse(TheFunction As String) As Boolean
        Dim Out As Boolean = False
        Select Case UCase(Trim(TheFunction))
            Case "DALL", "DMON", "DPER", "DNEW"
                Out = True
        End Select
        DateInUse = Out
    End Function

    ''' <summary>
    ''' Step order matters. CollectData sizes G_DailyArr2 from whatever RFR holds after ProcessTemp,
    ''' and WriteData reads what CollectData and ProcessDates stored.
    ''' </summary>
    Sub RunReport(BegDate24 As Date, EndDate24 As Date, TheCount As Integer)
        ReDim InUse.E(1, 0)
        ReDim InUse.s(1, 0)
        ReDim InUse.R(1, 0)
        ReDim InUse.U(1, 0)
        ReDim Src_E(1)
        ReDim Src_S(1)
        ReDim Src_R(1)
        ReDim Src_U(1)
        ' Element 1 is reset explicitly so a leftover Used flag from a previous run cannot carry
        ' over.
        Src_E(1).Used = False
        ReDim RFR(0)
        RFR(0).Initialize()
        ReDim G_DailyArr2(0, 0)
        ReDim G_NonNum(0)
        ReDim Pass(0)
        Pass(0) = ""
        G_PeriodStart24 = BegDate24
        G_PeriodEnd24 = EndDate24
        ' A date-only end has hour 0, so it is widened to 23:00 of that day. The hourly date rows
        ' then cover the whole final day.
        If Hour(G_PeriodEnd24) = 0 Then G_PeriodEnd24 = G_PeriodEnd24.AddHours(23)
        G_PeriodStart = DateSerial(Year(BegDate24), Month(BegDate24), BegDate24.Day)
        G_PeriodEnd = DateSerial(Year(EndDate24), Month(EndDate24), EndDate24.Day)
        ' The day count is inclusive: start and end on the same day give 1, and consecutive days
        ' give 2. An end before the start is clamped to 1 here.
        G_PeriodLen = DateDiff("d", G_PeriodStart, G_PeriodEnd) + 1
        If G_PeriodLen < 1 Then G_PeriodLen = 1
        Count_R = 0 : Count_S = 0 : Count_E = 0 : Count_U = 0
        gstrUserName = USR.ID
        CloseWBooks(G_Excel)
        ProcessTemp(TheCount)
        CollectData()
        RefreshForm(G_CurForm)
        WriteData()
        ClearTemp()
        RefreshForm(G_CurForm)
        MessBar(G_CurForm, "", 4)
        SaveRepGroups()
        ErrGroupSave()
        ReDim RFR(0)
        ReDim G_DailyArr2(0, 0)
        ReDim G_NonNum(0)
        ReDim Src_R(1)
        ReDim Src_S(1)
        ReDim Src_E(1)
        ReDim Src_U(1)
        Src_E(1).Used = False
        ' Outer bounds drop to 0 after the run, unlike the bound of 1 used at the start.
        ReDim InUse.E(0, 0)
        ReDim InUse.s(0, 0)
        ReDim InUse.R(0, 0)
        ReDim InUse.U(0, 0)
    End Sub

    ''' <summary>
    ''' G_GroupName is read from index 1, while G_SelGroup and the G_Books0 list are zero-based,
    ''' hence I - 1 throughout.
    ''' </summary>
    Sub ProcessTemp(ByVal TheCount As Integer)
        Dim I As Integer, iCur As Integer, sError As String
        Dim Ok As Boolean, C_Name As String
        CursorWait2Current()
        For I = 1 To UBound(G_GroupName)
            If G_SelGroup(I - 1) Then
                G_SeriousErr = False
                ' The group being processed is highlighted in the book list while it is worked on,
                ' then unhighlighted below.
                If G_CurForm IsNot Nothing Then G_Books0.SetSelected(I - 1, True)
                ' The template path is checked inside the loop, so a missing path reports one
                ' message per selected group.
                If Not PathPresent(G_PathToXltAct) Then
                    sError = Msg(1923, -1) & " '" & G_PathToXltAct & "'"
                    MessInfo(sError, MsgBoxStyle.Exclamation)
                Else
                    C_Name = G_GroupName(I) & ".XLSX"
                    MessBar(G_CurForm, Msg(1927, -1) & " " & C_Name & " ...", 4)
                    G_Template = G_GroupName(I)
                    If IsRepGroupOpen(I) Then
                        ' The most recent entry of G_NewRepGroup is taken as the group just
                        ' opened.
                        iCur = UBound(G_NewRepGroup)
                        G_SelGroupName(I) = UCase(G_NewRepGroup(iCur).Name)
                        UnprotectSheets(G_NewRepGroup(iCur), GetPass(0, True), Ok)
                        If Ok Then
                            MessBar(G_CurForm, Msg(1920, -1) & " " & C_Name & " ...", 4)
                            Ref_Apply()
                        Else
                            sError = Msg(1917, -1) & " " & C_Name & " " & Msg(1931, -1) & vbCr & Msg(1932, -1)
                            MessInfo(sError, MsgBoxStyle.Exclamation)
                        End If
                    Else
                        ' Groups that could not be opened are deselected, so the final list
                        ' refresh shows them unselected.
                        G_SelGroup(I - 1) = False
                    End If
                End If
                If G_CurForm IsNot Nothing Then G_Books0.SetSelected(I - 1, False)
            End If
        Next I
        MessBar(G_CurForm, "", 4)
        CursorDefault2Current()
        If IsNothing(G_CurForm) = False Then
            ' The sheet list is cleared only when more than one run is counted.
            If TheCount > 1 Then G_Sheets0.Items.Clear()
            For I = 1 To UBound(G_GroupName)
                G_Books0.SetSelected(I - 1, G_SelGroup(I - 1))
            Next I
            G_CurForm.Refresh()
        End If
    End Sub

    Sub CollectData()
        CursorWait2Current()
        G_RepDay = 1
        ' The length is recomputed without the clamp used in RunReport, so an end before the start
        ' leaves it at 0 or below and collection stops with nothing allocated.
        G_PeriodLen = DateDiff("d", G_PeriodStart, G_PeriodEnd) + 1
        If G_PeriodLen < 1 Then Exit Sub
        ' Stock day indices: the first is fixed at 2 and the cumulative one is one past the period
        ' length, e.g. 8 for a 7-day period.
        G_StockDayOne = 1 + 1
        G_StockDayCum = G_PeriodLen + 1
        ' One row per RFR entry and one zero-based column per day of the period.
        ReDim G_DailyArr2(UBound(RFR), G_PeriodLen - 1)
        ReDim G_NonNum(UBound(RFR))
        ProcessDates()
        ProcessRecValues()
        ProcessSrcValues()
        ProcessUdfValues()
        ProcessExcValues()
        MessBar(G_CurForm, "", 4)
        ' After all passes the per-source tables are shrunk to single elements so period-sized
        ' data is not kept.
        ReDim Dat_E.TD(0, 0)
        ReDim Dat_E.AN(0)
        ReDim Dat_E.Miss(0)
        ReDim Dat_S.TD(0, 0)
        ReDim Dat_S.TH(0, 0)
        ReDim Dat_S.AN(0)
        ReDim Dat_S.Miss(0)
        ReDim Dat_R.TD(0, 0)
        ReDim Dat_R.TH(0, 0)
        ReDim Dat_R.AN(0)
        ReDim Dat_R.Miss(0)
        ReDim Dat_U.TD(0, 0)
        ReDim Dat_U.TH(0, 0)
        ReDim Dat_U.AN(0)
        ReDim Dat_U.Miss(0)
    End Sub

    ''' <summary>
    ''' Each entry of type "D" is written through WVal with a row offset, a column offset and a
    ''' value. In the codes, "+" means ascending and "-" descending, "&gt;" runs across columns and
    ''' "^" down rows. DP is one value per day, DP24 is hourly over the whole period and DD24 is
    ''' hourly over the last day only.
    ''' </summary>
    Public Sub ProcessDates()
        Dim iR As Integer, w As Integer
        Dim iC As Integer, iH As Integer, iV As Integer
        Dim B1 As Integer = Hour(G_PeriodStart24)
        Dim B As Integer, E As Integer
        Dim T2 As Integer = B1
        Dim DTS As Date
        CursorWait2Current()
        MessBar(G_CurForm, Msg(1013, -1), 4)
        ' Any failure in a WVal call or date calculation is skipped silently and the loop goes on
        ' to the next cell or entry.
        On Error Resume Next
        For iR = 1 To UBound(RFR)
            With RFR(iR)
                If .Type = "D" Then
                    ' Blanking the type makes WriteData skip this entry later.
                    .Type = ""
                    B = 1 : E = 24
                    Select Case .FN
                        Case "USER" : Call WVal(RFR(iR), 0, 0, gstrUserName, 1)
                        Case "DR" : Call WVal(RFR(iR), 0, 0, Now.Date, 1)
                        ' Period start: with length 3, this is the end date minus 2 days.
                        Case "DPO" : Call WVal(RFR(iR), 0, 0, G_PeriodEnd.AddDays(-G_PeriodLen + 1), 1)
                        Case "DPC" : Call WVal(RFR(iR), 0, 0, G_PeriodEnd, 1)
                        Case "DPC+1" : Call WVal(RFR(iR), 0, 0, G_PeriodEnd.AddDays(1), 1)
                        Case "DPL" : Call WVal(RFR(iR), 0, 0, G_PeriodLen, 1)
                        ' This writes straight to the cell rather than through WVal, and "N" marks
                        ' an empty balance time.
                        Case "BTS" : If BDT.BalTime2 <> "" Then .Addr.Value = GetBalInterval2(BDT.BalTime2) Else .Addr.Value = "N"
                        Case "+>DP"
                            ' Column 0 holds the period start and the last column holds the end
                            ' date; e.g. with length 3, columns 0, 1 and 2 get start, start+1 and
                            ' end.
                            For iC = 1 To G_PeriodLen : Call WVal(RFR(iR), 0, iC - 1, G_PeriodEnd.AddDays(-G_PeriodLen + iC), 1) : Next iC
                        Case "->DP"
                            For iC = 1 To G_PeriodLen : Call WVal(RFR(iR), 0, iC - 1, G_PeriodEnd.AddDays(1 - iC), 1) : Next iC
                        Case "+^DP"
                            For iC = 1 To G_PeriodLen : Call WVal(RFR(iR), iC - 1, 0, G_PeriodEnd.AddDays(-G_PeriodLen + iC), 1) : Next iC
                        Case "-^DP"
                            For iC = 1 To G_PeriodLen : Call WVal(RFR(iR), iC - 1, 0, G_PeriodEnd.AddDays(1 - iC), 1) : Next iC
                        Case "+>DP24"
                            ' iV counts hours from midnight of the first day, and subtracting the
                            ' start hour T2 puts the first written hour in column 0. With start
                            ' hour 6, end hour 23 and length 2, day 1 fills columns 0 to 17 (06:00
                            ' to 23:00) and day 2 fills columns 18 to 41.
                            For w = 1 To G_PeriodLen : B = 1 : E = 24
                                If w = 1 Then B = B1 + 1
                                If w = G_PeriodLen Then E = Hour(G_PeriodEnd24) + 1
                                DTS = G_PeriodEnd.AddDays(-G_PeriodLen + w)
                                For iH = B To E
                                    iV = (w - 1) * 24 + iH - 1
                                    Call WVal(RFR(iR), 0, iV - T2, _
                                          IsoDateTimeStr(DTS.AddHours(iH - 1)), 1)
                                Next iH
                            Next w
                        Case "->DP24"
                            For w = 1 To G_PeriodLen : B = 1 : E = 24
                                If w = 1 Then B = B1 + 1
                                If w = G_PeriodLen Then E = Hour(G_PeriodEnd24) + 1
                                For iH = B To E
                                    iV = (w - 1) * 24 + iH - 1
                                    ' Same cells as the ascending case, but counting back from the
                                    ' end timestamp, so column 0 holds the end hour.
                                    Call WVal(RFR(iR), 0, iV - T2, _
                                          IsoDateTimeStr(G_PeriodEnd24.AddHours(T2 - iV)), 1)
                                Next iH
                            Next w
                        Case "+^DP24"
                            For w = 1 To G_PeriodLen : B = 1 : E = 24
                                If w = 1 Then B = B1 + 1
                                If w = G_PeriodLen Then E = Hour(G_PeriodEnd24) + 1
                                DTS = G_PeriodEnd.AddDays(-G_PeriodLen + w)
                                For iH = B To E
                                    iV = (w - 1) * 24 + iH - 1
                                    Call WVal(RFR(iR), iV - B1, 0, _
                                          IsoDateTimeStr(DTS.AddHours(iH - 1)), 1)
                                Next iH
                            Next w
                        Case "-^DP24"
                            For w = 1 To G_PeriodLen : B = 1 : E = 24
                                If w = 1 Then B = B1 + 1
                                If w = G_PeriodLen Then E = Hour(G_PeriodEnd24) + 1
                                DTS = G_PeriodEnd24.AddDays(1 - w)
                                For iH = B To E
                                    iV = (w - 1) * 24 + iH - 1
                                    Call WVal(RFR(iR), iV - B1, 0, _
                                          IsoDateTimeStr(G_PeriodEnd24.AddHours(B1 - iV)), 1)
                                Next iH
                            Next w
                        Case "+>DD24"
                            E = Hour(G_PeriodEnd24) + 1
                            ' Over several days B stays 1 from the per-entry reset, so the row
                            ' starts at midnight of the last day. A single day starts at the start
                            ' hour instead: start 8 and end 17 give columns 0 to 9 holding 08:00
                            ' to 17:00.
                            If G_PeriodLen = 1 Then B = T2 + 1
                            For iH = B To E
                                Call WVal(RFR(iR), 0, iH - B, IsoDateTimeStr(G_PeriodEnd.AddHours(iH - 1)), 1)
                            Next iH
                        Case "->DD24"
                            E = Hour(G_PeriodEnd24) + 1
                            If G_PeriodLen = 1 Then B = T2 + 1
                            For iH = B To E
                                ' Column 0 holds the end timestamp and each later column is one
                                ' hour earlier.
                                Call WVal(RFR(iR), 0, iH - B, IsoDateTimeStr(G_PeriodEnd24.AddHours(B - iH)), 1)
                            Next iH
                        Case "+^DD24"
                            E = Hour(G_PeriodEnd24) + 1
                            If G_PeriodLen = 1 Then B = B1 + 1
                            For iV = B To E
                                Call WVal(RFR(iR), iV - B, 0, IsoDateTimeStr(G_PeriodEnd.AddHours(iV - 1)), 1)
                            Next iV
                        Case "-^DD24"
                            E = Hour(G_PeriodEnd24) + 1
                            If G_PeriodLen = 1 Then B = B1 + 1
                            For iV = B To E
                                Call WVal(RFR(iR), iV - B, 0, _
                                          IsoDateTimeStr(G_PeriodEnd24.AddHours(B - iV)), 1)
                            Next iV
                        Case Else
                            ' Codes not matched above reach the inner Case Else on the first pass,
                            ' write "*" at offset 0,0 and leave the loop. This leaves the shared
                            ' G_RepDay at 1.
                            For G_RepDay = 1 To G_PeriodLen
                                iC = G_PeriodLen - G_RepDay
                                Select Case .FN
                                    Case "+>DP" : Call WVal(RFR(iR), 0, iC, G_PeriodEnd.AddDays(1 - G_RepDay), 1)
                                    Case "->DP" : Call WVal(RFR(iR), 0, iC, G_PeriodStart.AddDays(G_RepDay - 1), 1)
                                    Case "+^DP" : Call WVal(RFR(iR), iC, 0, G_PeriodEnd.AddDays(1 - G_RepDay), 1)
                                    Case "-^DP" : Call WVal(RFR(iR), iC, 0, G_PeriodStart.AddDays(G_RepDay - 1), 1)
                                    Case Else : Call WVal(RFR(iR), 0, 0, "*", 1)
                                        Exit For
                                End Select
                            Next G_RepDay
                    End Select
                End If
            End With
        Next iR
        On Error GoTo 0
        MessBar(G_CurForm, "", 4)
        CursorDefault2Current()
    End Sub

    Public Sub WriteData()
        Dim iR As Integer, sPrevBook As String
        CursorWait2Current()
        sPrevBook = ""
        For iR = 1 To UBound(RFR)
            ' The status bar is updated per entry from its template name, with sPrevBook passed
            ' alongside.
            MessBar_Set(UCase(RFR(iR).Template), sPrevBook, Msg(1933, -1))
            Select Case RFR(iR).Type
                Case "D", ""
                ' Any type not listed, such as "U", gets no write here. The -1, -1 shifts are
                ' passed unchanged to WriteData_ESR.
                Case "E", "S", "R"
                    Call WriteData_ESR(iR, -1, -1)
            End Select
        Next iR
        CursorDefault2Current()
    End Sub

    ''' <summary>
    ''' Lets a caller write one entry with its own shifts. E, S and R share WriteData_ESR, and other
    ''' types are ignored.
    ''' </summary>
    Public Sub WriteData_Any(iCell As Integer, ShiftVert As Integer, ShiftHoriz As Integer)
        Select Case RFR(iCell).Type
            Case "E" : Call WriteData_ESR(iCell, ShiftVert, ShiftHoriz)
            Case "S" : Call WriteData_ESR(iCell, ShiftVert, ShiftHoriz)
            Case "R" : Call WriteData_ESR(iCell, ShiftVert, ShiftHoriz)
        End Select
    End Sub

End Module
End Namespace
