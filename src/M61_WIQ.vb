Imports System.Data.OleDb

Namespace Torlafen.Net
Module M61_WIQ

    Function CalculateModel(vntTagNm As String(), vntMVal As String(),
                            Optional MaxCalcTime As Integer = 0, Optional ByRef ErrNum As Integer = 0,
                            Optional ByRef Solved As Boolean = False, Optional ByRef Status As Double = 0,
                            Optional ByRef Iterations As Integer = 0) As Integer

        '13. Dec. 2018
        '-------------- 
        'Funkcija izvede podajanje vhodnih podatkov modela
        '              in ga izračuna, oz. reši.
        'Glede na uporabnikov vnos v preberejo vhodni podatki modela,
        '              ga izračuna, oz. reši, v določenem številu iteracij.

        'Parameters:

        'vntTagNm - Predana imena pogonskih tokov - tagov;
        'VntMVal - Vrednosti teh pogonskih tokov.
        'MaxCalcTime - Dovoljeni čas preračuna modela.
        'Funkcije vrne: ErrNum - Indeks napake

        'OUT:
        'Solved - ali je uspešno razrešil nalogo;
        'Status - notranje stanje modela;
        'Iterations - št. izvedenih iteracij.
        '-----------------------------------------------------

        Dim I As Integer, VektBase2 As TypeBDT
        Dim J As Integer, ErrCode As Integer
        Dim blnSalda As Integer, K As Integer, L As Integer
        Dim REZ As Boolean, R As Double
        Dim VntVal$()

        ' BDT_Prev is refreshed on every call. VektBase2 is the snapshot taken before any change,
        ' and every early exit restores BDT from it.
        BDT_Prev = CloneObj(BDT)

        '...Copy Backup BDT and apply input values (based on variables given by the user)
        VektBase2 = CloneObj(BDT_Prev)

        ' ErrNum is raised before each stage so that an early return reports where it stopped: 12
        ' start, 13/14 base run for variant, 16/17 variant checks, 18/19 final run, 0 success.
        ErrNum = 12
        Solved = False : Status = -1 : Iterations = 0

        ' Flags passed to SetAutoRunParams: 1 when there is more than one C entry, and 1 when
        ' there is any energy stream, heat node or exchanger. K is reused afterwards as an array
        ' bound.
        blnSalda = IIf(BDT.C.n > 1, 1, 0)
        K = IIf((BDT.nEnS + BDT.HNode.n + BDT.Exch.n) > 0, 1, 0)
        SetAutoRunParams(BDT.Vari.ID, blnSalda, K)

        J = 0
        ReDim VntVal$(-1)
        If IsArrayOK(vntMVal) Then
            K = UBound(vntMVal)
            ReDim VntVal$(K)            'spremembe v vektor VntVal$():
            For L = 0 To K
                VntVal$(L) = ""
                If IsAppDbl(vntMVal(L), R) Then
                    ' 8.0E+29 is the missing-value marker that ReadNewValues puts in slots it
                    ' could not fill. Such entries stay empty strings here, so RunBase gets no
                    ' value for that tag.
                    If R = 8.0E+29 Then Else VntVal$(L) = Str(vntMVal(L))
                End If
            Next
            J = 2                   '...indicate fill-in
        End If

        If BDT.Vari.ID > 0 Then
            ErrNum = 13                          '...Run variant
            If BDT.Vari.Param > 0 Then
                I = BDT.Vari.ID
                BDT.Vari.ID = 0
                REZ = TSK.DLLMode
                TSK.DLLMode = True
                ErrCode = RunBase(J, vntTagNm, , VntVal$)
                If ErrCode Then
                    ErrNum = 14
                    ' DLLMode must be restored on both branches, because this global outlives the
                    ' call.
                    TSK.DLLMode = REZ
                    BDT = CloneObj(VektBase2)
                    Return ErrNum
                Else
                    ErrNum = 14
                    BDT_Prev = CloneObj(BDT)
                    BDT.Vari.ID = I
                    TSK.DLLMode = REZ
                End If
            End If

            '...Call apply variant
            If Not IsVariantApplied(, BDT.Vari.ID) Then
                ErrNum = 16                              '...Variant not well defined
                AppendToFile(RF.LOG, LogMess(775), "")
                BDT = CloneObj(VektBase2)
                Return ErrNum
            End If
            If Not IsTaskOK(RF.LOG) Then                        '...Modified task for Variant not well defined
                ErrNum = 17
                AppendToFile(RF.LOG, LogMess(775), "")
                BDT = CloneObj(VektBase2)
                Return ErrNum
            End If

            If BDT.Vari.Param > 0 Then
                'if Variant is used (linked to basic variables)->
                ' -> copy backup to Prev
                BDT_Prev = CloneObj(VektBase2)
                BDT.Solved = True
                'Recreate guesses from the 1-st (prev. "curr") to the 2-nd ("prev") guess
                '-----------------------------------------------------------------------------------------
                UpdateGuesses(G_PrevGuess2D, BDT.Vari.Param = 2)         '...Update guesses
                BDT.Solved = False
            End If
        End If
        ErrNum = 18
        ErrCode = RunBase(J, vntTagNm, , VntVal$, MaxCalcTime)                              'izračun osnovne naloge
        If ErrCode Then
            ErrNum = 19              'Running base ends with an ERROR !
            ' A failed final run rolls back to BDT_Prev. That is the base-run result when a linked
            ' variant ran first, otherwise the state on entry.
            BDT = CloneObj(BDT_Prev)
            Return ErrNum
        Else
            ErrNum = 0
            Solved = BDT.Solved
            ' Status carries GetMinQ only on success. On every error path it stays -1, as set
            ' above.
            Status = GetMinQ()
            Iterations = SLV.IT
            Return 0
        End If

    End Function
    Function LogMess$(Index As Integer)
        Dim STR$ = ""

        ' Any index not listed returns an empty string.
        Select Case Index
            Case 94
                STR$ = "Wrong or missing task name in command"
            Case 775
                STR$ = "Erroneous or incomplete task !"
            Case 803
                STR$ = "Balance:"
            Case 1508
                STR$ = "Task solved successfully"
        End Select
        LogMess$ = STR$
    End Function
    Function GetWiqDst(cnn As OleDbConnection, WiqMDB As String, WiqTable As String, ByRef Arr2D As String(,)) As DataSet

        '01. Mar.2020
        '-------------
        'Function extracts WIQ data from Access database, 
        'contained in array [Arr2D] and insert it into "WIQBase" table from Access MDB database.

        Dim DtSt As DataSet = New DataSet()
        Dim SQL1 As String
        Dim Deleted As Boolean
        Dim I As Integer, J As Integer, K As Integer, L As Integer

        ' Returns Nothing when the file is missing or no connection can be made. A connection
        ' passed in is opened here if it is closed.
        If FilePresent(WiqMDB) = False Then Return Nothing
        Dim blnOwnCnn As Boolean = cnn Is Nothing
        If cnn Is Nothing Then cnn = GetOleDbConnection("MDB", WiqMDB)
        If cnn Is Nothing Then Return Nothing

        '...Reset or delete temporary wiqbase table
        SQL1 = "DELETE FROM " & WiqTable & " "
        Deleted = ExecuteDML(cnn, SQL1)

        '...Write new wiqbase rows
        K = UBound(Arr2D, 1)
        L = UBound(Arr2D, 2)
        SQL1 = GetWiqSQL(WiqTable)

        If cnn.State <> ConnectionState.Open Then cnn.Open()
        Dim cmd As New OleDbCommand(SQL1, cnn)
        Dim da As New OleDbDataAdapter()
        da.SelectCommand = cmd
        Try
            da.Fill(DtSt)
        Catch ex2 As Exception
            MsgBox(ex2.Message, vbCritical, "GetWiqRst")
            DtSt = Nothing
        Finally
            da.Dispose()
        End Try

        Try
            If DtSt Is Nothing Then Exit Try

            Dim dt As New DataTable("dt")
            dt = DtSt.Tables(0)
            Dim dr As DataRow
            Dim blnDbl As Boolean
            Dim dblVal As Double
            For I = 0 To K
                dr = dt.NewRow()
                ' Only rows with both type and name get values. Other rows are still added, with
                ' every field left empty.
                If Arr2D(I, 0) <> "" And Arr2D(I, 1) <> "" Then
                    For J = 0 To L
                        ' Empty cells become "null" and are skipped, so the field keeps its
                        ' DBNull. Numeric text is stored in the form CStr gives the parsed Double.
                        If Arr2D(I, J) = "" Then Arr2D(I, J) = "null"
                        If Arr2D(I, J) = "null" Then Continue For
                        blnDbl = IsAppDbl(Arr2D(I, J), dblVal)
                        If blnDbl Then
                            dr.Item(J) = CStr(dblVal)
                        Else
                            dr.Item(J) = Arr2D(I, J)
                        End If
                    Next
                End If
                dt.Rows.Add(dr)
            Next
            Using daW As New OleDbDataAdapter(cmd), cb As New OleDbCommandBuilder(daW)
                cb.QuotePrefix = "[" : cb.QuoteSuffix = "]"
                daW.Update(dt)
            End Using

        Catch ex As Exception
            DtSt = Nothing
        Finally
            cmd.Dispose()
            If blnOwnCnn Then cnn.Dispose()
        End Try

        '...Read updated table
        Return DtSt

    End Function
    Function FilterParams(MeasuredOnes As Boolean, ByRef ValArr(,) As Object, ByRef Arr2D As String(,)) As Boolean

        '01. Mar. 2020
        '---------
        'Vrne polje odvisnih parametrov in konstant.

        '18.03.2021
        'Method extracts only dependent variables and constats
        'Returns table with dependent (or measured) variables & constants.
        'Arr2D contains only defined parameters: type,identefication,desicription,old_value,unit_of_measure
        Dim I As Integer, J As Integer, VTyp As String
        Dim Aceptable As Boolean, M As Integer, VUnit$
        Dim R As Double, Conc As Double, S As String

        '...Init declarations
        ReDim Arr2D(0, 0)
        If Not IsArrayOK(ValArr) Then Return False      '14.05.2016

        Dim KL As Integer, TL As Integer

        '...Get array dimensions
        KL = UBound(ValArr, 1)
        TL = UBound(ValArr, 2)
        M = -1
        For I = 1 To KL

            '...Catch empty (nothing) cells
            For J = 0 To ValArr.GetUpperBound(1)
                If IsNothing(ValArr(I, J)) Then ValArr(I, J) = ""
            Next J

            '...Get Parameter type (C,D,N,M,F)
            VTyp = CStr(ValArr(I, 3))
            VUnit = CStr(ValArr(I, 9))
            If VTyp <> "" Then VTyp = Left(VTyp, 1)

            '...Reads existing value in table
            If IsAppDbl(ValArr(I, 4).ToString, R) Then
            Else
            End If

            '..."M","F","N"
            Select Case VTyp
                Case "M"                                '...measured value
                    Aceptable = MeasuredOnes
                Case "F"
                    Aceptable = MeasuredOnes
                    '...Lets see if concentration should be treated as fixed param.

                    If CStr(ValArr(I, 0)) = "C" Then
                        '.......test if conc. is in range
                        '........07. Jun. 2021
                        Conc = R
                        S = CleanConcUnits(ValArr(I, 8))
                        ' Bounds are exclusive. For "%" a value of 0 or 100 is rejected, and 99.5
                        ' is accepted. An unknown unit rejects the row.
                        Select Case S
                            Case "%/100"             '...s.f. = 100 %
                                Aceptable = (Conc > 0) And (Conc < 1)
                            Case "%"                '...s.f. in % (0 - 100)
                                Aceptable = (Conc > 0) And (Conc < 100)
                            Case "PPT"             '...s.f. in ‰ (0 - 1000)
                                Aceptable = (Conc > 0) And (Conc < 1000)
                            Case "PPM"             '...s.f. in ppm (0 - 1000000)
                                Aceptable = (Conc > 0) And (Conc < 1000000)
                            Case Else
                                Aceptable = False
                        End Select
                    End If
                Case "N"
                    ' Free (N) parameters are taken only when not asking for measured ones. The GD
                    ' and QMIN entries are always left out.
                    Aceptable = Not MeasuredOnes And CStr(ValArr(I, 0)) <> "GD" And CStr(ValArr(I, 0)) <> "QMIN"
                Case Else
                    Aceptable = False
            End Select
            If Aceptable Then
                ValArr(I, 4) = RoundOff(R, 5)
                M = M + 1
                For J = 0 To TL
                    ValArr(M, J) = ValArr(I, J)
                Next
            End If
        Next

        '...Re-dimention
        KL = M
        ' With no accepted row, ValArr becomes one row of Nothing cells. The check at the end then
        ' returns False.
        If M < 0 Then                       '...no definded parameters
            KL = 0
            ReDim ValArr(KL, TL)
        Else                                '...parameters exist; m = final row;
            RedimPreserveObj2(ValArr, KL, TL)
        End If

        '...Return 2-D array 
        Dim Cols() As Object = New Object() {0, 1, 2, 4, 8}
        TL = UBound(Cols)
        ReDim Arr2D(KL, TL)
        For I = 0 To KL
            For J = 0 To TL
                Arr2D(I, J) = CStr(ValArr(I, CInt(Cols(J))))
            Next
        Next

        '...Do not show parameters if there are none
        If ValArr(0, 0) Is Nothing Then Return False      '...empty array
        If ValArr(0, 0).ToString = "" Then Return False   '...first cell is empty
        Return True

    End Function
    Sub MeasureLength(Arr2D(,) As String, ByRef MaxLen() As Integer, Optional blnApplyLims As Boolean = True)
        '02. July 2020
        '-------------
        'Function extracts the maximum length of text elements in each column.
        'MaxLen() - computed maximum length for each column.

        If Arr2D.Length = 0 Then Exit Sub
        Dim K As Integer, L As Integer, II As Integer, JJ As Integer

        '...get size of 2D array
        II = UBound(Arr2D, 1)
        JJ = UBound(Arr2D, 2)

        '...Allocate dynamic array
        ReDim MaxLen(JJ)

        For K = 0 To JJ
            For L = 0 To II
                If L = 0 Then
                    MaxLen(K) = Len(Arr2D(L, K))
                Else
                    If MaxLen(K) < Len(Arr2D(L, K)) Then MaxLen(K) = Len(Arr2D(L, K))
                End If
            Next

            '...Truncate or extends the field width to the standard list width
            If blnApplyLims Then
                If K = 0 Then
                    MaxLen(K) = 5
                Else
                    If MaxLen(K) < 8 Then MaxLen(K) = 8
                End If
                If MaxLen(K) > 30 Then MaxLen(K) = 30
            End If
        Next

    End Sub
    Sub AnalyzeVarTags(ImpTag As String, ExpTag As String, ByRef Tag As String, ByRef Unit As String, OnlyImportTags As Boolean)
        '08. Jan. 2021
        '-------------
        'pregleda predana imena in enote pogonskih tokov – “tagov” do merilnih/kontrolnih mest ( MM/KM)
        '...v procesu ima tok isto ime na obeh straneh obeh KM (vhodnni izhodni KM);
        '...ponekod torej importne, ponekod pa zasledujemo izhodne tagge

        Tag = "" : Unit = ""
        If ImpTag = "" And ExpTag = "" Then
            'Error !
        ElseIf ExpTag = "" Then
            SplitTagAndUnit(ImpTag, Tag, Unit)
        ElseIf ImpTag = "" And OnlyImportTags = False Then
            SplitTagAndUnit(ExpTag, Tag, Unit)
        Else
            SplitTagAndUnit(ImpTag, Tag, Unit)
        End If
    End Sub
    Sub SplitTagAndUnit(TagAndUnit As String, ByRef Tag As String, ByRef Unit As String)
        '08. Jan. 2021
        '-------------
        'razdeli predano ime pogonskega toka – “taga” na ime in enoto.

        Const SYMBP$ = "[", SYMBƂ$ = "]"
        Dim S() As String

        Tag = "" : Unit = ""
        If TagAndUnit = "" Then Exit Sub

        '...parse string into array S() !
        ReDim S(-1)
        LineDemount(TagAndUnit, S, SYMBP, "")
        ' Only S(1) and S(2) are used. ReDim Preserve makes sure S(2) exists even when the text
        ' has no unit part, and the closing "]" is then removed from the unit.
        If UBound(S) > 0 Then
            ReDim Preserve S(2)
            Tag = Trim(S(1))
            If S(2) <> "" Then
                Unit = Trim(ReplaceCode(S(2), SYMBƂ, ""))
            End If
        Else
            ErrBeep()
        End If

    End Sub
    Sub RetrieveTaskITags(ByRef ValArr(,) As Object, ByRef strISrcID As String(), ByRef strITagNm As String(), ByRef strIUnit As String(),
                          ByRef IRowIdx As Integer(), ByRef Success As Boolean, Optional OnlyImportTags As Boolean = False)

        '08. Jan. 2021
        '-------------
        'Funkcija razpozna uvozne in izvozne tagge od vseh tagov v WIQ razpredelnici (ki jih prežema predana “ValArr“).
        Success = False

        Dim I As Integer, J As Integer, L As Integer, LIm As Integer
        Dim TagNm$, TagUn$, SrcID$, TagAndUnit$
        Dim SrcIdx As Integer

        '...Init return table
        Success = False
        ReDim strISrcID(0)
        ReDim strITagNm(0)
        ReDim strIUnit(0)
        ReDim IRowIdx(0)

        If IsArrayOK(ValArr) = False Then Exit Sub
        LIm = UBound(ValArr, 1)
        L = UBound(ValArr, 2)
        ReDim IRowIdx(LIm)
        IRowIdx(0) = -1

        '...Cikel v zanki
        SrcIdx = -1
        For I = 1 To LIm

            ' The last two columns are the import and export tag cells. Row 0 is skipped and
            ' marked -1 in IRowIdx.
            SrcID$ = If(CStr(ValArr(I, L - 1)), "")
            TagAndUnit = If(CStr(ValArr(I, L)), "")
            IRowIdx(I) = -1 '...JIC - default setting
            TagNm$ = "" : TagUn$ = ""
            AnalyzeVarTags(SrcID$, TagAndUnit, TagNm$, TagUn$, OnlyImportTags)
            If TagNm$ <> "" Then
                J = GetVectorIdx(0, TagNm$, strITagNm)              '02. Jul. 2020
                ' Each tag name gets one slot. Later rows with the same name share its index in
                ' IRowIdx, and rows without a tag keep -1.
                If J < 0 Then
                    '...Add new
                    SrcIdx = SrcIdx + 1
                    ReDim Preserve strISrcID(SrcIdx)
                    ReDim Preserve strITagNm(SrcIdx)
                    ReDim Preserve strIUnit(SrcIdx)
                    Dim MUnit As String = "", MinVal As String = "", LastVal As String = "", MasterTag As String = ""
                    IMP_Unpack(TagNm$, "", strISrcID(SrcIdx), strITagNm(SrcIdx), MUnit, MinVal, LastVal, MasterTag, True)
                    strIUnit(SrcIdx) = TagUn$
                    IRowIdx(I) = SrcIdx
                Else
                    '...Use found one
                    IRowIdx(I) = J
                End If
            End If
        Next

        ' Success only tells whether at least one tag was collected.
        Success = SrcIdx > -1

    End Sub
    Sub FindTaskITags(ByRef strISrcID() As String, ByRef UsedSrcID() As String, ByRef UsedTagCount As Integer(), ByRef Success As Boolean)
        '20. Feb. 2021
        '-------------
        'Function evaluates all used ITag sources and corresponding number of used tags in the task.

        Dim Rows As Integer, L As Integer, Idx As Integer, J As Integer, K As Integer, JJ As Integer, Kode As Integer
        Dim SrcKey$(), SrcUnit$(), KeyNm$
        Dim VarTP$(), TagNm$()
        Dim RatePos%(), ConcPos%()
        Dim MValue#(), RValue#(), EValue#()
        Dim MinVal() As String, Tp$(), MUnit$(), LastVal$(), MasterTag$()

        ReDim UsedSrcID(0)
        ReDim UsedTagCount(0)
        Dim ParSrc$(0)
        Dim TagID(0) As Integer

        '...Retrieve the task variables and their characteristics
        Kode = RetrieveITagParams(ParSrc, TagNm, RatePos, ConcPos, VarTP, Tp, MValue, RValue, EValue,
                                  MUnit, True, MinVal, LastVal, MasterTag)

        Rows = UBound(ParSrc)
        ReDim strISrcID(Rows)
        ReDim SrcKey(Rows)
        ReDim SrcUnit(Rows)
        ReDim TagID(Rows)

        '...ekstraction of all ITag sources
        Idx = -1
        For L = 0 To Rows
            ' Uniqueness is by source plus tag name, so one source can appear several times.
            ' UsedTagCount then counts these source|tag entries per source.
            KeyNm = ParSrc(L) & "|" & TagNm(L)
            K = GetVectorIdx(0, KeyNm, SrcKey)
            If K < 0 Then
                Idx = Idx + 1
                strISrcID(Idx) = ParSrc(L)
                SrcKey(Idx) = KeyNm
                SrcUnit(Idx) = MUnit(L)
                TagID(L) = Idx
            Else
                TagID(L) = K
            End If
        Next

        '...reducing of list with unique ITag sources
        Rows = Idx
        If Rows > -1 Then
            ReDim Preserve strISrcID(Rows)
            ReDim Preserve SrcKey(Rows)
            ReDim Preserve SrcUnit(Rows)
            ReDim Preserve TagID(Rows)
        End If

        '...cutting the used sources ITags (without mapping form source)
        For L = 0 To Rows
            K = InStr(SrcKey(L), "|")
            SrcKey(L) = Mid(SrcKey(L), K + 1)
            EnhanceVectorU(UsedSrcID, strISrcID(L))
        Next

        '...Determination of number of used ITags for each unique source
        JJ = UBound(UsedSrcID) : ReDim UsedTagCount(JJ)
        For J = 0 To JJ
            For L = 0 To Rows
                If UsedSrcID(J) = strISrcID(L) Then UsedTagCount(J) = UsedTagCount(J) + 1
            Next
        Next

        '...Return Ok code
        Success = Kode = 0 And UsedSrcID(0) <> ""

    End Sub
    Sub CommentTaskITags(WiqSource As String, ByRef UsedSrcID() As String, ByRef UsedTagCount As Integer())
        '21. Feb. 2021
        '-------------
        'Sub comments string "ITag sources" and corresponded number of "ITags" on given array "Source" & "UsedTagCount".

        Dim JJ As Integer, K As Integer, L As Integer, Idx As Integer
        Dim MSG$, ArrStr$()

        JJ = UBound(UsedSrcID)
        Idx = GetVectorIdx(0, WiqSource, UsedSrcID)
        ' No report is shown when the task uses exactly one source and it is the expected one.
        If JJ = 0 And Idx = 0 Then Exit Sub

        '...Final report string
        MSG$ = "Expexted source: " & WiqSource & vbCrLf & vbCrLf

        '...Dimensioning of redable array
        L = UBound(UsedSrcID)   '...or L = JJ;
        ReDim ArrStr$(L)
        For K = 0 To L
            ArrStr$(K) = UsedSrcID(K) & "      (Used tags: " & CStr(UsedTagCount(K)) & ")"
        Next

        '...Report string formation
        If JJ = 0 And Idx < 0 Then
            MSG$ = MSG$ & "Given task does not use expected source !" & vbCrLf & vbCrLf
            MSG$ = MSG$ & "Used source: " & UsedSrcID(0) & vbCrLf
            MSG$ = MSG$ & "Used tags: " & CStr(UsedTagCount(0)) & vbCrLf
        ElseIf JJ > 0 And Idx < 0 Then
            MSG$ = MSG$ & "Expected source not in sources used in given task !" & vbCrLf & vbCrLf
            MSG$ = MSG$ & JoinStrings2(vbCrLf, ArrStr$)
        Else
            MSG$ = MSG$ & "Expected source is one of sources used in given task !" & vbCrLf & vbCrLf
            MSG$ = MSG$ & JoinStrings2(vbCrLf, ArrStr$)
        End If

        '...Show report dialog
        If MSG$ <> "" Then
            MsgBox(MSG$, vbInformation, "UpdateBaseTask:")
        End If

    End Sub
    Function RoundBegDate(RawDate As Date) As Date
        '-------------------------------------------------------
        ' Round value of DATE variables to the nearest step (sec, min, h or d). Pri se seconds round to the step down to the period beginning.
        ' Return value: rounded value of DATE variable (without secconds and/or minutes).
        '-------------------------------------------------------
        '07. Oct. 2020
        If DateTime.Compare(RawDate, Nothing) = 0 Then RoundBegDate = RawDate
        ' All of the time of day is removed first. For steps 1 to 60 the hour and the minutes,
        ' floored to a whole step, are added back. Example: step 15, 11:28:40 gives 11:15:00. Step
        ' 1440 and any other step give midnight.
        RawDate = DateAdd("s", -Second(RawDate), RawDate)
        Dim OutDate As Date = DateAdd("n", -Minute(RawDate), RawDate)

        '...minute & hour
        OutDate = DateAdd("h", -Hour(RawDate), OutDate)
        Select Case BDT.BalStep
            Case 1440
                '...Exactly a day
                OutDate = OutDate
            Case 1 To 60                '...Minutes
                OutDate = DateAdd("h", Hour(RawDate), OutDate)
                OutDate = DateAdd("n", (Minute(RawDate) \ BDT.BalStep) * BDT.BalStep, OutDate)

            Case Else
        End Select
        RoundBegDate = OutDate

    End Function
    Function RoundEndDate(RawDate As Date) As Date
        '-------------------------------------------------------
        ' Roundvalue of DATE variable to the nearest step (sec, min, h or d). Pri se second roundes to the step up to the period end.
        ' Return value: rounded value of DATE vaiable (without second and minutes)
        '-------------------------------------------------------
        '07. Oct. 2020
        If DateTime.Compare(RawDate, Nothing) = 0 Then Return RawDate
        ' A time at exactly midnight is already a period end and is returned unchanged. One second
        ' earlier it lies on the previous day.
        If RawDate.Day <> DateAdd("s", -1, RawDate).Day Then Return RawDate

        '...Second (minute, hour, day, month, year)
        RawDate = DateAdd("s", -Second(RawDate), RawDate)
        Dim OutDate As Date = DateAdd("n", -Minute(RawDate), RawDate)
        OutDate = DateAdd("h", -Hour(RawDate), OutDate)

        '...by modulo 60 or by modulo 1440 (1 day = 24*60 minutes)
        Select Case BDT.BalStep
            ' For a daily step the end is the last second of the same day. Example: 11:28 gives
            ' 23:59:59.
            Case 1440
                OutDate = DateAdd("d", 1, OutDate)
                OutDate = DateAdd("s", -1, OutDate)
            Case 1 To 60                           '...round up (e.g. 11:28 -> 11:30:00)
                OutDate = DateAdd("h", Hour(RawDate), OutDate)
                OutDate = DateAdd("n", ((Minute(RawDate) + BDT.BalStep - 1) \ BDT.BalStep) * BDT.BalStep, OutDate)

            Case Else
                ' Steps other than 1440 and 1 to 60 beep and return midnight of the same day.
                ErrBeep()
        End Select
        RoundEndDate = OutDate

    End Function
    Sub FindIndexes(WiqSource As String, ByRef IdxS As Integer, ByRef IdxT As Integer)
        '17. Mar. 2020
        '-------------

        '...Find target
        If TRG.n = 0 Then ReadTargets("")
        IdxT = GetVectorIdx(1, WiqSource, TRG.ID)

        '...Find source
        If src.n = 0 Then ReadSources("", "")
        IdxS = GetVectorIdx(1, WiqSource, src.ID)

    End Sub
    Function CountPointsX(Datum1 As Date, ByRef Datum2 As Date) As Integer

        '...Calculate number of steps in time interval
        Select Case BDT.BalStep

            Case 1440       '("DAY")
                CountPointsX = DateDiff("d", Datum1, Datum2)

            Case 60             ' Else If [STEP] = "HOUR" Then
                'If two dates are equal, cout one step less (minus), unless the start date is on the 24 o'clock.
                '...downward to be equipolated with the minute setp counting down; 31. Jul. 2020
                If Datum1 = Datum2 And Hour(Datum1) = 0 Then Datum2 = DateAdd("d", 1, Datum2)
                CountPointsX = DateDiff("h", Datum1, Datum2)

            ' Steps 31 to 59 fall into Case Else and return -1. Step 60 is caught by the case
            ' above.
            Case 1 To 30        'Else If [STEP] = "MINUTE" Then
                If Datum1 = Datum2 And Hour(Datum1) = 0 And Minute(Datum1) = 0 Then Datum2 = DateAdd("d", 1, Datum2)
                ' "/" yields a Double that is rounded when assigned to Integer. The count is exact
                ' only when the interval is a whole number of steps.
                CountPointsX = DateDiff("n", Datum1, Datum2) / BDT.BalStep

            Case Else
                CountPointsX = -1
        End Select

    End Function
    Function ReadNewValues(WiqSource As String, BegTime As Date, EndTime As Date, strTagName() As String, ByRef dblValue() As Double, ByRef ErrMess As String) As Integer

        Dim I As Integer, J As Integer, M As Integer, K As Integer
        Dim IdxS As Integer, IdxT As Integer, Kode As Integer
        Dim R As Double, Rtrn As Boolean
        Dim CurrValue As String = "", SQL1 As String = ""

        '...Find data indexes (of source and target)
        Kode = 1
        ErrMess = ""
        FindIndexes(WiqSource, IdxS, IdxT)

        '...Test data source
        K = UBound(strTagName)
        Rtrn = IsSourceOK_Tags(IdxS, EndTime, "", src.Cnn(IdxS), ErrMess)
        If Rtrn = False Then
            ReDim dblValue(K)
            ErrMess = "Data source """ & src.ID(IdxS) & """ not open !"
            Return Kode
        End If

        '...Test values
        ReDim dblValue(K)
        M = 0 : J = 0
        For I = 0 To K
            ' Every slot starts at the missing-value marker, so tags that fail keep 8.0E+29 and
            ' CalculateModel ignores them.
            dblValue(I) = 8.0E+29                                                          '...Init missing value
            Rtrn = IsValueImported(IdxS, strTagName(I), EndTime, False, False, "AVG", CurrValue$)
            If Rtrn Then
                If IsAppDbl(CurrValue$, R) Then                                             'Convert string to double var. "R"
                    M = M + 1                                                               '...Sucessful value retrieved !
                    dblValue(I) = R                                                         'Sets array of NEW (or CURRENT) values with the retrieved value.
                Else
                    J = J + 1
                    ' Only the first nine failing tags are listed; "..." is added when there are
                    ' more.
                    If J <= 9 Then SQL1 = SQL1 & CStr(J) & ".  " & strTagName(I) & vbCrLf
                End If
            Else                                                                            'Value is not imported or given --> Error !
                J = J + 1                                                                   'Error number of not found values.
                If J <= 9 Then SQL1 = SQL1 & CStr(J) & ".  " & strTagName(I) & vbCrLf
            End If
        Next
        ' Return codes: 1 means the source is not open, 5 means no value at all was read, and 0
        ' means at least one value was read, even if some are missing.
        Kode = 0

        '...Check the warnings (!!!)
        If M = 0 Then
            ErrMess = ErrMess & "No record returned from source """ & src.ID(IdxS) & """ !"
            Kode = 5                  '...Wrong selection of tags or time
        ElseIf J > 0 Then
            ' Here ErrMess is replaced, whereas the no-record case above appends to the text from
            ' IsSourceOK_Tags.
            ErrMess = "Some values not found: " & CStr(J) & " of " & CStr(K + 1) & vbCrLf & vbCrLf
            If J > 9 Then SQL1 = SQL1 & "..." & vbCrLf
            ErrMess = ErrMess & SQL1
        Else
        End If

        Return Kode

    End Function
    Function GetWiqSQL(WiqTable As String) As String

        '01. Feb. 2020
        '-------------
        ' The column order must match the Arr2D columns written by GetWiqDst, which copies Arr2D
        ' column J into field J. FilterParams builds those from ValArr columns 0, 1, 2, 4 and 8.
        Return "Select type,name,descr,oldval,unit,maxdif " & "from " & WiqTable & " "

    End Function
    Function GetWiq3SQL(WiqTable As String) As String

        '04. Dec. 2019
        '-------------
        Return "Select type,name,descr,oldval,unit,maxdif,newval,dif " & "from " & WiqTable & " "

    End Function
    Function DatatableChanged(tbl1 As DataTable, tbl2 As DataTable) As Boolean

        Dim blnChanged As Boolean = False

        '...check number of rows and columns
        If tbl1.Rows.Count <> tbl2.Rows.Count OrElse tbl1.Columns.Count <> tbl2.Columns.Count Then
            blnChanged = True
            Return blnChanged
        End If

        '...check all cells
        For r As Integer = 0 To tbl1.Rows.Count - 1
            For c As Integer = 0 To tbl1.Columns.Count - 1
                If Not Object.Equals(tbl1.Rows(r)(c), tbl2.Rows(r)(c)) Then
                    blnChanged = True
                End If
            Next
        Next

        Return blnChanged

    End Function
    Sub PrepareVariValues(VID As Integer, ByRef VariArr As Object(,))

        '15.07.2015 (Nadaljevanje dela 28.3.2014)
        'OUT
        'VariArr(,) - replacing MEAS value in Calc. value

        Dim I As Integer, K As Integer, J As Integer
        Dim M As Integer, IdxV As Integer, IdxC As Integer
        Dim SEC As String = "", TypeP As String = ""
        Dim G As String = "", CidX As String = "", STR As String = ""
        Dim V As Integer, TypeBase$, TypeSolv$

        '...Initial settings
        If IsVariantsRead(VID, SEC, TypeP) = False Then Exit Sub
        ' V is taken from the variant's type before TypeP is reused for each row's type.
        V = Val(TypeP)

        K = UBound(VariArr, 1)
        M = UBound(VariArr, 2)
        For I = 1 To K

            '...Catch empty (nothing) cells
            For J = 0 To M
                If IsNothing(VariArr(I, J)) Then VariArr(I, J) = ""
            Next J

            TypeP = VariArr(I, 0).ToString
            G = VariArr(I, 1).ToString
            ' Concentration rows hold two names in one cell, delimited by "<" and ">". The inner
            ' part is looked up as an S variable and the outer part as a C variable.
            If TypeP = "C" Then
                STR = ""
                CidX = ""
                CidX = Trim(GetSubstring("[" & G, "[", "<", 0, 0))
                STR = Trim(GetSubstring(G, "<", ">", 0, 0))
                IdxV = GetVariableIdx("S", STR)
                IdxC = GetVariableIdx("C", CidX)
            Else
                IdxV = GetVariableIdx(TypeP, G)
                IdxC = 0
            End If

            '...Calling of value types in base & solved tasks
            TypeBase = GetValTypeX(TypeP, IdxV, IdxC, BDT_Base)
            TypeSolv = GetValTypeX(TypeP, IdxV, IdxC, BDT_Solv)

            '...Base task: reset quality grade value based on value type
            If VariArr(I, 3).ToString = ValTP.n OrElse VariArr(I, 3).ToString = ValTP.f Or
                VariArr(I, 3).ToString = ValTP.z Then
                VariArr(I, 7) = 0
            End If

            Select Case V

                Case 0              '...User defined tags used in BDT_Base
                Case 1              '...New value export goes directly into base task

                    '...define new value
                    If TypeBase = ValTP.n Then
                        If TypeSolv <> ValTP.NN Then VariArr(I, 4) = VariArr(I, 6)
                    End If

                Case 2              ':   ...Relaxation export
                    If TypeSolv <> ValTP.NN Then VariArr(I, 4) = VariArr(I, 6)

                Case Else

            End Select
        Next

    End Sub
    Sub RunVariant(VID As Integer, CurForm As Form, ByRef blnSuccess As Boolean)

        Dim I As Integer, J As Integer, K As Integer, STR As String, blnAccept As Boolean
        Dim VariUpdated As Boolean, ChgQua As Integer
        Dim ValArr As Object(,), VariArr As Object(,), BaseArr As Object(,)
        Dim VektBase2 As TypeBDT

        VektBase2 = CloneObj(BDT_Init)
        blnSuccess = False

        '...Copy BDT to BDT_Start
        If G_VariMode = False Then
            BDT_Start = CloneObj(BDT)
        Else
            VektBase2 = CloneObj(BDT)
            BDT = CloneObj(BDT_Start)
        End If
        BDT_Prev = CloneObj(BDT)
        VariArr = Nothing : BaseArr = Nothing : ValArr = Nothing

        '...Set input parameters !!!
        G_CurForm = CurForm
        K = VID
        ' TempID carries the requested variant while Vari.ID is cleared, so the first RunModel
        ' solves the base task only.
        BDT.Vari.TempID = VID        '...needed in "IN_Param.FRM" !!! 04.05.2017
        BDT.Vari.ID = 0        '...needed in "IN_Param.FRM" !!! 04.05.2017
        STR = "" : blnAccept = False : J = 0              '...nothing updated yet...no update - no save !!!
        CursorWait2Current()
        G_NoPreproc = False                                 ' ...honour preprocessing
        J = RunModel(False)
        CursorDefault2Current()
        If J = 0 Then
            J = ProvideParams(VariArr)                  '...Collects VariArr(,) data from BDT
            BaseArr = VariArr
        Else
            If STR = "" Then
                STR = ErrDescDLL(J)
                ErrBeep()
            Else    'part of existing text
                STR = STR & vbCrLf & ErrDescDLL(J)
            End If
        End If
        If STR <> "" Then
            ErrBeep()
            MsgBox(STR, vbCritical, "When updating base task:")
        End If
        blnAccept = (J = 0) And STR = ""   '...code & msg

        If Not blnAccept Then
            If IsNothing(VariArr) Then
                '...nothing to do
            ElseIf IsNothing(BaseArr) Then
                BaseArr = VariArr
            Else
            End If
            blnAccept = Not IsNothing(BaseArr)
        End If

        '...Testing the New and Solved values
        If blnAccept Then

            'Backup of base task 
            BDT_Base = CloneObj(BDT)

            '...Apply Variant to New and Solved values
            If VID = 0 Then                           '...no variant
                ValArr = BaseArr
                blnSuccess = True                       '...but still not solved !!!
            Else                                    '...Use base task values and variants
                ValuesForVariant(VID, BaseArr, BDT, BDT_Solv)                 '...Variant; V4=V1+V3 ...variantni izvozi
                ApplyVariant(VID, blnAccept, ChgQua)
                ExportCFG_From(VID)
                If blnAccept OrElse ChgQua > -1 Then
                    J = 0
                    If J = 0 Then
                        CursorWait2Current()
                        J = ProvideParams(ValArr)
                        CursorDefault2Current()
                        If J Then STR = "Reading array from task failed" & vbCrLf
                    End If
                    blnAccept = (J = 0)

                    BDT_Curr2 = CloneObj(BDT)
                    PrepareVariValues(VID, ValArr)

                    '...Pass EXPORT values to task
                    J = PassTaskParams(ValArr)
                    VariUpdated = CurForm IsNot Nothing

                    '...Solution of calibration or validation procedure of direct solver
                    I = SLV.SQPD           '...no print in DD [Fix status]
                    SLV.SQPD = 0
                    If CFG.Debug Then
                    End If
                    ' The first RunModel already did the preprocessing, so it is skipped for the
                    ' variant run.
                    G_NoPreproc = True                              '...already did it above
                    J = RunModel(VariUpdated)
                    G_NoPreproc = False
                    SLV.SQPD = I
                    If J = 0 Then
                        ' Values are restored from BDT_Curr2, the copy taken before the variant
                        ' values were passed in.
                        RestoreValues(BDT_Curr2, True)   ' ...basic task not changed
                        blnSuccess = True
                    End If

                End If
            End If
        End If

        '...Save the variant task and restore the starting task
        BDT_Vari = CloneObj(BDT)
        If G_VariMode = False Then
            BDT = CloneObj(BDT_Start)
            BDT_Prev = CloneObj(BDT_Start)
        Else
            BDT = CloneObj(VektBase2)
        End If
        BDT.Vari.ID = VID                        '...  we have applied variant
        BDT.Vari.TempID = 0
        BDT_Vari.Vari.ID = VID       '...save pointer to variant

    End Sub
    Sub ExportVariant(CurForm As Form)
        '20. Nov.2017
        '------------
        'Function exports prepared results only, for some variant already applied to the earlier version of Base task
        Dim K As Integer, J As Integer

        K = BDT_Vari.Vari.ID
        ' Vari.ID of 0 means the last run used the base task only, so there is nothing to export.
        If K = 0 Then Exit Sub                   '...nothing to do, becouse we are running pure, base task

        '...Save some settings for BDT in WorkMode ..., and then restore these settings 28.02.2016
        J = WorkMode.wMode
        Dim VektBDT As TypeBDT = CloneObj(BDT)
        ' BDT is swapped for BDT_Vari just for SaveToTarget. Finally puts BDT and the work mode
        ' back even when saving throws, and the exception is not passed on.
        Try
            WorkMode.wMode = 0
            BDT = CloneObj(BDT_Vari)
            SaveToTarget(CurForm)
        Catch ex As Exception
        Finally
            WorkMode.wMode = J
            BDT = CloneObj(VektBDT)
        End Try

    End Sub
    Function RunModel(Optional blnSaveRes As Boolean = False) As Integer
        '01. Jun 2021
        '------------

        Dim Dllmode As Boolean = TSK.DLLMode
        Dim AutoMode As Boolean = TSK.AutoMode
        Dim NoSaving As Boolean = G_NoSaving

        '...Set DLL model
        If blnSaveRes = False Then
            TSK.DLLMode = True
            TSK.AutoMode = TSK.AutoMode
            G_NoSaving = True
        Else
            TSK.DLLMode = False
            TSK.AutoMode = False
            G_NoSaving = False
        End If

        '...Run model
        Dim Knt As Integer = 0, ErrNum As Integer = 0, Solvd As Boolean = False
        Dim Kode As Double = 0, Iterations As Integer = 0
        ' MaxCalcTime is passed as 0 and no tag names or values are given. The return value is
        ' CalculateModel's ErrNum, so 0 means success.
        RunModel = CalculateModel(Nothing, Nothing, Knt, ErrNum, Solvd, Kode, Iterations)

        '...Restore DLL model
        TSK.DLLMode = Dllmode
        TSK.AutoMode = AutoMode
        G_NoSaving = NoSaving

    End Function
    Sub CopyBDT(WhatCopy As String)
        '01. Jun 2021
        '------------
        'Method copy BDT to requested place, above shortcuts

        Select Case WhatCopy.ToUpper
            Case "ANAL"
                BDT_Anal = CloneObj(BDT)
            Case "BASE"
                BDT_Base = CloneObj(BDT)
            Case "CURR"
                BDT_Curr = CloneObj(BDT)
            Case "CURR2"
                BDT_Curr2 = CloneObj(BDT)
            Case "HIST"
                BDT_Hist = CloneObj(BDT)
            Case "PREV"
                BDT_Prev = CloneObj(BDT)
            Case "SOLV"
                BDT_Solv = CloneObj(BDT)
            Case "START"
                BDT_Start = CloneObj(BDT)                        'Temporarly variable which is needed any time
            Case ""
                Exit Sub                                                            'Nothing needed
            Case "BASEANAL"
                BDT_BaseAnal = CloneObj(BDT_Anal)
            Case "BASEPREV"
                BDT_BasePrev = CloneObj(BDT_Prev)
            Case "BASESOLV"
                BDT_BaseSolv = CloneObj(BDT_Solv)
            Case "BASEHIST"
                BDT_BaseHist = CloneObj(BDT_Hist)
        End Select

    End Sub
    Function GetSQPD() As Integer

        '13. Jun. 2021
        '-------------
        GetSQPD = SLV.SQPD

    End Function
    Sub SetSQPD(intSQPD As Integer)

        '13. Jun. 2021
        '-------------
        SLV.SQPD = intSQPD

    End Sub
    Function GetNoPreproc() As Boolean

        '13. Jun. 2021
        '-------------
        GetNoPreproc = G_NoPreproc

    End Function
    Sub SetNoPreproc(blnNoPreproc As Boolean)

        '13. Jun. 2021
        '-------------
        G_NoPreproc = blnNoPreproc

    End Sub

End Module
End Namespace
