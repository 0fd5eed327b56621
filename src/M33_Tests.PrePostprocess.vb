' Evaluates the bodies of BDT.UDE entries and writes their numeric results into the shared BDT
' model, either as inputs before a calculation or as solved values after it. RunPreprocess runs
' PreprocessV, PreprocessStrm and PreprocessConc in a fixed order. Each of these finds the UDE
' linked to an entry through a Prep array, evaluates it with PutValues and stores the number with
' SetVarInpValue; PreprocessOneVar does the same work for a single entry. RunPostprocess works on
' a BDT passed through UnitsBDT while holding a clone, copies only the values it sets into that
' clone, and puts the clone back as BDT at the end. G_UdeID holds the ID of the UDE being
' evaluated; GetMaxLength and GetDiamCount are small lookups over the same data.
Imports Torlafen.Net.M03_Declar2
Imports Torlafen.Net.M11_DESC2
Imports Torlafen.Net.M18_GUI
Imports Torlafen.Net.M38_Units
Imports Torlafen.Net.M54_Import
Imports Torlafen.Net.M59_Variant
Imports Torlafen.Net.M62_Solver
Imports Torlafen.Net.M66_Calc
Imports Torlafen.Net.M82_Libra
Imports Torlafen.Net.M84_Libra2

Namespace Torlafen.Net
Partial Module M33_Tests


    ''' <summary>
    ''' Maps a type code to a width; the code is upper-cased first, so "ude" and "UDE" both give 16,
    ''' and any code not listed gives 0.
    ''' </summary>
    Function GetMaxLength(NameType As String) As Integer
        '------------------------------------------------
        '   RYCHLE ZJISTI, JAKE DELKY MAJI XXX ve FORM_TABLE_Raw
        '------------------------------------------------

        Dim Lng As Integer = 0

        Select Case UCase(NameType)
            Case "N", "S", "E"
                Lng = 16
            Case "D" : Lng = 50
            Case "G" : Lng = 20
            Case "UE", "UDE", "UF" : Lng = 16
            Case "C" : Lng = 10
            Case "R" : Lng = 10
            Case "F" : Lng = 10

            Case "T" : Lng = 18
            Case "P" : Lng = 18
            Case "X" : Lng = 18

            Case "EPS" : Lng = 18
            Case "V" : Lng = 18

            Case "H" : Lng = 10
            Case "TP" : Lng = 1
            Case "SRC" : Lng = 10
            Case "LN" : Lng = 40
            Case "HD" : Lng = 60
            Case "VARI" : Lng = 50

            ' Numeric codes return their own value as the width, e.g. "90" gives 90.
            Case "3" : Lng = 3
            Case "4" : Lng = 4
            Case "12" : Lng = 12
            Case "16" : Lng = 16
            Case "30" : Lng = 30
            Case "60" : Lng = 60
            Case "90" : Lng = 90
            Case "I" : Lng = 16

        End Select

        GetMaxLength = Lng

    End Function

    ''' <summary>
    ''' Counts streams from 1 to BDT.Strm.n that have a usable diameter, skipping those with EnS(i)
    ''' = 1; a stream is counted once even when both tests below would pass, because the second is
    ''' an ElseIf.
    ''' </summary>
    Function GetDiamCount() As Integer
        '----------------------------------------------
        '   VRACI POCET PORUEZ, U NICHZ EXISTUJE SKUTECNY PRUMER
        '   VCETNE HLD ANO i NE VRACI HYDR. PRUMER
        '----------------------------------------------
        Dim n As Integer = 0
        Dim i As Integer
        With BDT.Strm
            For i = 1 To .n
                If BDT.EnS(i) = 1 Then Continue For
                ' SDiam takes precedence; DPipe is consulted only when HyS(i) = 1 and SDiam(i).Val
                ' fails IsGTZero.
                If IsGTZero(BDT.SDiam(i).Val) Then
                    n += 1
                ElseIf BDT.HyS(i) = 1 And IsGTZero(BDT.DPipe(i)) Then
                    n += 1
                End If
            Next
        End With
        GetDiamCount = n
    End Function


    '---------------------------------------------------------------------------------------
    ' Procedure : PreprocessOneVar
    ' Purpose   : Preprocessing of one variable with UDE
    ' VarPos    : IF > 0, perform preprocessing for position VarPos only
    '             IF = 0, perform preprocessing from 1 to maximum value
    '---------------------------------------------------------------------------------------
    '
    Public Sub PreprocessOneVar(VarType As String, VarPos As Integer, VarPos2 As Integer)


        ' VarPos2 is used only for the "C" case; an unrecognised VarType does nothing, and "V"
        ' maps to BDT.A with BDT.PrepAux.
        Select Case VarType
            Case "T" : PreprocessV("T", BDT.T, BDT.PrepT, VarPos)
            Case "P" : PreprocessV("P", BDT.P, BDT.PrepP, VarPos)
            Case "X" : PreprocessV("X", BDT.X, BDT.PrepX, VarPos)
            Case "EPS" : PreprocessV("EPS", BDT.Eps, BDT.PrepEps, VarPos)
            Case "V" : PreprocessV("V", BDT.A, BDT.PrepAux, VarPos)
            Case "S" : PreprocessStrm(VarPos)
            Case "C" : PreprocessConc(VarPos, VarPos2)
        End Select

    End Sub

    ''' <summary>
    ''' Returns True when there is nothing to do (no UDE, or G_NoPreproc set), otherwise True only
    ''' if all seven passes finish without an exception; an exception stops the remaining passes,
    ''' and what earlier passes wrote stays in BDT.
    ''' </summary>
    Public Function RunPreprocess() As Boolean

        G_UdeID = ""

        If BDT.UDE.n = 0 Then Return True
        If G_NoPreproc = True Then Return True

        Dim Ret As Boolean
        Dim ErrMsg As String = ""

        Dim StockOld As Double

        ' StockFact is forced to 1 while expressions are evaluated and restored after the Try
        ' block, so the old value comes back even after an exception.
        StockOld = BDT.StockFact
        BDT.StockFact = 1

        GUI_MessBar(Msg(2088, -1) & "...", 4)

        Try
            ' Each pass writes into BDT immediately, before the next pass starts.
            PreprocessV("T", BDT.T, BDT.PrepT)
            PreprocessV("P", BDT.P, BDT.PrepP)
            PreprocessV("X", BDT.X, BDT.PrepX)
            PreprocessV("EPS", BDT.Eps, BDT.PrepEps)
            PreprocessV("V", BDT.A, BDT.PrepAux)
            PreprocessStrm()
            PreprocessConc()
            ErrMsg = ""

        Catch ex As Exception
            ErrMsg = ex.Message
        Finally

        End Try

        GUI_MessBar(Msg(1013, -1), 4)

        ' Cleared because each pass leaves G_UdeID set to the last UDE it evaluated.
        G_UdeID = ""
        '
        BDT.StockFact = StockOld

        Return String.IsNullOrEmpty(ErrMsg)

    End Function

    ''' <summary>
    ''' VarPos = 0 walks every entry from 1 to TypV.n; VarPos &gt; 0 processes only that entry, e.g.
    ''' VarPos = 3 gives Istart = Iend = 3. TypV and PrepV are only read here; values are written
    ''' through SetVarInpValue, keyed by VarType and index.
    ''' </summary>
    Sub PreprocessV(VarType As String, ByRef TypV As TypeV, ByRef PrepV() As TypePrep, Optional ByVal VarPos As Integer = 0)
        Dim i As Integer
        Dim j As Integer
        Dim ErrPos As Integer
        Dim PmbxOut As Double
        Dim Istart As Integer = 1
        Dim Iend As Integer = TypV.n
        '----------------------------------------------------
        '   PROVEDE PREPROCESSING PRO PROM. TypV.
        '   TYP PROMENNE VarType V PRIPADE VECTORU
        '----------------------------------------------------

        If VarPos > 0 Then
            Istart = VarPos
            Iend = Istart
        End If

        For i = Istart To Iend
            ' PrepV(i).UDE is the index into BDT.UDE; zero or negative means the entry has no
            ' expression.
            j = PrepV(i).UDE
            If j <= 0 Then Continue For
            ' Only UDE entries with Used = 0 are evaluated here; entries with any other Used value
            ' are skipped.
            If BDT.UDE.Used(j) = 0 Then
                G_UdeID = BDT.UDE.ID(j)
                Dim EqStrE As String = OdstranBileZnaky(BDT.UDE.Body(j))
                ' ErrPos comes back through the last argument; a non-zero ErrPos, a non-numeric
                ' result or a value IsValMissing flags leaves the input untouched, with nothing
                ' reported.
                Dim ResE As String = PutValues(EqStrE, True, False, True, ErrPos)
                If ErrPos = 0 Then
                    If IsAppDbl(ResE, PmbxOut) Then
                        If Not IsValMissing(PmbxOut) Then SetVarInpValue(VarType, i, 0, PmbxOut)
                    End If
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Same steps as PreprocessV but over streams: PrepS holds the link and values are written as
    ''' type "S"; StrmPos = 0 means all streams.
    ''' </summary>
    Sub PreprocessStrm(Optional ByVal StrmPos As Integer = 0)
        '----------------------------------------------------
        '   PROVEDE PREPROCESSING PRO PROUDY S.
        '----------------------------------------------------
        Dim i As Integer
        Dim j As Integer
        Dim ErrPos As Integer
        Dim PmbxOut As Double
        Dim EqStrE As String
        Dim ResE As String
        Dim Istart As Integer = 1
        Dim Iend As Integer = BDT.Strm.n

        If StrmPos > 0 Then
            Istart = StrmPos
            Iend = Istart
        End If

        For i = Istart To Iend
            j = BDT.PrepS(i).UDE
            If j <= 0 Then Continue For
            ' Streams whose ID contains "&PZ" anywhere are never given a value from an expression.
            If InStr(BDT.Strm.ID(i), "&PZ") <> 0 Then Continue For
            If BDT.UDE.Used(j) = 0 Then
                G_UdeID = BDT.UDE.ID(j)
                EqStrE = OdstranBileZnaky(BDT.UDE.Body(j))
                ResE = PutValues(EqStrE, True, False, True, ErrPos)
                If ErrPos = 0 Then
                    If IsAppDbl(ResE, PmbxOut) Then
                        If Not IsValMissing(PmbxOut) Then SetVarInpValue("S", i, 0, PmbxOut)
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Walks streams (StrmPos) by concentration index (ConcPos), each 0 meaning the full range 1 to
    ''' BDT.Strm.n or 1 to BDT.C.n; passing only ConcPos = 2 processes index 2 on every eligible
    ''' stream.
    ''' </summary>
    Sub PreprocessConc(Optional ByVal StrmPos As Integer = 0, Optional ByVal ConcPos As Integer = 0)
        '----------------------------------------------------
        '   PROVEDE PREPROCESSING PRO KONCENTRACE.
        '----------------------------------------------------
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim ErrPos As Integer
        Dim PmbxOut As Double
        Dim EqStrE As String
        Dim ResE As String
        Dim Istart As Integer = 1
        Dim Iend As Integer = BDT.Strm.n
        Dim Jstart As Integer = 1
        Dim Jend As Integer = BDT.C.n

        If StrmPos > 0 Then
            Istart = StrmPos
            Iend = Istart
        End If

        If ConcPos > 0 Then
            Jstart = ConcPos
            Jend = Jstart
        End If

        For i = Istart To Iend
            ' Only streams with EnS(i) = 0 whose BDT.MS entry points to themselves are processed;
            ' a stream with MS(i) <> i is skipped.
            If BDT.EnS(i) = 0 AndAlso i = BDT.MS(i) Then
                For k = Jstart To Jend
                    ' PrepC is indexed by stream and concentration, so the UDE link is per pair
                    ' and the value is written with both i and k.
                    j = BDT.PrepC(i, k).UDE
                    If j <= 0 Then Continue For
                    If BDT.UDE.Used(j) = 0 Then
                        G_UdeID = BDT.UDE.ID(j)
                        EqStrE = OdstranBileZnaky(BDT.UDE.Body(j))
                        ResE = PutValues(EqStrE, True, False, True, ErrPos)
                        If ErrPos = 0 Then
                            If IsAppDbl(ResE, PmbxOut) Then
                                If Not IsValMissing(PmbxOut) Then SetVarInpValue("C", i, k, PmbxOut)
                            End If
                        End If
                    End If
                Next
            End If
        Next
    End Sub


    ''' <summary>
    ''' Evaluates every UDE that FindPostUDF accepts and writes its value to the targets it returns.
    ''' Work is done on BDT after UnitsBDT, while BDT_Bak keeps the state from before. Only target
    ''' values and the T and X entries named in the body are copied across, and BDT_Bak replaces BDT
    ''' at the end, so any other change to the working copy is discarded.
    ''' </summary>
    Function RunPostprocess() As Boolean
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim n As Integer
        Dim Pos As Integer
        Dim Value As Double
        Dim ValueOld As Double
        Dim IEE As String
        Dim UdeIden As String
        Dim UdeBody As String
        Dim OutPmbx As String = ""
        Dim BDT_Bak As TypeBDT
        Dim Pmbx() As String = {}
        Dim PmbxID() As String = {}
        Dim PmbxIter() As Integer = {}     'PRO VECTORY
        Dim PmbxType() As String = {}
        Dim IndT() As Integer     'TEPLOTA, U NI JE HODNOTA ZMENENA
        Dim IndX() As Integer    'KONCENTRACE, U NI JE HODNOTA ZMENENA
        Dim ErrPos As Integer
        Dim ErrMsg As String
        Dim ResE As String

        If G_MonteCarlo Then
        End If

        ' The clone is taken before UnitsBDT and before StockFact is set to 1 below, so that
        ' setting does not survive the final swap.
        BDT_Bak = CloneObj(BDT)


        ' If UnitsBDT fails, the model is restored from the clone and False is returned without
        ' evaluating anything.
        If UnitsBDT(False, False) Then
            BDT.BasicSI = False
        Else
            ErrBeep()
            BDT = CloneObj(BDT_Bak)
            Return False
        End If

        ' IndT and IndX hold n at position n for every T or X index touched and 0 elsewhere; their
        ' upper bounds are BDT.T.n and BDT.X.n.
        ReDim IndT(BDT.T.n)
        ReDim IndX(BDT.X.n)
        ErrMsg = ""

        Try
            BDT.StockFact = 1     'POZN.: PODOTYK NEODPOVIDA VELIKOSTI!!! VYPLIVA Z POSLEDNI CALC_INIT
            With BDT.UDE
                For i = 1 To .n
                    j = i
                    ' FindPostUDF fills Pmbx, PmbxID, PmbxIter and PmbxType with one element per
                    ' target of UDE j; when it returns False the UDE is skipped.
                    If Not FindPostUDF(j, Pmbx, PmbxID, PmbxIter, PmbxType) Then Continue For
                    UdeIden = BDT.UDE.ID(j)
                    UdeBody = BDT.UDE.Body(j)
                    UdeBody = OdstranBileZnaky(UdeBody)
                    '
                    ResE = PutValues(UdeBody, True, False, False, ErrPos)
                    '
                    If ErrPos = 0 Then
                        ' A numeric result goes on to the targets and a non-numeric one skips this
                        ' UDE; when ErrPos is non-zero this test is bypassed, and the target loop
                        ' below exits before its first write.
                        If IsAppDbl(ResE, Value) Then
                            ' hodnota je ok
                        Else
                            ' hodnota je stringove, nebo nelze vyhodnotit
                            Continue For
                        End If
                    End If
                    For k = 0 To UBound(Pmbx)
                        If ErrPos <> 0 Then Exit For
                        ' For targets whose type starts with ValTP.n, a result IsNonZero rejects
                        ' does not overwrite a non-zero output: Value takes the old output, or 1
                        ' if that is also rejected. Because Value is reassigned, later targets of
                        ' the same UDE get the substituted number, e.g. a result of 0 with an old
                        ' output of 2.5 sends 2.5 to every following target.
                        If Left(PmbxType(k), 1) = ValTP.n Then ' TYPE = TP
                            ValueOld = GetVarOutValue(Pmbx(k), PmbxIter(k), 0)
                            If IsNonZero(Value) Then
                                SetVarOutValue(Pmbx(k), PmbxIter(k), 0, Value)
                            Else
                                If IsNonZero(ValueOld) Then
                                    Value = ValueOld
                                Else
                                    Value = 1        'PM nelze zapocist
                                End If

                            End If
                        End If
                        ' Values go into the working BDT as input and output with zero absolute
                        ' error, and through the X variants into BDT_Bak, which is the copy that
                        ' survives.
                        SetVarInpValue(Pmbx(k), PmbxIter(k), 0, Value)
                        SetVarOutValue(Pmbx(k), PmbxIter(k), 0, Value)
                        SetVarAbsError(Pmbx(k), PmbxIter(k), 0, 0)
                        ' PRO POVRCH. FCE
                        SetVarOutValueX(Pmbx(k), PmbxIter(k), 0, Value, BDT_Bak)
                        SetVarInpValueX(Pmbx(k), PmbxIter(k), 0, Value, BDT_Bak)
                        SetVarAbsErrorX(Pmbx(k), PmbxIter(k), 0, 0, BDT_Bak)
                        '---------------
                        '   POZNACI SI TEPLOTU A KONCENTRACI, U NICHZ MENILA HODNOTU - PUV. LABEL 630
                        '---------------
                        FromIEE(UdeBody, "T", IEE)
                        ' Val gives 0 for an empty or non-numeric IEE, so nothing is marked; a
                        ' leading number such as "7abc" gives 7.
                        n = Val(IEE)
                        If n > 0 Then
                            IndT(n) = n
                            ' T entry n is copied from the working BDT as it stands; RecalcVAL
                            ' below is then applied to InV and OutV of each marked entry, while Tp
                            ' and AbsErr are kept as copied.
                            BDT_Bak.T.OutV(n) = BDT.T.OutV(n)
                            BDT_Bak.T.InV(n) = BDT.T.InV(n)
                            BDT_Bak.T.Tp(n) = BDT.T.Tp(n)
                            BDT_Bak.T.AbsErr(n) = BDT.T.AbsErr(n)
                        End If
                        FromIEE(UdeBody, "X", IEE)
                        n = Val(IEE)
                        If n > 0 Then
                            ' Same copy for X; an index n above BDT.X.n raises an exception, which
                            ' the Catch turns into a False result.
                            IndX(n) = n
                            BDT_Bak.X.OutV(n) = BDT.X.OutV(n)
                            BDT_Bak.X.InV(n) = BDT.X.InV(n)
                            BDT_Bak.X.Tp(n) = BDT.X.Tp(n)
                            BDT_Bak.X.AbsErr(n) = BDT.X.AbsErr(n)
                        End If
                        '---------------
                    Next
                Next
            End With

            ' Each marked T entry is recalculated once even if several UDEs named it, because IndT
            ' keeps one mark per index.
            For i = 1 To BDT.T.n
                n = IndT(i)
                If n > 0 Then
                    BDT_Bak.T.InV(n) = RecalcVAL(BDT_Bak.T.InV(n), uFactT, uRefT, True)
                    BDT_Bak.T.OutV(n) = RecalcVAL(BDT_Bak.T.OutV(n), uFactT, uRefT, True)
                End If
            Next
            For i = 1 To BDT.X.n
                n = IndX(i)
                If n > 0 Then
                    ' X entries use uFactX with a zero reference, where T entries use uRefT.
                    BDT_Bak.X.InV(n) = RecalcVAL(BDT_Bak.X.InV(n), uFactX, 0, True)
                    BDT_Bak.X.OutV(n) = RecalcVAL(BDT_Bak.X.OutV(n), uFactX, 0, True)
                End If
            Next
            ErrMsg = ""

        Catch ex As Exception
            ErrMsg = ex.Message
        End Try

        ' Runs even after an exception, so BDT always ends as the clone holding whatever was
        ' copied before the failure; True is returned only when no exception occurred.
        BDT = CloneObj(BDT_Bak)

        Return String.IsNullOrEmpty(ErrMsg)
    End Function

    ''' <summary>
    ''' Handles only UDEs with Used = 3 and writes their value to each BDT.A entry k whose PrepAux
    ''' link points to them; it does nothing when G_MonteCarlo is set, and the body goes to
    ''' PutValues without OdstranBileZnaky.
    ''' </summary>
    Function RunPostprocessOld() As Boolean
        '-------------------------------------------
        '   PROVEDE POSTPROCESSING PO VYPOCTU
        '-------------------------------------------
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim n As Integer
        Dim Prom As String
        Dim CalcOk As Boolean
        Dim ErrMsg As String
        Dim Value As Double
        Dim AbsErr As Double
        Dim IEE As String = ""
        Dim UdeIden As String
        Dim UdeBody As String
        Dim BDT_Bak As TypeBDT
        Dim Pos As Integer
        Dim ErrPos As Integer
        Dim EqStrE As String
        Dim ResE As String

        CalcOk = False
        ErrMsg = ""
        BDT_Bak = CloneObj(BDT)

        If UnitsBDT(False, False) Then
            BDT.BasicSI = False
        Else
            ErrBeep()
            BDT = CloneObj(BDT_Bak)
            Return False
        End If

        Try
            BDT.StockFact = 1     'POZN.: PODOTYK NEODPOVIDA VELIKOSTI!!! VYPLIVA Z POSLEDNI CALC_INIT

            With BDT.UDE
                For i = 1 To .n
                    If G_MonteCarlo Then Exit For
                    j = i
                    If BDT.UDE.Used(j) <> 3 Then Continue For
                    For k = 1 To BDT.A.n
                        ' One UDE can feed several entries; each matching k evaluates the body
                        ' again.
                        If BDT.PrepAux(k).UDE <> j Then Continue For
                        UdeIden = BDT.UDE.ID(j)
                        UdeBody = BDT.UDE.Body(j)
                        EqStrE = UdeBody
                        ResE = PutValues(EqStrE, True, False, False, ErrPos)
                        If ErrPos <> 0 Then Continue For
                        If IsAppDbl(ResE, Value) Then
                            ' hodnota je ok
                            If Left(BDT.A.Tp(k), 1) = ValTP.n Then ' TYPE = TP
                                If IsNonZero(Value) Then
                                    BDT.A.OutV(k) = Value
                                Else
                                    If IsNonZero(BDT.A.OutV(k)) Then
                                        Value = BDT.A.OutV(k)
                                    Else
                                        Value = 1        'PM nelze zapocist
                                    End If

                                End If
                            End If
                            BDT.A.InV(k) = Value
                            BDT.A.OutV(k) = Value
                            BDT.A.AbsErr(k) = 0
                            ' Written to BDT_Bak as well, because BDT_Bak replaces BDT in the
                            ' Finally block.
                            BDT_Bak.A.OutV(k) = Value
                            BDT_Bak.A.InV(k) = Value
                            BDT_Bak.A.AbsErr(k) = 0
                            '---------------
                            '   PUV. LABEL 630
                            '---------------
                            FromIEE(UdeBody, "T", IEE)
                            n = Val(IEE)
                            If n > 0 Then
                                ' Unlike RunPostprocess, T and X entries are copied without a
                                ' RecalcVAL step.
                                BDT_Bak.T.OutV(n) = BDT.T.OutV(n)
                                BDT_Bak.T.InV(n) = BDT.T.InV(n)
                                BDT_Bak.T.Tp(n) = BDT.T.Tp(n)
                                BDT_Bak.T.AbsErr(n) = BDT.T.AbsErr(n)
                            End If
                            FromIEE(UdeBody, "X", IEE)
                            n = Val(IEE)
                            If n > 0 Then
                                BDT_Bak.X.OutV(n) = BDT.X.OutV(n)
                                BDT_Bak.X.InV(n) = BDT.X.InV(n)
                                BDT_Bak.X.Tp(n) = BDT.X.Tp(n)
                                BDT_Bak.X.AbsErr(n) = BDT.X.AbsErr(n)
                            End If
                            '---------------
                        Else
                            ' hodnota je stringove, nebo nelze vyhodnotit
                        End If
                    Next
                Next
            End With

            ' CalcOk is set only when the loops finish, so any exception makes the function return
            ' False, while the Finally block still swaps in BDT_Bak.
            CalcOk = True

        Catch ex As Exception
            ErrMsg = ex.Message
        Finally
            BDT = CloneObj(BDT_Bak)     ' AKTUALIZACE HODNOT PREPOCTENYCH NA SI.
        End Try

        Return CalcOk

    End Function

End Module
End Namespace
