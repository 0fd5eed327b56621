' Turns the stored record data for one report cell into display values, with helpers that work on
' the RFR cell table. ProcessExcValues2 picks a branch from the cell's function code FN. Most
' branches read a daily or hourly string from Dat_Riis, convert it with GetValueDbf, store it
' through SetValue1 with a day shift, and finish with CompareValues. Some codes write their own
' output and return early. GetCumulVect builds running totals from G_DailyArr2, CopyRefer copies a
' cell's value fields, and GetTaskIdx finds a named R-type entry. All of them share module-level
' state such as RFR, G_RepDay and G_PeriodLen.
Namespace Torlafen.Net
Partial Module M92_Report

    Public Sub ProcessExcValues2(SourceChr As String, PathIdx As Integer, iCell As Integer, DayShift As Integer, Dat_Riis As TypeDBF, Done As Boolean)
        Dim CumulArray As Object, val0 As Double
        Dim dumStr As String = ""

        Dim I As Integer, iFCell As Integer
        Dim iBas As Integer
        Dim SortTemp As Object = Nothing

        If Count_E < 1 Then Exit Sub

        EmptyValues(iCell)
        If Not InUse.E(1, iCell).FilledD Then Exit Sub
        iFCell = iCell
        Dim iRec As Long = InUse.E(1, iCell).TheRow 'ok
        Dim CalcEl As String = "E"
        val0 = 0.0

        Select Case RFR(iFCell).FN

            ' For these cumulative codes the string comes from HourlyCumul unless AN is set for
            ' the row, in which case it stays empty. The second Select then chooses the day shift.
            Case "RK", "RKV", "RSK", "RSKV", "SRK", "SRKV", "-SRK", "-SRKV",
                     "RRK", "RRKV", "-RRK", "-RRKV"
                If Not Dat_Riis.AN(iRec) Then
                    dumStr = HourlyCumul(SourceChr, 1, G_RepDay, iFCell, Dat_Riis.TH)
                Else
                    dumStr = ""
                End If

            ' These codes write a whole hourly vector through WriteData_VectTH, so no conversion,
            ' shift or comparison follows.
            Case "RR24", "RR24V", "SR24", "SR24V", "-RR24", "-RR24V", "-SR24", "-SR24V"
                WriteData_VectTH(SourceChr, 1, G_RepDay, iFCell, Dat_Riis.TH)
                Exit Sub

            Case "VALL", "DALL", "VMON", "DMON", "VPER", "DPER", "VNEW", "DNEW" 'NOT SO BAD BUT IT NEEDS A FAST DB
                Exit Sub

            Case "NP", "NP1" 'THIS PART IS OK
                ' Only the first report day builds the list, so the text is written once per
                ' period. Each period day adds either its daily value when BASIS is 0, or its 24
                ' hourly values.
                If G_RepDay = 1 Then
                    For I = 1 To G_PeriodLen
                        If src.BASIS(RFR(iFCell).No) = 0 Then
                            dumStr = Dat_Riis.TD(iRec, G_RepDay + I - 1)
                        Else
                            For iBas = 1 To 24
                                dumStr = Dat_Riis.TH(iRec, (G_RepDay + I - 2) * 24L - 1 + iBas)
                                ' Hours 1 to 23 are listed here; the last hour is listed below.
                                If iBas < 24 Then
                                    If dumStr = "" Then dumStr = "NULL"
                                    EnhanceList2(SortTemp, dumStr)
                                End If
                            Next iBas
                        End If
                        ' Blank values are listed as "NULL", so every day or hour adds an entry.
                        If dumStr = "" Then dumStr = "NULL"
                        EnhanceList2(SortTemp, dumStr)
                    Next I

                    SortList2(SortTemp, False)

                    ' NP joins every sorted entry as "row 1: row 0" with " > " between entries,
                    ' while NP1 keeps only the first sorted entry.
                    If Trim(RFR(iFCell).FN) = "NP" Then
                        dumStr = ""
                        For I = 0 To UBound(SortTemp, 2)
                            dumStr = dumStr & SortTemp(1, I) & ": " & SortTemp(0, I) & " > "
                        Next I
                    Else
                        dumStr = SortTemp(0, 0) & " > "
                    End If

                    If dumStr <> "" Then
                        ' Removes the trailing three-character " > " separator.
                        dumStr = Left(dumStr, Len(dumStr) - 3)
                        WVal(RFR(iFCell), 0, 0, dumStr, 1.0)
                    End If
                End If
                Exit Sub

            Case Else
                dumStr = Dat_Riis.TD(iRec, G_RepDay)
        End Select

        Select Case RFR(iFCell).FN
            ' Plus codes store with the caller's DayShift and minus codes with G_RepDay - 1.
            ' GetValueDbf runs only when AN is not set; otherwise val0 stays 0 while dumStr is
            ' still passed on.
            Case "+>RDA", "+>RDAV", "SRK", "SRKV", "+^RDA", "+^RDAV", "RRK", "RRKV"
                If Not Dat_Riis.AN(iRec) Then val0 = GetValueDbf(iFCell, dumStr)
                SetValue1(SourceChr, iFCell, val0, dumStr, DayShift)
            Case "->RDA", "->RDAV", "-SRK", "-SRKV", "-^RDA", "-^RDAV", "-RRK", "-RRKV"
                If Not Dat_Riis.AN(iRec) Then val0 = GetValueDbf(iFCell, dumStr)
                SetValue1(SourceChr, iFCell, val0, dumStr, G_RepDay - 1)
            Case "KSR", "KSRV", "KRR", "KRRV"
                If Not Dat_Riis.AN(iRec) Then val0 = GetValueDbf(iFCell, dumStr)
                SetValue1(SourceChr, iFCell, val0, dumStr, DayShift)
            Case "-KSR", "-KSRV", "-KRR", "-KRRV"
                If Not Dat_Riis.AN(iRec) Then val0 = GetValueDbf(iFCell, dumStr)
                SetValue1(SourceChr, iFCell, val0, dumStr, G_RepDay - 1)
            Case "RSO", "RSOV", "RSC1", "RSC1V", "RSC", "RSCV"
                ' When AN is set, the raw string is stored as is, with no conversion or
                ' comparison.
                If Not Dat_Riis.AN(iRec) Then
                    val0 = GetValueDbf(iFCell, dumStr)
                    SetValue1(SourceChr, iFCell, val0, dumStr, 0)
                    CompareValues(iFCell, 1)
                Else
                    RFR(iFCell).str = dumStr
                    RFR(iFCell).Attr = ""
                End If
                Exit Sub

            Case "ZL", "ZL1"
                ' ZL text is set only on the first report day; other days leave it untouched.
                If G_RepDay = 1 Then
                    RFR(iFCell).Txt = dumStr
                    RFR(iFCell).Attr = ""
                End If
                Exit Sub

            Case Else
                ' Codes that reach this branch are converted even when AN is set, and are stored
                ' with shift 0.
                val0 = GetValueDbf(iFCell, dumStr)
                SetValue1(SourceChr, iFCell, val0, dumStr, 0)
        End Select

        CompareValues(iFCell, 1)
    End Sub

    ''' <summary>
    ''' Running total over the period, stopping at the first blank day. For example, daily values 2,
    ''' 3, 5 give 2, 5, 10. Later slots stay empty, and if G_NonNum flags the cell, every slot stays
    ''' empty.
    ''' </summary>
    Public Function GetCumulVect(iCell As Integer) As Object
        Dim iCmp As Integer, series As Object, sum As Object = 0, res(G_PeriodLen - 1)
        For iCmp = 1 To G_PeriodLen
            series = G_DailyArr2(iCell, iCmp - 1)
            If series & "" = "" Then Exit For
            If Not G_NonNum(iCell) Then
                res(iCmp - 1) = sum + series
                sum = res(iCmp - 1)
            Else
                Exit For
            End If
        Next iCmp
        Return res
    End Function

    ''' <summary>
    ''' Only the value, string, attribute and count fields are copied; FN, Txt and the other fields
    ''' keep their own values.
    ''' </summary>
    Public Sub CopyRefer(iCurr As Integer, iPrev As Integer)
        RFR(iCurr).Dbl = RFR(iPrev).Dbl
        RFR(iCurr).str = RFR(iPrev).str
        RFR(iCurr).Attr = RFR(iPrev).Attr
        RFR(iCurr).Count = RFR(iPrev).Count
    End Sub


    ''' <summary>
    ''' Returns the match's position among R-type entries counted from StartAt, not its RFR index.
    ''' For example, with StartAt 3, R entries at 3, 5 and 6, and the match at 6, the result is 3.
    ''' With no match the result is StartAt - 1.
    ''' </summary>
    Public Function GetTaskIdx(StartAt As Integer, TheName As String) As Integer
        Dim I As Integer, iTask As Integer = 0
        GetTaskIdx = StartAt - 1
        For I = StartAt To UBound(RFR)
            If RFR(I).Type = "R" Then
                iTask += 1
                If UCase(RFR(I).tag & RFR(I).Mater) = UCase(TheName) Then
                    GetTaskIdx = iTask
                    Exit Function
                End If
            End If
        Next I
    End Function

End Module
End Namespace
