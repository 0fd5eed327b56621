' Checks whether a data source or text file fits the balance time step, and imports measured
' values into per-item arrays. IsTxtCompatible works out a text file's time step and passes it to
' IsTxtCompatible2. RunImport walks the item arrays and calls RunImport1 for each index.
' RunImport1 reads a value from a source (FromIdx 0), from history by tag (1) or from history by
' variable (2), runs it through IsProperValue2 and converts it to task units. RunImport2 runs
' afterwards and adjusts values whose master variable is at or below its minimum. The code shares
' the globals src, BDT, G_Stop and G_NoCalc, and writes problems to RF.LOG.
Option Explicit On
Imports System.Math
Imports System.IO
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.FileIO

Namespace Torlafen.Net
Partial Module M54_Import

    ''' <summary>
    ''' Returns True only when the source's time basis matches BDT.BalStep in minutes. For FMT 1 SQL
    ''' Server or MySQL sources, BASIS codes 0 to 5 map to 1440, 60, 30, 10, 6 and 5. For example,
    ''' BASIS 2 passes with BalStep 30 and fails with 60. A BASIS outside 0 to 5 falls through the
    ''' Select and returns True.
    ''' </summary>
    Function IsSourceCompatible(Idx As Integer) As Boolean
        IsSourceCompatible = False
        If src.FMT(Idx) = 1 And (src.src(Idx) = SourceTP.SQLServer Or src.src(Idx) = SourceTP.MySQLServer) Then
            Select Case src.BASIS(Idx)
                Case 0 : If Not BDT.BalStep = 1440 Then Exit Function
                Case 1 : If Not BDT.BalStep = 60 Then Exit Function
                Case 2 : If Not BDT.BalStep = 30 Then Exit Function
                Case 3 : If Not BDT.BalStep = 10 Then Exit Function
                Case 4 : If Not BDT.BalStep = 6 Then Exit Function
                Case 5 : If Not BDT.BalStep = 5 Then Exit Function
            End Select : Return True
        End If
        ' A narrow source stamps each row, and Excel and text sources are checked by their own
        ' readers, so any balance step fits them.
        If src.FMT(Idx) = SF_NARROW Or src.src(Idx) = SourceTP.Excel Or src.src(Idx) = SourceTP.Text Then Return True
        ' The step code is the first four characters of VTAB, trimmed. For example, "TM30" needs
        ' BalStep 30. Any code not listed returns False.
        Dim strStep As String : strStep = Trim(Left(src.VTAB(Idx), 4))
        Select Case strStep
            Case "TD", "TD31" : If Not BDT.BalStep = 1440 Then Exit Function
            Case "TH", "TM60" : If Not BDT.BalStep = 60 Then Exit Function
            Case "TM30" : If Not BDT.BalStep = 30 Then Exit Function
            Case "TM", "TM06" : If Not BDT.BalStep = 6 Then Exit Function
            Case Else : Exit Function
        End Select : Return True
    End Function

    ''' <summary>
    ''' FMT 0 files carry a timestamp in each row, and FMT 1 files carry times of day as header
    ''' columns. FMT 0 returns True when no step can be found: no header, fewer than three header
    ''' fields, no timestamp column, fewer than two non-empty lines or a single time. FMT 1 returns
    ''' False without header time columns. Any other FMT returns False. TimeStep receives the
    ''' derived step, or 0.
    ''' </summary>
    Function IsTxtCompatible(FMT As Integer, VCOL As String, strFile As String,
                             Optional ByRef TimeStep As Integer = Nothing) As Boolean
        Dim strLine As String : strLine = ""
        Dim strSeparator As String : strSeparator = ""
        Dim strTime() As String : ReDim strTime(-1)
        Dim strData() As String : ReDim strData(-1)
        Dim strHd() As String : ReDim strHd(-1)

        TimeStep = 0 : strSeparator = GetTxtSeparator(strFile)
        ReadHeaderLine(strFile, strHd, Nothing)

        Dim lngTm As Date, lngT1 As Date, lngT2 As Date : Dim blnTm As Boolean
        Dim Idx As Integer, nn As Integer, ntime As Integer, iCol As Integer, iTstep As Integer

        If FMT = 0 Then
            If strHd Is Nothing Then Return True
            If strHd.GetUpperBound(0) < 2 Then Return True ' miss3xDesctag

            ' strTime starts with one slot, so ntime = 0 after reading means nothing was added to
            ' it.
            ReDim strTime(0) : iCol = -1 : nn = 0

            Using reader As New StreamReader(strFile)
                Do : strLine = reader.ReadLine
                    If strLine IsNot Nothing Then
                        strLine = ReplaceCode(strLine.ToUpper, """", "").Trim
                        If Not strLine = "" Then nn = nn + 1
                        strData = strLine.Split(strSeparator.ToCharArray)
                        If nn = 2 Then
                            For Idx = 0 To strData.GetUpperBound(0)
                                lngTm = GetTimestamp(strData(Idx), blnTm)
                                If blnTm Then : iCol = Idx
                                    EnhanceVectorU(strTime, IsoDateTimeStr(lngTm))
                                    Exit For
                                End If
                            Next : If iCol < 0 Then Return True
                        ElseIf nn > 2 AndAlso iCol <= strData.GetUpperBound(0) Then
                            lngTm = GetTimestamp(strData(iCol), blnTm)
                            If blnTm Then EnhanceVectorU(strTime, IsoDateTimeStr(lngTm))
                        End If
                        ' Reading stops once the upper bound passes 3, which is enough times to
                        ' derive a step without reading the whole file.
                        If strTime.GetUpperBound(0) > 3 Then Exit Do
                    End If
                Loop Until reader.EndOfStream = True
            End Using

            If nn < 2 Then Return True
            ntime = strTime.GetUpperBound(0) : If ntime = 0 Then Return True

            ' Times are sorted first so GetTextDataStep works on ordered values.
            SortAndOrderVector(0, strTime)
            iTstep = GetTextDataStep(strTime, True)
            IsTxtCompatible = IsTxtCompatible2(iTstep)

        ElseIf FMT = 1 Then
            If strHd Is Nothing Then Return False
            If strHd.GetUpperBound(0) <= 0 Then Return False

            ntime = strHd.GetUpperBound(0)
            ' With one time column there is no difference to measure. A time equal to BDT.BalTime1
            ' from its 12th character gives BalStep, and midnight gives daily (1440). Any other
            ' time leaves iTstep 0, which IsTxtCompatible2 rejects.
            If ntime = 1 Then
                lngT1 = GetWinTime(strHd(1), blnTm)
                lngT2 = GetWinTime(Mid(BDT.BalTime1, 12), blnTm)
                If lngT1 = lngT2 Then : iTstep = BDT.BalStep
                ElseIf lngT1 = TimeSerial(0, 0, 0) Then : iTstep = 1440
                End If
            Else
                ' Pads single-digit hours, so "6:30" becomes "06:30" and sorts before "10:00" as
                ' text.
                For Idx = 1 To ntime : If InStr(strHd(Idx), ":") = 2 Then strHd(Idx) = "0" & strHd(Idx)
                Next
                SortAndOrderVector(1, strHd)
                iTstep = GetTextDataStep(strHd, False)
            End If
            IsTxtCompatible = IsTxtCompatible2(iTstep)
        End If
        TimeStep = iTstep
    End Function

    ''' <summary>
    ''' Accepts a step equal to BalStep or one that divides it evenly. With BalStep 60, step 15
    ''' gives (60\15)*15 = 60, so True. Step 25 gives 50, so False. Steps above BalStep and step 0
    ''' give False.
    ''' </summary>
    Function IsTxtCompatible2(TimeStep As Integer) As Boolean
        IsTxtCompatible2 = False
        If TimeStep > BDT.BalStep Then Exit Function
        If TimeStep = BDT.BalStep Then : Return True
        ElseIf TimeStep = 0 Then : Exit Function
        ElseIf TimeStep < BDT.BalStep Then
            Dim iTstep As Integer : iTstep = (BDT.BalStep \ TimeStep) * TimeStep
            Return iTstep = BDT.BalStep
        End If
    End Function

    ''' <summary>
    ''' Tries GetWinDateTime first, then falls back to general date parsing through IsDate and an
    ''' implicit conversion.
    ''' </summary>
    Function GetTimestamp(strTimestamp As String, ByRef Success As Boolean) As Date
        GetTimestamp = GetWinDateTime(strTimestamp, Success)
        If Not Success Then
            If IsDate(strTimestamp) Then : Success = True
                GetTimestamp = strTimestamp
            End If
        End If
    End Function

    ''' <summary>
    ''' Every array passed in must have at least UBound(SrcID)+1 entries. Changed, SrcError and
    ''' TagError collect results across all items. TagError is reset here, while SrcError and
    ''' Changed are not.
    ''' </summary>
    Sub RunImport(FromIdx As Integer, ImpTime2 As String, SrcID() As String, ByRef TagNm() As String,
                  RatePos() As Integer, ConcPos() As Integer, VarTP() As String,
                  ByRef Tp() As String, ByRef MValue() As Double, ByRef MError() As Double,
                  ByRef MUnit() As String, ByRef MinVal() As String, LastVal() As String,
                  blnStop As Boolean, ByRef Changed As Boolean, ByRef SrcError As Boolean,
                  ByRef TagError As Boolean, Optional Frm As Form = Nothing)
        Dim Idx As Integer : TagError = False
        If FromIdx = 0 Then
            ' The source list is loaded on demand when it is empty.
            If src.n = 0 Then ReadSources("", "")
            ' Idx is still 0 here, so only the first item is tested for an empty source and tag.
            If SrcID(0) = "" And TagNm(Idx) = "" Then Exit Sub
        End If

        For Idx = 0 To UBound(SrcID)
            APP_DoEvents()
            If Not IsNothing(Frm) AndAlso Frm.Name = "frmImp2" Then
                Imp2_ProgressBar(Idx + 1, SrcID.GetUpperBound(0) + 1)
            Else : GUI_ProgressBar(Frm, Idx + 1, SrcID.GetUpperBound(0) + 1)
            End If

            ' Tp(Idx) and MError(Idx) are passed for every item; in history case 2, RunImport1 writes
            ' the read type and error into the item's own entry.
            RunImport1(FromIdx, ImpTime2, SrcID(Idx), TagNm(Idx), RatePos(Idx), ConcPos(Idx), VarTP(Idx),
                       Tp(Idx), MValue(Idx), MError(Idx), MUnit(Idx), MinVal(Idx),
                       LastVal(Idx), blnStop, Changed, SrcError, TagError, Tp(Idx), MError(Idx))

            APP_DoEvents()
            ' blnStop is passed by value and keeps its starting value. When it is set, the first
            ' RunImport1 call returns at once and the loop ends after that call. G_Stop can stop
            ' the run between items.
            If blnStop Then Exit Sub
            If G_Stop Then Exit Sub

            ' For history imports on an OLE history database without an SQL server,
            ' CloseHistory(True) runs after every 10th item (Idx 9, 19, ...). If history is not
            ' open afterwards, the code beeps.
            If FromIdx > 0 Then
                If SQL.HServer = "" Then
                    If Not IsNothing(HDB.Ole) Then
                        If (Idx + 1) Mod 10 = 0 Then
                            CloseHistory(True)
                            If Not IsHistOpen() Then ErrBeep()
                        End If
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Tp0 and MError0 receive the same array entries as Tp and MError in RunImport, so writes to
    ''' them in case 2 change the item's own type and error.
    ''' </summary>
    Sub RunImport1(FromIdx As Integer, ImpTime2 As String,
                   SrcID As String, ByRef TagNm As String, RatePos As Integer, ConcPos As Integer,
                   VarTP As String, ByRef Tp As String, ByRef MValue As Double, ByRef MError As Double,
                   ByRef MUnit As String, ByRef MinVal As String, LastVal As String,
                   blnStop As Boolean, ByRef Changed As Boolean, ByRef SrcError As Boolean,
                   ByRef TagError As Boolean, ByRef Tp0 As String, ByRef MError0 As Double)
        APP_DoEvents() : If blnStop OrElse G_Stop Then Exit Sub
        Dim SrcIdx As Integer, WrkRatePos As Integer : Dim SkipVal As Boolean, TagErr As Boolean, ReadOK As Boolean, QualFlg As Boolean
        Dim lngTime As Date, MValue1 As Double, MValue2 As Double, MError2 As Double, NewMValue As Double

        Dim strPrefix As String : strPrefix = ""
        Dim strVarDesc As String : strVarDesc = ""
        Dim strHEx As String : strHEx = ""
        Dim SrcMess As String : SrcMess = ""

        Dim WrkVarTP As String : WrkVarTP = ""
        Dim WrkVal As String : WrkVal = ""
        Dim WrkUnit As String : WrkUnit = ""

        Dim ImpTime1 As String, DayMess As String
        Dim LogMess As String : LogMess = ""

        ' ImportMess fills DayMess, strVarDesc, WrkVarTP and WrkRatePos. Case 2 and the log
        ' messages use these.
        ImportMess(FromIdx, SrcID, VarTP, TagNm, RatePos, ConcPos, ImpTime2, DayMess, strVarDesc, WrkVarTP, WrkRatePos)

        strPrefix = GetVariable(VarTP, RatePos, ConcPos)
        DayMess = strPrefix & "; " & DayMess
        ' Only the first 16 characters of ImpTime2 form the read time.
        ImpTime1 = Left(ImpTime2, 16)
        lngTime = GetWinDateTime(ImpTime1, ReadOK)
        TagErr = False : LogMess = ""
        ' "?" marks an item without a source. It goes straight to ExitRead, where a missing value
        ' gets logged.
        If SrcID = "?" Then GoTo ExitRead
        ' With G_NoCalc set, the code checks that the source or the history is available before
        ' reading.
        If G_NoCalc Then
            If FromIdx = 0 Then
                If Not IsSourceAvailable(SrcID, lngTime, LogMess, SrcMess) Then GoTo ExitRead
            Else : If Not IsHistPresent("") Then GoTo ExitRead
            End If
        End If
        Dim MinValue As String : MinValue = MinVal ' from task!
        ' IsLast is True whenever LastVal is non-empty, and it is passed to every reader.
        Dim LastV As String : LastV = LastVal : Dim IsLast As Boolean : IsLast = Not LastV = ""
        Select Case FromIdx
            Case 0
                SrcIdx = GetVectorIdx(1, SrcID, src.ID)
                ' An unknown source ID sets SrcError and logs message 1158.
                If SrcIdx < 1 Then LogMess = DayMess & Msg(1158, -1) : SrcError = True : GoTo ExitRead
                ' A failed tag read clears the value, sets TagErr and writes the log line at once.
                If Not IsValueImported(SrcIdx, TagNm, lngTime, IsLast, False, "AVG", WrkVal, Nothing) Then
                    WrkVal = "" : TagErr = True
                    LogMess = DayMess & Msg(1001, -1) & " '" & TagNm & "' " & Msg(488, -1)
                    AppendToFile(RF.LOG, LogMess)
                End If
                ' A source import keeps the item's own type and unit.
                WrkVarTP = VarTP : WrkUnit = MUnit
            Case 1
                ' An empty value counts as missing, just like a failed read.
                If Not IsHistValueRead_Tag4(TagNm, lngTime, IsLast, "MVAL", WrkVarTP, WrkVal, WrkUnit, "") OrElse WrkVal = "" Then
                    MissingMess(DayMess, strVarDesc, LogMess, MValue, TagErr)
                    GoTo ExitRead
                End If
            Case 2
                Dim NewTp As String : NewTp = ""
                ' Case 2 tries "RVAL" first and falls back to "MVAL" when that read fails or
                ' returns nothing.
                SkipVal = Not IsHistValueRead_Var4(WrkVarTP, WrkRatePos, ConcPos, lngTime, IsLast, "", "RVAL", NewTp, WrkVal, WrkUnit, strHEx)
                If SkipVal OrElse WrkVal = "" Then
                    SkipVal = Not IsHistValueRead_Var4(WrkVarTP, WrkRatePos, ConcPos, lngTime, IsLast, "", "MVAL", NewTp, WrkVal, WrkUnit, strHEx)
                End If
                If SkipVal OrElse WrkVal = "" Then
                    MissingMess(DayMess, strVarDesc, LogMess, MValue, TagErr) : GoTo ExitRead
                Else : If NewTp = ValTP.f Then strHEx = ""
                    Tp0 = NewTp
                    If IsAppDbl(strHEx, MError2) Then MError0 = MError2
                End If
            Case Else : ErrBeep()
        End Select

        ' On failure with G_NoCalc off, the code jumps to ExitRead. With G_NoCalc on, it carries
        ' on to unit conversion.
        If Not IsProperValue2(WrkVal, MinValue, WrkVarTP, Tp, DayMess, strVarDesc, TagNm, WrkUnit, MValue, MValue1, TagErr, LogMess, QualFlg) Then
            If Not G_NoCalc Then SaveDebug("Tag '" & TagNm & "': improper value " & WrkVal & " " & WrkUnit) : GoTo ExitRead
            If IsValMissing(MValue) Then SaveDebug("Tag '" & TagNm & "': missing value")
        End If

        ' Changed is set only when the converted value differs from the value held before.
        NewMValue = RecalcToTaskUnits(WrkVarTP, WrkUnit, MValue1, RatePos)
        If IsNonZero(NewMValue - MValue) Then Changed = True
        MValue = NewMValue : MUnit = WrkUnit
        ' A numeric minimum is converted into the same units and written back as trimmed text.
        If IsAppDbl(MinValue, MValue2) Then
            MValue2 = RecalcToTaskUnits(WrkVarTP, WrkUnit, MValue2, RatePos)
            MinVal = Trim(Str(MValue2))
        End If
' Every path ends here. A missing value without an earlier tag error logs message 1611. TagError
' in the caller is only ever set, never cleared.
ExitRead: If Not TagErr And IsValMissing(MValue) Then LogMess = DayMess & strVarDesc & Msg(1611, -1) : TagErr = True
        If Not LogMess = "" Then AppendToFile(RF.LOG, LogMess)
        If TagErr Then TagError = True
    End Sub

    ''' <summary>
    ''' Builds a key per item, finds the master variables among those keys and flags each master
    ''' whose value is at or below its minimum. Each item whose master is flagged and whose value is
    ''' present then goes through ImproveZeroGuess and ApplyMasterValue, with a log text.
    ''' </summary>
    Sub RunImport2(FromIdx As Integer, SrcID() As String, TagNm() As String, RatePos() As Integer, ConcPos() As Integer,
                   VarTP() As String, Tp() As String, MinVal() As String, MasterTag() As String, ByRef MValue() As Double)
        Dim VIdx As Integer, Idx As Integer : Dim strLE As String : Dim strTagMaster As String
        Dim strVarDesc As String : strVarDesc = "" : Dim strDayMess As String : strDayMess = ""
        Dim MinValue As String : MinValue = "" : Dim MinValueD As Double : Dim IsError() As Boolean : ReDim IsError(-1)

        Dim strTVar() As String : ReDim strTVar(-1) : Dim strTVal As String : strTVal = "" : Dim strTVals() As String : ReDim strTVals(-1)
        ListOfMasterVariables(MasterTag, strTVar)
        If strTVar.Length = 0 Then Exit Sub
        If strTVar(0) = "" Then Exit Sub

        For Idx = 0 To TagNm.GetUpperBound(0)
            If ConcPos(Idx) = 0 Then
                ' For example, VarTP "X" with RatePos 3 gives "[X<3>]", and with ConcPos 2 it
                ' gives "[X<3:2>]". Trim removes the leading space that Str adds.
                strTVal = "[" & VarTP(Idx) & "<" & Trim(Str(RatePos(Idx))) & ">]"
            Else : ErrBeep() : strTVal = "[" & VarTP(Idx) & "<" & Trim(Str(RatePos(Idx))) & ":" & Trim(Str(ConcPos(Idx))) & ">]"
            End If
            EnhanceVector(strTVals, strTVal)
        Next

        ' IsError is indexed like strTVar. A master not found among the items stays False.
        ReDim IsError(UBound(strTVar))
        For Idx = 0 To UBound(strTVar)
            VIdx = GetVectorIdx(0, strTVar(Idx), strTVals)
            If VIdx >= 0 Then
                MinValue = Trim(MinVal(VIdx) & "") : If IsAppDbl(MinValue, MinValueD) Then
                    ' A value of 0.0 with a minimum of 0.5 is flagged. Masters with a non-numeric
                    ' minimum are never flagged.
                    If IsLEZero(MValue(VIdx) - MinValueD) Then IsError(Idx) = True
                End If
            End If
        Next

        For Idx = 0 To TagNm.GetUpperBound(0)
            ' The master reference is normalised with UpdateStrmSymbol and ConvertReferences so it
            ' can match entries in strTVar.
            strTagMaster = Trim(MasterTag(Idx) & "") : strTagMaster = UpdateStrmSymbol(strTagMaster, True)
            If Not strTagMaster = "" Then
                strTagMaster = ConvertReferences(strTagMaster, True)
                VIdx = GetVectorIdx(0, strTagMaster, strTVar)
                If VIdx >= 0 Then
                    If IsError(VIdx) Then
                        If Not IsValMissing(MValue(Idx)) Then
                            ImproveZeroGuess(VarTP(Idx), Tp(Idx), "", MValue(Idx))
                            ' Items marked "?" have no source, so the message is built from the
                            ' balance interval and the item description.
                            If Not TagNm(Idx) = "?" Then : ImportMess(FromIdx, SrcID(Idx), VarTP(Idx), TagNm(Idx), RatePos(Idx), ConcPos(Idx), BDT.BalTime2, strDayMess, strVarDesc, "", 0)
                            Else : strDayMess = GetBalInterval2(BDT.BalTime2) & "; " : strVarDesc = GetItemDesc(VarTP(Idx), RatePos(Idx), ConcPos(Idx)) & "; "
                            End If
                            strLE = strDayMess & Msg(2127, -1) & MasterTag(Idx) & ";" & vbCrLf & Space(9) & strVarDesc
                            If Not TagNm(Idx) = "?" Then
                                ApplyMasterValue(VarTP(Idx), Tp(Idx), strLE, MValue(Idx))
                            Else : ApplyMasterValue(VarTP(Idx), "", strLE, MValue(Idx))
                            End If
                        End If
                    End If
                End If
            End If
        Next
    End Sub

End Module
End Namespace
