' Reads measured values for a tag from several sources: text exports cached per source index in
' TSRC, single-row queries over OleDb or Oracle, and a late-bound PHD object. It also lists OPC
' and LIMS tags and drives an automatic import, calculation and export run. ReadTXTValCpt always
' calls ReadTxtArray first, which reloads a source's table only when the day changes, and then
' looks the tag up in FirstCol and the times in FirstRow. IsAutoRunOK empties TSRC before and
' after the import, so cached text tables never outlive one run. BDT is copied to and from
' BDT_Prev around the calculation so that a failed run can be rolled back.
Imports System.Data.OleDb
Imports Oracle.ManagedDataAccess.Client
Imports Microsoft.Win32
Imports System.IO

Namespace Torlafen.Net
Partial Module M54_Import
    ''' <summary>
    ''' Returns the value in strMVal and its status in blnSuccess. It first takes the exact value at
    ''' the time of the period end (or start), or with blnLastVal the latest usable value. When the
    ''' file's step differs from BDT.BalStep but is compatible, that value is then replaced by the
    ''' average over the period.
    ''' </summary>
    Sub ReadTXTValCpt(ByVal Idx As Integer, ByVal TheTag As String, ByVal DTM2 As Date, ByVal blnLastVal As Boolean,
                        ByVal AgrFun As String, ByRef strMVal As String, ByRef blnSuccess As Boolean)
        'read AspenTech InfoPlus text export from array
        Dim strDTM2 As String
        Dim DTM1 As Date, DTM3 As Date, DTM4 As Date
        Dim I As Integer, T1 As Integer, T2 As Integer
        Dim ArrSize As Integer
        Dim strVal As String, dblVal As Double

        blnSuccess = False : strMVal = ""
        ' UBound throws when TSRC has never been dimensioned, so one slot is created to let
        ' ReadTxtArray take UBound safely.
        Try
            ArrSize = UBound(TSRC) 'offline
        Catch ex As Exception
            ReDim TSRC(0)
        End Try

        DTM1 = GetBegDtm(DTM2)

        ' When no file exists for the day, TSRC(Idx).File stays empty and the next line leaves
        ' with blnSuccess False.
        ReadTxtArray(Idx, src.VTAB(Idx), DTM1)
        If Not FilePresent(TSRC(Idx).File) Then Exit Sub

        ' A result of 0 is treated as tag not found among the first fields of the lines.
        I = GetVectorIdx(1, TheTag, TSRC(Idx).FirstCol)
        If I = 0 Then Exit Sub
        ' T2 is the last column index, because the table fills columns from 1 and leaves column 0
        ' unused.
        T2 = TSRC(Idx).FirstRow.GetUpperBound(0)

        Select Case blnLastVal
            Case True
                DTM3 = GetWinTime(TSRC(Idx).FirstRow(1), False)
                strVal = OdstranBileZnaky(TSRC(Idx).Data(I, 1))
                ' The loop keeps the latest column whose time is not earlier than the best so far
                ' and whose text is a usable, non-missing number. For example, headers 00:10 and
                ' 00:20 holding "5" and "" give "5", because the blank fails IsAppDbl.
                For T1 = 1 To T2
                    DTM4 = GetWinTime(TSRC(Idx).FirstRow(T1), False)
                    strVal = Trim(OdstranBileZnaky(TSRC(Idx).Data(I, T1)))
                    If DTM3 <= DTM4 AndAlso IsAppDbl(strVal, dblVal) Then
                        If Not IsValMissing(dblVal) Then strMVal = strVal : DTM3 = DTM4 : blnSuccess = True
                    End If
                Next
                Exit Sub
            Case Else
                DTM4 = DTM2 'trend
        End Select

        ' With STAMP 0 the value is looked up at the period start instead of DTM2.
        If src.STAMP(Idx) = 0 Then DTM4 = GetBegDtm(DTM2)

        ' Seconds are forced to zero so the key matches headers of the form HH:mm:00; for example,
        ' 14:37:25 becomes 14:37:00.
        strDTM2 = Format$(DTM4, "HH:mm:00")
        ' With a daily step of 1440 minutes, the midnight column is always used.
        If BDT.BalStep = 1440 Then strDTM2 = "00:00:00"

        T1 = GetVectorIdx(1, strDTM2, TSRC(Idx).FirstRow)
        ' Without an exact match, strMVal stays empty, but the averaging below can still produce a
        ' value.
        If T1 > 0 Then
            strMVal = Trim(OdstranBileZnaky(TSRC(Idx).Data(I, T1)))
            blnSuccess = IsAppDbl(strMVal, 0)
        Else
            'exact match not found
        End If

        ' The header times from column 2 on (columns 2..T2) are copied and sorted as text. This
        ' sort is chronological only because ReadTxtArray pads single-digit hours.
        Dim ArrNew() As String, Cnt As Integer
        ReDim ArrNew(T2 - 2)
        Try
            Array.Copy(TSRC(Idx).FirstRow, 2, ArrNew, 0, ArrNew.Length)
        Catch ex As Exception
            ErrBeep()
        End Try
        ArrNew = (From d In ArrNew Order By d).ToArray
        Cnt = GetTextDataStep(ArrNew, True)

        ' When the file step equals the balance step, the exact-match value is the result.
        If Cnt = BDT.BalStep Then Exit Sub
        ' When the steps are incompatible, the exact-match value is kept as well.
        If IsTxtCompatible2(Cnt) = False Then Exit Sub

        Dim jmax As Integer : jmax = 0
        Dim arrValues() As String : ReDim arrValues(0)
        arrValues(0) = strMVal
        Select Case BDT.BalStep
            Case 0 : ErrBeep()
            Case 1440 ' daily 
                ' Columns 2..T2 go to slots 0..T2-2, so all time columns of the day are averaged.
                ' With one time column only the exact-match value remains.
                jmax = T2 - 2
                If jmax > 0 Then
                    ReDim arrValues(jmax)
                    For T1 = 2 To T2 : arrValues(T1 - 2) = Trim(OdstranBileZnaky(TSRC(Idx).Data(I, T1))) : Next
                End If
            Case Else ' by trend
                ' The characters from position 12 onward of the application date-time text are
                ' compared with the header times.
                Dim strDT1 As String : strDT1 = Mid$(GetAppDateTime(DTM1, False), 12)
                Dim strDT2 As String : strDT2 = Mid$(GetAppDateTime(DTM2, False), 12)
                strDTM2 = strDT1 : T1 = GetVectorIdx(1, strDT1, ArrNew)
                jmax = -1
                ' Each pass appends the value under the current header and then steps to the next
                ' sorted header. With STAMP 0 and a 10-minute step, the period 00:00–01:00
                ' collects 00:00 to 00:50, because the value at 01:00 is appended and then
                ' dropped. With STAMP 2 the value at 00:00 is discarded and the loop ends once the
                ' next header passes 01:00, giving 00:10 to 01:00.
                Do While True
                    Dim kDx As Integer = GetVectorIdx(1, strDTM2, TSRC(Idx).FirstRow)
                    jmax = jmax + 1 : ReDim Preserve arrValues(jmax)
                    arrValues(jmax) = Trim(OdstranBileZnaky(TSRC(Idx).Data(I, kDx)))
                    T1 = T1 + 1 : strDTM2 = ArrNew(T1)
                    If src.STAMP(Idx) = 0 Then
                        If CDate(ArrNew(T1 - 1)) >= CDate(strDT2) Then
                            jmax = jmax - 1
                            Exit Do
                        End If
                    ElseIf src.STAMP(Idx) = 2 Then
                        If CDate(ArrNew(T1 - 1)) = CDate(strDT1) Then
                            ' ReDim without Preserve empties the array and jmax becomes -1, so the
                            ' next value appended lands in slot 0 again.
                            jmax = jmax - 1 : ReDim arrValues(0) ' first record should be not included in the average
                        End If
                        If CDate(strDTM2) > CDate(strDT2) Then Exit Do
                    Else
                        ' Other stamps have no averaging rule; the exact-match value, if any, is
                        ' kept, as with an incompatible step.
                        ErrBeep()
                        Exit Sub
                    End If
                Loop
        End Select
        ' A negative jmax means no value survived the walk.
        If jmax < 0 Then blnSuccess = False : Exit Sub

        ' jmax is reused as the count of texts that parse as numbers. Blanks are skipped, not
        ' counted as zero: "4", "" and "8" give 12 / 2 = 6.
        Dim arrMeas(jmax) As Double : jmax = 0
        Dim SumT As Double : SumT = 0.0#
        For I = 0 To UBound(arrMeas)
            If IsAppDbl(arrValues(I), arrMeas(I)) Then
                jmax = jmax + 1
                SumT = SumT + arrMeas(I)
            End If
        Next
        If jmax = 0 Then blnSuccess = False : Exit Sub
        ' Str always writes '.' as the decimal separator and a leading space for non-negative
        ' numbers, which Trim removes.
        strMVal = Trim(Str(SumT / jmax))
        blnSuccess = True

    End Sub

    ''' <summary>
    ''' Caches one table per source index, keyed by the date in yyyyMMdd form. The file is read
    ''' again only when the date differs from the cached one.
    ''' </summary>
    Sub ReadTxtArray(ByVal IdxS As Integer, ByVal VTAB As String, ByVal DTM1 As Date)
        'reads AspenTech InfoPlus text export into array
        Dim DT1 As String
        DT1 = Format$(DTM1, "yyyyMMdd")
        If IdxS <= UBound(TSRC) Then
            If TSRC(IdxS).Datum = DT1 Then
                'already in
                Exit Sub
            End If
        End If
        ' ReDim Preserve grows the array without losing the tables cached for other sources.
        If IdxS > UBound(TSRC) Then
            ReDim Preserve TSRC(IdxS)
            TSRC(IdxS).Datum = ""
        End If
        ' The date is stored before the file is searched, so a day with no file is also cached.
        ' Later calls for that date return at once with File empty.
        TSRC(IdxS).Datum = DT1
        TSRC(IdxS).File = ""
        ' The old arrays are cleared so that data from the previous day cannot be used when no
        ' file is found.
        ReDim TSRC(IdxS).FirstRow(0)
        ReDim TSRC(IdxS).FirstCol(0)
        ReDim TSRC(IdxS).Data(0, 0)
        ReDim TSRC(IdxS).Row(0)

        Dim FilePath As String : FilePath = ""
        If Not TxtFilePresent(IdxS, VTAB, DTM1, FilePath) Then Exit Sub
        TSRC(IdxS).File = FilePath

        Dim iMax As Integer : iMax = 0
        Dim ArrTemp(0) As String
        ' The best would be read data into the array (all variables) and if the time stamp changes 
        ' read the array the next time stamp to get table indexes

        '        A	B	
        ' 1	NAME		 
        ' 2	DESCRIPTION		 
        ' 3	ENGR_UNITS		 
        ' 4	 	00:10	00:20

        Dim SepChar As String = GetTxtSeparator(FilePath)
        ' Lines are stored from index 1 in upper case with quotes removed. A trailing separator is
        ' cut off so that it yields no empty last field.
        Using oReader As StreamReader = New StreamReader(FilePath)
            Do
                Dim iLine As String = oReader.ReadLine()
                If iLine IsNot Nothing Then
                    iMax = iMax + 1
                    ReDim Preserve ArrTemp(iMax)
                    iLine = ReplaceCode(UCase(iLine), """", "")
                    If iLine.EndsWith(SepChar) = True Then iLine = MinusChar(iLine, SepChar)
                    ArrTemp(iMax) = iLine
                End If
            Loop While oReader.EndOfStream = False
        End Using
        ' An empty file leaves the cleared arrays and the empty entries set above.
        If iMax = 0 Then Exit Sub

        Dim ArrSpl() As String
        Dim positNo As Integer, I As Integer, TotCnt As Integer
        ReDim TSRC(IdxS).FirstCol(iMax)
        ReDim TSRC(IdxS).Data(iMax, 0)
        ReDim TSRC(IdxS).Row(iMax)
        For I = 1 To iMax

            TSRC(IdxS).Row(I) = ArrTemp(I)

            ArrSpl = ArrTemp(I).Split(SepChar.ToCharArray)
            TotCnt = ArrSpl.GetUpperBound(0) + 1

            ' The column count comes from the first line only. Fields go to columns 1..TotCnt, and
            ' column 0 stays unused.
            If I = 1 Then
                'counting of number of columns
                If TotCnt > TSRC(IdxS).Data.GetUpperBound(1) Then
                    ReDim Preserve TSRC(IdxS).Data(iMax, TotCnt)
                End If
            End If

            For positNo = 1 To TotCnt
                TSRC(IdxS).Data(I, positNo) = ArrSpl(positNo - 1)
            Next
            ' The first field of each line is the name that ReadTXTValCpt matches the tag against.
            TSRC(IdxS).FirstCol(I) = TSRC(IdxS).Data(I, 1)
        Next
        TotCnt = TSRC(IdxS).Data.GetUpperBound(1)
        ReDim TSRC(IdxS).FirstRow(TotCnt)
        ' The time headers are the fields of the first line.
        For positNo = 1 To TotCnt
            Dim Rec As String = TSRC(IdxS).Data(1, positNo)
            ' A one-digit hour is padded so headers sort and match as HH:mm:ss text.
            If InStr(Rec, ":") = 2 Then Rec = "0" & Rec ' 5:00:00 -> 05:00:00
            TSRC(IdxS).FirstRow(positNo) = Rec
        Next
    End Sub

    ''' <summary>
    ''' vntMVal holds the row read from the query, and a length of 1 is treated as no data. The last
    ''' value is taken with an empty function name, any other value with AgrFun. The result is True
    ''' only when GetAgrValue reports success and returns non-empty text.
    ''' </summary>
    Function IsQuaberoRowProcessed(ByVal cnn As OleDbConnection, ByVal strSQL As String, ByVal blnLastVal As Boolean,
                                    ByVal AgrFun As String, ByRef strMVal As String, ByRef vntMVal() As String) As Boolean
        Dim Status As Boolean
        Dim blnSuccess As Boolean : blnSuccess = False
        Call ReadSingleRow(cnn, strSQL, vntMVal, blnSuccess)
        If vntMVal.Length = 1 Then
            IsQuaberoRowProcessed = False : Exit Function
        End If
        Status = False
        If blnLastVal = True Then
            strMVal = GetAgrValue(0, "", blnLastVal, vntMVal, Status)
        Else
            strMVal = GetAgrValue(0, AgrFun, False, vntMVal, Status)
        End If
        If Not (Status) Then
            IsQuaberoRowProcessed = False : Exit Function
        End If
        If strMVal = vbNullString Then
            IsQuaberoRowProcessed = False : Exit Function
        End If
        Return True
    End Function
    ''' <summary>
    ''' Works like the OleDb overload above, but over an Oracle connection.
    ''' </summary>
    Function IsQuaberoRowProcessed(ByVal cnnOra As Oracle.ManagedDataAccess.Client.OracleConnection, ByVal strSQL As String, ByVal blnLastVal As Boolean,
                                     ByVal AgrFun As String, ByRef strMVal As String, ByRef vntMVal() As String) As Boolean
        Dim Status As Boolean
        Dim blnSuccess As Boolean : blnSuccess = False
        Call ReadSingleRow(cnnOra, strSQL, vntMVal, blnSuccess)
        If vntMVal.Length = 1 Then
            IsQuaberoRowProcessed = False : Exit Function
        End If
        Status = False
        If blnLastVal = True Then
            strMVal = GetAgrValue(0, "", blnLastVal, vntMVal, Status)
        Else
            strMVal = GetAgrValue(0, AgrFun, False, vntMVal, Status)
        End If
        If Not (Status) Then
            IsQuaberoRowProcessed = False : Exit Function
        End If
        If strMVal = vbNullString Then
            IsQuaberoRowProcessed = False : Exit Function
        End If
        Return True
    End Function

    Function IsPHDValueRead(ByVal IdxS As Integer, ByVal strTag As String, ByVal DTM2 As Date,
                          ByVal AgrFun As String, ByRef strMVal As String) As Boolean
        ' Any runtime error jumps to L0, where strMVal is cleared and the result becomes False.
        On Error GoTo L0
        Dim DTM1 As Date
        Dim STagFun As String = ""
        Dim FunAggr As String = ""
        Dim Err_Desc As String = ""
        Dim objPHD As Object = Nothing
        Dim objSeries As Object = Nothing
        Dim objValue As Object = Nothing

        strMVal = ""

        If Trim(strTag) = "" Then IsPHDValueRead = False : GoTo PROC_EXIT
        If Not IsPHDServerOpen(IdxS) Then IsPHDValueRead = False : GoTo PROC_EXIT

        objPHD = src.Obj(IdxS)

        Dim FRQ As Integer
        ' FRQ is in seconds, so a 60-minute step gives 3600. For LAST, a one-second frequency is
        ' used, starting one second before DTM2.
        If AgrFun <> "LAST" Then
            FRQ = BDT.BalStep * 60 : DTM1 = GetBegDtm(DTM2)
        Else
            FRQ = 1 : DTM1 = DateAdd("S", -1, DTM2)
        End If

        If NastavFrekvenci(objPHD, FRQ, Err_Desc) = False Then IsPHDValueRead = False : GoTo PROC_EXIT
        If NastavMetodu(objPHD, "InterpolateRaw", Err_Desc) = False Then IsPHDValueRead = False : GoTo PROC_EXIT

        Dim SysTime As String, iDTM As Date
        ' STAMP selects the reduction: AFTER the period start for 0, AROUND the midpoint for 1,
        ' and BEFORE the period end for any other value.
        Select Case src.STAMP(IdxS)
            Case 0 'FirstValueInTheHour
                SysTime = "AFTER" : iDTM = DTM1 ' value nearest to the beginning of the hour 
            Case 1 'Mid
                SysTime = "AROUND" : iDTM = GetMidDtm(DTM2)
            Case Else 'Last
                SysTime = "BEFORE" : iDTM = DTM2 ' first value before the hour
        End Select
        If NastavRedukci(objPHD, FRQ, SysTime, 0, Err_Desc) = False Then IsPHDValueRead = False : GoTo PROC_EXIT

        STagFun = "Average"

        ' Only this tag is read: the tags added before, or listed on connecting, are removed.
        objPHD.RemoveAll()
        If PridejTag(objPHD, strTag, STagFun, Err_Desc) = False Then IsPHDValueRead = False : GoTo PROC_EXIT

        ' Start and end are the same instant, so a single reduced value is requested.
        If NastavCasy(objPHD, iDTM, iDTM, Err_Desc) = False Then IsPHDValueRead = False : GoTo PROC_EXIT

        strMVal = GetPHDValue(objPHD, strTag)

' The code after PROC_EXIT falls through into L0, so every path returns through the final check.
PROC_EXIT:
        Call CloseObject(objSeries)
        Call CloseObject(objValue)
        Call CloseObject(objPHD)

L0:
        If Err.Number Then strMVal = ""
        ' The return value always follows strMVal, so the earlier assignments of False only decide
        ' it through an empty strMVal.
        Return (strMVal <> "")

    End Function
    ''' <summary>
    ''' A non-zero (True) result from ListOPCServerTags is treated as failure and leaves a 1x1 empty
    ''' array. Otherwise the tags fill column 0, one per row.
    ''' </summary>
    Sub OPCServerTagArray(ByVal Idx As Integer, ByRef TagArr2d(,) As String)
        'reads available tags
        Dim I As Integer
        ' A bound of -1 declares an empty array for the list call to fill.
        Dim TagArr1d(-1) As String
        ReDim TagArr2d(0, 0)
        If ListOPCServerTags(Idx, TagArr1d) Then Exit Sub
        If Trim(TagArr1d(0)) = "" Then Exit Sub
        ReDim TagArr2d(UBound(TagArr1d), 0)
        For I = 0 To UBound(TagArr1d)
            TagArr2d(I, 0) = TagArr1d(I)
        Next
    End Sub
    ''' <summary>
    ''' Follows the same steps as OPCServerTagArray, using ListLIMSServerTags.
    ''' </summary>
    Sub LIMSServerTagArray(ByVal Idx As Integer, ByVal TagArr2d(,) As String)
        'reads available tags
        Dim TagArr1d(-1) As String : Dim I As Integer
        ReDim TagArr2d(0, 0)
        If ListLIMSServerTags(Idx, TagArr1d) Then Exit Sub
        If Trim(TagArr1d(0)) = "" Then Exit Sub
        ReDim TagArr2d(UBound(TagArr1d), 0)
        For I = 0 To UBound(TagArr1d)
            TagArr2d(I, 0) = TagArr1d(I)
        Next
    End Sub
    ''' <summary>
    ''' Returns the runtime error number, with 0 meaning success. An error is logged together with
    ''' the function name.
    ''' </summary>
    Function ListLIMSServerTags(ByVal Idx As Integer, ByVal TagList() As String) As Integer
        On Error GoTo L0
        Dim FUN As String
        FUN = "ListLIMSServerTags"
        ErrBeep()
        ' For index 0 it returns 0 without sorting the list.
        If Idx = 0 Then Exit Function

        SortAndOrderVector(0, TagList)

L0:
        Dim Err_Number As Integer : Err_Number = Err.Number
        Dim Err_Desc As String : Err_Desc = Err.Description
        If Err_Number <> 0 Then
            SaveDebug(CStr(Err_Number) & " - " & Err_Desc & ": " & FUN)
        End If

        Return Err_Number
    End Function
    Function IsLIMSValueRead(ByVal IdxS As Integer, ByVal strTag As String, ByVal DTM2 As Date,
                           ByVal AgrFun As String, ByRef strMVal As String) As Boolean
        ErrBeep()
    End Function
    ''' <summary>
    ''' It returns True once data is imported and the base or variant calculation succeeds. A
    ''' failure restores BDT from BDT_Prev. Exports follow unless DLL mode, an AppVersion below 3,
    ''' an empty history task or G_NoExport ends the run early.
    ''' </summary>
    Public Function IsAutoRunOK(ByVal VID As Integer, ByVal Frm As Form, ByVal HistoryCheck As Integer, ByVal FromIdx As Integer,
                            ByVal intMakeup As Integer, ByVal intBilSlo As Integer, ByVal intBilTep As Integer,
                            ByRef blnStop As Boolean, ByRef Mess As String) As Boolean
        'returns true when data loaded and calculation done
        IsAutoRunOK = False
        Dim blnSuccess As Boolean, iRes As Integer
        Dim ImportOK As Boolean, ShowMenu As Boolean
        Dim strMess As String
        Dim tmpBDT As TypeBDT
        Dim RepTr As String
        G_PrevGuess2D = New String(0, 0) {}
        TSK.TaskChanged = False
        Call BasicUnitFactors(BDT.U.Flow, BDT.U.Conc, BDT.U.Temp, BDT.U.Pres, BDT.U.Wetn, BDT.U.Heat, BDT.U.Leng, BDT.U.Dens, BDT.U.Visc, BDT.U.Volu, BDT.U.Spen)
        ReDim TSRC(0)
        If Not (G_NoImport) Then
            'import AUTO run 
            If FromIdx = 1 Then
                ' With FromIdx 1 the data comes from history for the period starting at
                ' TSK.AutoTime2. Any other value runs the regular import.
                Call TakeHistData(GetBegDtm(GetWinDateTime(TSK.AutoTime2, False)), False, ImportOK)
            Else
                ImportOK = IsImportOK(Frm, FromIdx, intMakeup, blnStop, "", False, False)
            End If
            ' Without a form and with ParAC.Ac equal to "GEE", a failed import does not stop the
            ' run.
            If Frm Is Nothing And ParAC.Ac = "GEE" Then
                'fine data file is loaded not to disturb the batch report
            Else
                If Not (ImportOK) Then
                    Exit Function
                End If
            End If
        End If

        ' The text tables are dropped after the import, so the next run reads the files again.
        ReDim TSRC(0)

        If G_NoCalc Then
            'do not calculate
            Call AcceptMissValues()
            ReDim Grid2D(0, 8)
            ReDim G_Miss2D(0, 8)
            ReDim G_Zero2D(0, 8)
            If Not (IsHistRecSaved(Frm, G_NoCalc)) Then
                AppendToFile(RF.LOG, Msg(405, -1))
            End If
        Else
            If intMakeup = 2 Then 'complete database
                SetMissingToNonmeas(Grid2D)
            End If
            AppendToFile(RF.LOG, GetAppDateTime(Now, True) & ": " & Msg(712, -1) & " ...")
            strMess = "... "
            ' OrElse skips IsTaskOK in AutoMode. On failure BDT is rolled back to BDT_Prev, but
            ' the current ExpTarget is kept.
            If Not (TSK.AutoMode OrElse IsTaskOK(RF.LOG, strMess, Frm)) Then
                If TSK.DLLMode OrElse TSK.AutoMode Then
                    Mess = GetBalInterval2(BDT.BalTime2) & ": " & Msg(775, -1) & vbCrLf & Space(9) & Msg(387, -1)
                Else
                    Mess = Msg(775, -1) & vbCrLf & Msg(387, -1)
                End If
                ShowError(Mess, "")
                If Not (Frm Is Nothing) Then Frm.Refresh()
                RepTr = BDT.ExpTarget
                BDT = CType(CloneObj(BDT_Prev), TypeBDT)
                BDT.ExpTarget = RepTr
            Else
                TSK.TaskChanged = False
                ' This snapshot is the rollback point for a failed calculation and the state that
                ' BDT returns to afterwards.
                BDT_Prev = CType(CloneObj(BDT), TypeBDT)
                DefResultFiles(WRK.Path, WRK.JustName)
                Call DeleteReport(WRK.Path)
                tmpBDT = CType(CloneObj(BDT_Prev), TypeBDT)
                BDT_Vari = CType(CloneObj(BDT_Init), TypeBDT)
                SetAutoRunParams(VID, intBilSlo, intBilTep)
                If RF.LOG <> RF.Err Then
                    Mess = "Model calculations" : If Not (TSK.DLLMode) Then Mess = Msg(209, -1)
                    AppendToFile(RF.LOG, GetAppDateTime(Now, True) & ": " & Mess & " ...") : Mess = ""
                End If
                G_CurForm = Frm
                Select Case BDT.Vari.ID
                    Case 0
                        iRes = RunBase(0, Nothing, Nothing, Nothing, 0)
                        WorkMode.wMode = 0 : WorkMode.OMode = 0
                        ' A non-zero result from RunBase counts as failure.
                        If iRes Then
                            BDT = CType(CloneObj(BDT_Prev), TypeBDT)
                            Exit Function
                        End If
                    Case Is > 0
                        Call RunVariant(BDT.Vari.ID, Nothing, blnSuccess)
                        WorkMode.wMode = 0 : WorkMode.OMode = 0
                        If Not blnSuccess Then
                            BDT = CType(CloneObj(BDT_Prev), TypeBDT)
                            Exit Function
                        End If
                        ' The variant result is kept in BDT_Vari. BDT goes back to the pre-run
                        ' copy but carries over the Solved flag.
                        BDT_Vari = CType(CloneObj(BDT), TypeBDT)
                        tmpBDT.Solved = BDT.Solved
                        BDT = CType(CloneObj(tmpBDT), TypeBDT)
                        BDT_Prev = CType(CloneObj(tmpBDT), TypeBDT)
                End Select
                BDT = CType(CloneObj(BDT_Prev), TypeBDT)

                IsAutoRunOK = True

                If TSK.DLLMode Then Exit Function

                'AUTO RUN AND SUBTASKS EXPORT 
                If TSK.AppVersion < 3 Then Exit Function
                ' An empty history task turns the result into False and sets blnStop and G_NoCalc.
                If IsTaskEmpty(BDT_Hist) Then
                    IsAutoRunOK = False
                    blnStop = True
                    G_NoCalc = True
                    Exit Function
                Else
                    BDT = CType(CloneObj(BDT_Hist), TypeBDT)
                    If HDB.Present Then
                        ShowMenu = True
                        ' With a form, a HistoryCheck of 0 suppresses the history save. Without a
                        ' form, G_NoHistory does.
                        If Not (IsNothing(Frm)) Then
                            If HistoryCheck = 0 Then ShowMenu = False
                        Else
                            If G_NoHistory Then ShowMenu = False
                        End If
                        If ShowMenu Then
                            If Not (IsHistRecSaved(Frm, False)) Then
                                AppendToFile(RF.LOG, Msg(405, -1))
                            End If
                        End If
                    End If
                End If
                If G_NoExport Then Exit Function
                Call RunExport(Frm, True)

                ' The second export goes to CFG.Target2. Whether or not it raises an error,
                ' ExpTarget is restored at L0.
                On Error GoTo L0
                RepTr = BDT.ExpTarget
                BDT.ExpTarget = CFG.Target2
                Call RunExport(Frm, True)
L0:
                BDT.ExpTarget = RepTr
            End If
        End If
    End Function
    ''' <summary>
    ''' Acts only when no calculation is run, and skips a grid made of one empty row. Every row with
    ''' text in column 2 gets the text of 8.0E+29 in column 4 before UseManualValues runs.
    ''' </summary>
    Sub AcceptMissValues()
        'transfer values from Grid2d mass balance with missing values
        If Not (G_NoCalc) Then Exit Sub
        If UBound(Grid2D) = 0 And Trim(Grid2D(0, 0)) = "" Then Exit Sub
        Dim I As Integer
        For I = 0 To UBound(Grid2D)
            If Grid2D(I, 2) <> "" Then Grid2D(I, 4) = (8.0E+29).ToString()
        Next
        Call UseManualValues(False)
    End Sub
End Module
End Namespace
