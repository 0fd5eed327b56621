' Screens groups of measured values for outliers and builds or splits the bracketed variable
' references those groups are keyed by. DeanDixTest applies gap-to-range ratio tests to a sorted
' array. TestedTagAverage repeatedly Grubbs-tests a tag set and drops the flagged extreme.
' ReconciledTagAverage instead drops whichever end value SolveFakeTask scores better. Both record
' each dropped tag in SuspTag, with the count in row 0, and log it through OutlierMessage. The
' remaining routines parse "[type<index:sub>]" references or assemble new ones for the UDE and
' enthalpy/entropy calls.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Namespace Torlafen.Net
Partial Module M66_Calc

    '------------------------------------ CASO n. 1 -------------------------------------
    '=========================================================================
    Public Function DeanDixTest(ByVal nVals As Integer, ByVal PartDbl() As Double, Optional ByRef blnDeanDix1 As Boolean = False, Optional ByRef blnDeanDixN As Boolean = False) As Boolean
        '=========================================================================
        Dim Span As Double
        Dim DeanDix1 As Double
        Dim DeanDixN As Double
        Dim DeanDixUtil As Double

        ' Elements 1 and nVals are treated as the lowest and highest values, so PartDbl is
        ' expected 1-based and sorted ascending.
        Span = PartDbl(nVals) - PartDbl(1)
        ' A zero range means all values are equal. False returns before either ByRef flag is
        ' assigned, so the caller's flags keep their previous values.
        If IsEQZero(Span) Then
            DeanDixTest = False
            Exit Function
        End If

        ' With fewer than three values, True returns and the flags are left untouched.
        If nVals < 3 Then
            DeanDixTest = True
            Exit Function
        End If
        '
        DeanDix1 = (PartDbl(2) - PartDbl(1)) / Span
        ' Example: values 1,2,3,4,10 give Span 9, a low ratio of 1/9 = 0.111 and a high ratio of
        ' (10-4)/9 = 0.667; only the high end can exceed a threshold between them.
        DeanDixN = (PartDbl(nVals) - PartDbl(nVals - 1)) / Span

        ' This first pass is provisional and is redone below against GetDeanDixon_05_r. For nVals
        ' above 20, Case Else changes nothing, so these flags and this result are what is
        ' returned.
        DeanDixUtil = GetDeanDixon_05(nVals)
        blnDeanDix1 = DeanDix1 > DeanDixUtil
        blnDeanDixN = DeanDixN > DeanDixUtil
        DeanDixTest = (blnDeanDix1 Or blnDeanDixN)

        '-----------------------------------------------
        Dim Span1 As Double, SpanN As Double
        '--------------------------------------------------------------------
        DeanDixUtil = GetDeanDixon_05_r(nVals)
        '
        Select Case nVals
            Case Is < 3
                'REM insufficient number of measures
            Case 3 To 7
                ' For 3 to 7 values the ratios are the same as in the first pass; only the
                ' threshold differs.
                Span = PartDbl(nVals) - PartDbl(1)
                If IsEQZero(Span) Then
                    DeanDixTest = False
                    Exit Function
                End If
                DeanDix1 = (PartDbl(2) - PartDbl(1)) / Span
                DeanDixN = (PartDbl(nVals) - PartDbl(nVals - 1)) / Span
                blnDeanDix1 = DeanDix1 > DeanDixUtil
                blnDeanDixN = DeanDixN > DeanDixUtil
            Case 8 To 10
                ' For 8 to 10 values each denominator leaves out the opposite extreme. When a
                ' denominator is zero, the flag from the first pass stands.
                Span1 = PartDbl(nVals - 1) - PartDbl(1)
                If IsNonZero(Span1) Then
                    DeanDix1 = (PartDbl(2) - PartDbl(1)) / Span1
                    blnDeanDix1 = DeanDix1 > DeanDixUtil
                End If

                SpanN = PartDbl(nVals) - PartDbl(2)
                If IsNonZero(SpanN) Then
                    DeanDixN = (PartDbl(nVals) - PartDbl(nVals - 1)) / SpanN
                    blnDeanDixN = DeanDixN > DeanDixUtil
                End If
            Case 11 To 13
                Span1 = PartDbl(nVals - 1) - PartDbl(1)
                If IsNonZero(Span1) Then
                    ' From 11 values the low gap spans two positions (third minus first), and the
                    ' high gap likewise (last minus third-from-last).
                    DeanDix1 = (PartDbl(3) - PartDbl(1)) / Span1
                    blnDeanDix1 = DeanDix1 > DeanDixUtil
                End If

                SpanN = PartDbl(nVals) - PartDbl(2)
                If IsNonZero(SpanN) Then
                    DeanDixN = (PartDbl(nVals) - PartDbl(nVals - 2)) / SpanN
                    blnDeanDixN = DeanDixN > DeanDixUtil
                End If
            Case 14 To 20
                ' For 14 to 20 values the ranges are trimmed by two at the opposite end as well.
                Span1 = PartDbl(nVals - 2) - PartDbl(1)
                If IsNonZero(Span1) Then
                    DeanDix1 = (PartDbl(3) - PartDbl(1)) / Span1
                    blnDeanDix1 = DeanDix1 > DeanDixUtil
                End If

                SpanN = PartDbl(nVals) - PartDbl(3)
                If IsNonZero(SpanN) Then
                    DeanDixN = (PartDbl(nVals) - PartDbl(nVals - 2)) / SpanN
                    blnDeanDixN = DeanDixN > DeanDixUtil
                End If
            Case Else
                Call ErrBeep()
        End Select
        ' The test is true if either end is flagged.
        DeanDixTest = (blnDeanDix1 Or blnDeanDixN)
    End Function

    '============================================================================
    Public Sub DemountVars(ByVal Part() As String, ByRef VarTyp() As String, ByRef VarIdx() As Integer, ByRef VarIdxC() As Integer)
        '============================================================================
        Dim str As String
        Dim varType As String
        Dim pTmp As String
        Dim nIdx As Integer
        Dim lRec As Integer
        Dim nPos As Integer
        Dim nVals As Integer

        ' Part is read from index 1, so slot 0 of every output array stays unused.
        nVals = UBound(Part)
        ' Entries without a type part are left as "" and 0 in the freshly sized outputs.
        Erase VarIdxC
        ReDim VarIdx(nVals)
        ReDim VarIdxC(nVals)
        ReDim VarTyp(nVals)

        For lRec = 1 To nVals
            str = Part(lRec)
            varType = GetSubstring(str, "[", "<", 0, 0)
            If varType <> "" Then
                VarTyp(lRec) = varType
                '---
                pTmp = GetSubstring(Part(lRec), "<", ">", 0, 0)
                ' Example: an entry whose type part is "P" and whose index part is "7:2" gives
                ' VarTyp "P", VarIdx 7 and VarIdxC 2. Without a colon, VarIdxC stays 0.
                nPos = VB.InStr(pTmp, ":")
                If nPos = 0 Then
                    nIdx = Val(pTmp)
                Else
                    nIdx = Val(VB.Left(pTmp, nPos - 1))
                    'motivo: RIF6x M10000
                    Dim warmIdx As Integer = Val(VB.Mid(pTmp, nPos + 1))
                    VarIdxC(lRec) = warmIdx
                End If
                VarIdx(lRec) = nIdx
            End If
        Next

    End Sub

    '==============================================================================
    Public Function TestedTagAverage(ByVal VarTP As String, ByVal TagID() As String, ByVal TagVal() As String, Optional ByRef SuspTag(,) As String = Nothing) As Double
        '==============================================================================
        ReDim SuspTag(0, 1)
        ' SuspTag row 0 column 0 holds the suspect count as text; rows 1..count hold each
        ' suspect's ID and value.
        SuspTag(0, 0) = 0.ToString
        Dim h As Integer, i As Integer, j As Integer, k As Integer
        Dim CurrTag() As String, CurrVal() As Double, dVal As Double = 8 * 10 ^ 29
        Dim Avg As Double

        k = UBound(TagID)
        If k = 1 Then
            ' With a single tag no test is possible; its parsed value is returned, or 8*10^29 if
            ' it does not parse.
            If IsAppDbl(TagVal(1), dVal) Then Return dVal Else Return 8 * 10 ^ 29
        End If

        Dim sOutID As String
        Dim sOutVal As String
        ReDim CurrTag(k)
        ReDim CurrVal(k)
        For h = 1 To k
            CurrTag(h) = TagID(h)
            CurrVal(h) = 8 * 10 ^ 29
            ' Unparsable values keep 8*10^29 and stay in the vector, so they take part in the
            ' statistics.
            If IsAppDbl(TagVal(h), dVal) Then CurrVal(h) = dVal
        Next

        ReDim SuspTag(k, 1)
        i = 0
        dVal = 8 * 10 ^ 29
        Dim Median As Double, ValMax As Double, ValMin As Double, Std As Double
        Dim CurrTest As Boolean
        Dim blnGrubb1 As Boolean, blnGrubbN As Boolean
        '
        Do
            Call VectorCharacteristics(CurrTag, CurrVal, Avg, ValMin, ValMax, Median, Std)
            ' These returns skip RedimPreserveStr2, so SuspTag keeps k+1 rows; callers should size
            ' it by the count in SuspTag(0,0).
            If IsEQZero(Std) Then Return Median
            ' At least seven values are required before a Grubbs test is attempted.
            If k < 7 Then Return Median
            CurrTest = GrubbsTest(k, Avg, ValMin, ValMax, Std, blnGrubb1, blnGrubbN)

            If CurrTest Then
                sOutID = ""
                sOutVal = ""
                j = 0
                ' Removing element 1 for a low outlier and element k for a high one relies on the
                ' values being in ascending order. When both ends are flagged, the low one is
                ' removed first.
                If blnGrubbN Then j = k
                If blnGrubb1 Then j = 1
                If j > 0 Then
                    sOutID = CurrTag(j)
                    sOutVal = Trim(Str(CurrVal(j)))
                    Call OutlierMessage(G_UdeID, "", sOutID, sOutVal, Msg(2330, -1))
                    i = i + 1
                    SuspTag(0, 0) = CInt(Val(SuspTag(0, 0)) + 1).ToString
                    SuspTag(i, 0) = sOutID
                    SuspTag(i, 1) = sOutVal
                    ' Tags and values are deleted at the same index so the two arrays stay
                    ' aligned.
                    Call DelItemsVect(CurrTag, j, 1)
                    Call DelItemsVect(CurrVal, j, 1)
                    k = k - 1
                End If
            Else
                Exit Do
            End If
        Loop
        '
        If IsValMissing(dVal) Then dVal = Median
        Call RedimPreserveStr2(SuspTag, i, 1)
        Return dVal
    End Function

    '==============================================================================
    Public Function ReconciledTagAverage(ByVal VarTP As String, ByVal TagID() As String, ByVal TagVal() As String, ByVal TagMErr() As String, ByRef Status As Double, Optional ByRef SuspTag(,) As String = Nothing) As Double
        '==============================================================================
        '--------------------------------------------------------------------
        '   REM a b partire dall'originale VereinISA
        '--------------------------------------------------------------------
        ReDim SuspTag(0, 1)
        ' Status stays 0 on every early return; it becomes -1 only once reconciliation starts.
        SuspTag(0, 0) = 0.ToString
        Dim h As Integer, i As Integer, k As Integer, Med As Integer = 0
        Dim CurrTag() As String, CurrVal(), CurrMAU() As Double, Status2a As Double
        Dim dVal As Double = 8 * 10 ^ 29
        Dim Status1 As Double, RecVal2a As Double, RecVal1 As Double, sOutTag As String
        Dim sOutVal As String
        Dim Mean As Double, ValMin As Double, ValMax As Double, VecMedian As Double, Stdev As Double
        Dim Median As Double
        Status = 0
        k = UBound(TagID)
        If k = 1 Then
            If IsAppDbl(TagVal(1), dVal) Then
            End If
            ' Returns whatever dVal holds after the parse attempt; the empty If discards its
            ' outcome.
            Return dVal
        End If
        '
        ReDim CurrTag(k)
        ReDim CurrVal(k)
        ReDim CurrMAU(k)
        For h = 1 To k
            CurrTag(h) = TagID(h)
            CurrVal(h) = 8 * 10 ^ 29
            If IsAppDbl(TagVal(h), dVal) Then
                CurrVal(h) = dVal
                ' Measurement errors are fetched only for values that parse; the others keep 0.
                CurrMAU(h) = GetErrVal(ValTP.M, TagMErr(h))
            End If
        Next
        '
        Call VectorCharacteristics(CurrTag, CurrVal, Mean, ValMin, ValMax, VecMedian, Stdev)
        ' With no spread, or fewer than four values, the plain median is returned without
        ' reconciliation.
        If IsEQZero(Stdev) Or (k < 4) Then
            Return VecMedian
        End If
        Status = -1 'setting fake status
        '
        If VectorsOrdered(CurrTag, CurrVal, 1) Then
            For h = 1 To k
                i = GetVectorIdx(1, CurrTag(h), TagID)
                CurrMAU(h) = GetErrVal(ValTP.M, TagMErr(i))
            Next
        End If

        ReDim SuspTag(k, 1)
        SuspTag(0, 0) = 0.ToString
        i = 0

        Do While k >= 3

            Med = 0
            dVal = 8 * 10 ^ 29
            sOutTag = ""
            If i = 0 Then
                ' Only before the first removal is the full set evaluated (second argument 0); a
                ' Status of 1 or less there means no end value is dropped.
                Call SolveFakeTask(VarTP, 0, CurrTag, CurrVal, CurrMAU, Status, Median)
                If Status <= 1 Or k < 3 Then
                    dVal = Median
                    Exit Do
                End If
            End If
            '
            Call SolveFakeTask(VarTP, 1, CurrTag, CurrVal, CurrMAU, Status1, RecVal1)
            ' The same task is solved with 1 and with k as the second argument; the first result
            ' leads to dropping element 1, the second to dropping element k.
            Call SolveFakeTask(VarTP, k, CurrTag, CurrVal, CurrMAU, Status2a, RecVal2a)
            '
            If Status1 > 1 AndAlso Status2a > 1 Then
                If Status1 <= Status2a Then
                    Status = Status1
                    Median = RecVal1
                    Med = 1
                Else
                    Status = Status2a
                    Median = RecVal2a
                    Med = k
                End If

            ElseIf Status1 > 1 Then
                Status = Status2a
                Median = RecVal2a
                Med = k
            ElseIf Status2a > 1 Then
                Status = Status1
                Median = RecVal1
                Med = 1
            Else
                If Status1 <= Status2a Then
                    Status = Status1
                    Median = RecVal1
                    Med = 1
                Else
                    Status = Status2a
                    Median = RecVal2a
                    Med = k
                End If
            End If
            '
            If Med > 0 Then
                ' Every branch above sets Med to 1 or k, so each pass removes exactly one end
                ' value and logs it as suspect.
                sOutTag = CurrTag(Med)
                sOutVal = Trim(Str(CurrVal(Med)))
                Call OutlierMessage(G_UdeID, "", sOutTag, sOutVal, Msg(2330, -1))
                i = i + 1
                SuspTag(0, 0) = (Val(SuspTag(0, 0)) + 1).ToString
                SuspTag(i, 0) = sOutTag
                SuspTag(i, 1) = sOutVal
                Call DelItemsVect(CurrTag, Med, 1)
                Call DelItemsVect(CurrVal, Med, 1)
                Call DelItemsVect(CurrMAU, Med, 1)
                k = k - 1
            End If
            '
            If Status <= 1 Or k < 3 Then
                dVal = Median
                Exit Do
            End If
        Loop
        '
        Call RedimPreserveStr2(SuspTag, i, 1)
        Return dVal
    End Function

    '=========================================================================
    Public Function GetVarForUDE(ByVal VarTP As String, ByVal ValID As String) As String
        '=========================================================================
        Dim s As String
        s = VarTP
        ' MF and HF both map to the S reference type. Example: "MF" with ID " 12 " gives
        ' "[S<12>]".
        If s = "MF" Then s = "S"
        If s = "HF" Then s = "S"
        GetVarForUDE = "[" + s + "<" + Trim(ValID) + ">]"
    End Function

    '=====================================================================================
    Public Sub OutlierMessage(ByVal UdeID As String, ByVal SrcID As String, ByVal OutID As String, ByVal OutVal As String, ByVal InfoMess As String)
        '=====================================================================================
        If OutID = "" Then Exit Sub
        If UdeID = "" Then Exit Sub

        Dim s As String, strOut As String
        Dim sMsg1 As String, sMsg2 As String, sMsg3 As String, sMsg4 As String
        '
        sMsg1 = "Pre UDE [" + UdeID + "]; "
        sMsg2 = ""
        If SrcID <> "" Then sMsg2 = Msg(1157, -1) + " " + SrcID + "; "
        sMsg3 = ""
        If OutID <> "" Then
            sMsg3 = Msg(1001, -1) + " " + OutID
            ' When OutID is itself a bracketed reference, it is converted for display and labelled
            ' with message 184 instead of 1001.
            If GetSubstring(OutID, "[", "<", 0, 0) <> "" Then
                strOut = ConvertReferences(OutID, False)
                sMsg3 = Msg(184, -1) + " " + strOut
            End If
            sMsg3 = sMsg3 + "; "
        End If
        sMsg4 = InfoMess
        If OutVal <> "" Then sMsg4 = sMsg4 + " (" + OutVal + ")"

        s = sMsg1 + sMsg2 + sMsg3 + sMsg4
        ' Each message becomes one line of the RF.LOG file, prefixed with "...".
        AppendToFile(RF.LOG, "... " + s)

    End Sub 'OutlierMessage

    '==============================================================================
    Public Sub DemountEnthPart(ByVal EnthArgs As String, ByRef strF As String, ByRef strT As String, ByRef strP As String, ByRef strX As String)
        '==============================================================================
        Dim Part() As String

        Call LineDemount(EnthArgs, Part, ":", "")
        ' Padding Part to index 4 lets input with fewer than three colons yield empty T, P and X
        ' instead of an index error.
        ReDim Preserve Part(4)
        '
        strT = Part(2)
        strP = Part(3)
        strX = Part(4)
        '
        EnthArgs = ConvertReferences("[F<" + EnthArgs + ">]", True)
        Part(1) = GetSubstring(EnthArgs, "F<", ":", 0, 0)
        ' Val yields 0 for text without a leading number, and the sign is dropped before indexing
        ' IHF2.ID.
        strF = IHF2.ID(Math.Abs(CInt(Val(Part(1)))))
    End Sub 'DemountEnthPart

    '=====================================================================================
    Public Function GetEntroUDE(ByVal Func As Integer, ByVal strArgT As String, ByVal strArgP As String, ByVal strArgX As String) As String
        '=====================================================================================
        Dim str As String

        str = ""
        ' The sign of Func is ignored. Codes 1 and 2 pair X with P or T; codes 3 to 5 pair T with
        ' P.
        Select Case Math.Abs(Func)
            Case 1
                strArgT = ""
                str = "[WE1<" + strArgP + ":" + strArgX + ">]"
            Case 2
                strArgP = ""
                str = "[WE2<" + strArgT + ":" + strArgX + ">]"
            Case 3
                strArgX = ""
                str = "[WE3<" + strArgT + ":" + strArgP + ">]"
            Case 4
                strArgX = ""
                str = "[WE4<" + strArgT + ":" + strArgP + ">]"
            Case 5
                strArgX = ""
                str = "[WE5<" + strArgT + ":" + strArgP + ">]"
        End Select
        ' Example: Func -2 with T "300" and X "0.5" gives "[WE2<300:0.5>]". Any code outside 1 to
        ' 5 returns "".
        GetEntroUDE = str
    End Function

End Module
End Namespace
