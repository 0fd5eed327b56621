' Screens the measured variables for gross errors after a reconciliation solve and lays the
' results out as text tables. AnalGErr drives the report: it opens the output file, walks each
' variable group through AnalGErr2 or its own loops, and keeps only measured variables that appear
' in SLV.iPX and that SuspectVar flags. It appends one Err2D row per hit through AnalGErr_Append,
' then sorts, formats and prints the table with a legend and notes. AnalClasMC2 to AnalClasMC4
' build a separate classification table of adjustability and three thresholds per variable from
' the solver arrays SLV.s and SLV.SV. Each appender increments the ByRef row counter before
' writing, so the counter holds the index of the last row written.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Namespace Torlafen.Net
Partial Module M62_Solver

    ''' <summary>
    ''' Adds one classification row in two forms: Arr2D gets padded display text, and Clas gets the
    ''' raw description part, indices, thresholds and unit.
    ''' </summary>
    Public Sub AnalClasAddRow(ByVal QTP As String, ByVal Idx As Integer,
                    ByVal Idx2 As Integer, ByVal ValAdj As Double,
                    ByVal ValThr() As Double,
                    ByRef Arr2D(,) As String, ByRef Clas(,) As String,
                    ByRef intRows As Integer)

        ' A missing adjustability adds no row and leaves intRows unchanged.
        If M54_Import.IsValMissing(ValAdj) Then Exit Sub
        intRows = intRows + 1
        Dim TxtVar As String = GetItemDesc(QTP, Idx, Idx2)
        If QTP = M02_Declar.VarTP.V Then
            ' Virtual variables have indices above BDT.A.n, and only their descriptions pass
            ' through ConvertReferences.
            If Idx > M02_Declar.BDT.A.n Then TxtVar = M66_Calc.ConvertReferences(TxtVar, False)
        End If
        Dim VarUnit As String = M54_Import.GetVarUnit(QTP, Idx)

        Arr2D(intRows, 0) = M82_Libra.FmtTxt(TxtVar, 23, True, "", 2)
        Arr2D(intRows, 1) = M82_Libra.FmtVal(ValAdj, 1, 6, "", 0)
        Arr2D(intRows, 2) = M82_Libra.FmtVar(ValThr(0), 9, 3, "", 0)
        Arr2D(intRows, 3) = M82_Libra.FmtVar(ValThr(1), 9, 3, "", 0)
        Arr2D(intRows, 4) = M82_Libra.FmtVar(ValThr(2), 9, 3, "", 0)
        Arr2D(intRows, 5) = "  " & VarUnit
        ' The test uses only ValThr(2), so all three threshold columns switch to exponent form
        ' together.
        If Math.Abs(ValThr(2)) >= 1.0E+09 Then
            Arr2D(intRows, 2) = M82_Libra.FmtTxt(M82_Libra.FmtExp(ValThr(0), 1, 3, 2), 12, False, "", 1)
            Arr2D(intRows, 3) = M82_Libra.FmtTxt(M82_Libra.FmtExp(ValThr(1), 1, 3, 2), 12, False, "", 1)
            Arr2D(intRows, 4) = M82_Libra.FmtTxt(M82_Libra.FmtExp(ValThr(2), 1, 3, 2), 12, False, "", 1)
        End If

        Dim Txt1a As String = ""
        Dim Txt1b As String = ""
        ' Clas keeps only the first part that LineSplitting returns, not the whole description.
        M82_Libra.LineSplitting(TxtVar, " ", Txt1a, Txt1b)
        Clas(intRows, 0) = Txt1a
        Clas(intRows, 1) = Idx.ToString
        Clas(intRows, 2) = Idx2.ToString
        ' Str always writes a period as the decimal separator, so these raw values read back the
        ' same under any locale.
        Clas(intRows, 3) = Trim(Str(ValThr(0)))
        Clas(intRows, 4) = Trim(Str(ValThr(1)))
        Clas(intRows, 5) = Trim(Str(ValThr(2)))
        Clas(intRows, 6) = VarUnit

    End Sub

    ''' <summary>
    ''' Adds a classification row for each variable of type Tp that is marked MC and found among the
    ''' first NX - nNOV entries of SLV.iPX.
    ''' </summary>
    Public Sub AnalClasMC2(ByVal ValTp2() As String, ByVal Tp As String,
            ByVal iVar() As Integer,
            ByRef Clas(,) As String, ByRef intRows As Integer,
            ByVal strPrint(,) As String)

        Dim i As Integer
        Dim j As Integer
        Dim VarCount As Integer
        Dim ValAdj As Double
        ' Starts empty because AnalClasMC3 ReDims it to three elements before it is filled.
        Dim ValThr(-1) As Double

        VarCount = M54_Import.GetVarCount(Tp)
        For j = 1 To VarCount
            If ValTp2(j) <> M02_Declar.ValTP.MC Then GoTo NextJ
            For i = 1 To SLV.NX - SLV.nNOV
                If SLV.iPX(i) <> iVar(j) Then GoTo NextI

                AnalClasMC3(Tp, j, 0, ValAdj, ValThr)
                AnalClasAddRow(Tp, j, 0, ValAdj, ValThr, strPrint, Clas, intRows)
                ' Stops at the first matching position, so each variable adds at most one row.
                Exit For
NextI:
            Next
NextJ:
        Next

    End Sub

    ''' <summary>
    ''' Computes the adjustability and three thresholds for one variable. Each threshold is a
    ''' critical factor that depends on the iteration count, times the dispersion ratio converted to
    ''' display units.
    ''' </summary>
    Public Sub AnalClasMC3(ByVal QTP As String, ByVal j As Integer,
                            ByVal k As Integer, ByRef ValAdj As Double,
                            ByRef ValThr() As Double)
        Dim i As Integer
        Dim FactUnit As Double
        Dim DispC As Double
        Dim VarRCrit() As Double
        Dim Epsa As Double

        ' These defaults are what the caller gets on every early exit: adjustability 1 and three
        ' zero thresholds.
        ValAdj = 1.0#
        ReDim ValThr(2)

        If SLV.IterX <= 0 Then Exit Sub
        ReDim VarRCrit(2)
        ' Each factor is a cubic in ln(IterX). For example, when ln(IterX) = 1, the first factor
        ' is 3.23176 + 0.456899 + 0.014449 + 0.014124 = 3.717232.
        VarRCrit(0) = 3.23176 + 0.456899 * Math.Log(SLV.IterX) +
            0.0144490 * Math.Log(SLV.IterX) ^ 2 +
            0.0141240 * Math.Log(SLV.IterX) ^ 3
        VarRCrit(1) = 3.59399 + 0.471951 * Math.Log(SLV.IterX) +
            0.0141970 * Math.Log(SLV.IterX) ^ 2 +
            0.0150740 * Math.Log(SLV.IterX) ^ 3
        VarRCrit(2) = 4.27375 + 0.495598 * Math.Log(SLV.IterX) +
            0.0135730 * Math.Log(SLV.IterX) ^ 2 +
            0.0167210 * Math.Log(SLV.IterX) ^ 3

        Epsa = SLV.EpsA

        Select Case QTP
            Case "S"
                ' The last argument of AnalClasMC4 receives DispRatio's result, so DispC holds a
                ' ratio here and not a raw dispersion.
                AnalClasMC4(SLV.s(SLV.iHmot(j)), SLV.SV(SLV.iHmot(j)), ValAdj, DispC)
            Case "C"
                AnalClasMC4(SLV.s(SLV.iKonc(j, k)), SLV.SV(SLV.iKonc(j, k)), ValAdj, DispC)
            Case "T"
                AnalClasMC4(SLV.s(SLV.iTep(j)), SLV.SV(SLV.iTep(j)), ValAdj, DispC)
            Case "P"
                AnalClasMC4(SLV.s(SLV.iTlak(j)), SLV.SV(SLV.iTlak(j)), ValAdj, DispC)
            Case "X"
                AnalClasMC4(SLV.s(SLV.iVlh(j)), SLV.SV(SLV.iVlh(j)), ValAdj, DispC)
            Case "EPS"
                AnalClasMC4(SLV.s(SLV.iEps(j)), SLV.SV(SLV.iEps(j)), ValAdj, DispC)
            Case "V"
                AnalClasMC4(SLV.s(SLV.iRuz(j)), SLV.SV(SLV.iRuz(j)), ValAdj, DispC)
            Case Else
                Exit Sub
        End Select
        FactUnit = GetVarFact(QTP, j, "", 0)
        ' A zero unit factor would make the division below fail, so the thresholds stay zero.
        ' ValAdj has already been set by AnalClasMC4.
        If IsEQZero(FactUnit) Then ErrBeep() : Exit Sub

        ' Stream values carry the extra BDT.StockFact scaling, which is divided out along with the
        ' unit factor.
        If QTP = "S" Then FactUnit = FactUnit * BDT.StockFact

        DispC = DispC / FactUnit
        For i = 0 To VarRCrit.GetUpperBound(0)
            ValThr(i) = VarRCrit(i) * DispC
        Next i

    End Sub

    ''' <summary>
    ''' Sets ValAdj to the adjustability, or to the sentinel 8.0E+29 when it is undefined, and sets
    ''' ValThr to the dispersion ratio.
    ''' </summary>
    Public Sub AnalClasMC4(ByVal dblDisp As Double, ByVal dblDispC As Double,
                            ByRef ValAdj As Double, ByRef ValThr As Double)
        Dim Result As Boolean

        Result = IsAdjustability(dblDisp, dblDispC, ValAdj)
        If Not Result Then ValAdj = 8.0E+29

        ValThr = DispRatio(dblDisp, dblDispC)

    End Sub

    ''' <summary>
    ''' Adjustability is 1 - sqrt((Disp - DispC) / Disp). It is defined only when DispC &lt;= Disp
    ''' and Disp &gt; 0. For example, Disp = 4 and DispC = 3 give 1 - sqrt(0.25) = 0.5. DispC = 0
    ''' gives 0, and DispC = Disp gives 1. On False, ValAdj is left untouched.
    ''' </summary>
    Public Function IsAdjustability(ByVal dblDisp As Double, ByVal dblDispC As Double,
                            ByRef ValAdj As Double) As Boolean

        Dim DeltaDisp As Double

        DeltaDisp = dblDisp - dblDispC
        If DeltaDisp >= 0.0# And IsGTZero(dblDisp) Then
            ValAdj = 1.0# - Math.Sqrt(DeltaDisp / dblDisp)
            IsAdjustability = True
        Else
            IsAdjustability = False
        End If

    End Function

    ''' <summary>
    ''' Returns the difference between the two values divided by the square root of the second
    ''' dispersion. A zero dispersion is replaced by SLV.EpsA so the division stays finite.
    ''' </summary>
    Public Function VarCritValue(ByVal dblVal As Double, ByVal dblValC As Double,
                               ByVal dblDispC As Double) As Double
        Dim Epsa As Double
        Dim dblDn As Double

        Epsa = SLV.EpsA

        If IsEQZero(dblDispC) Then dblDispC = Epsa
        dblDn = (dblVal - dblValC) / Math.Sqrt(dblDispC)
        VarCritValue = dblDn

    End Function

    ''' <summary>
    ''' Divides Disp by the square root of DispC and then by 1.959964. For example, Disp = 4 and
    ''' DispC = 4 give 4 / 2 / 1.959964, which is about 1.0205. A zero DispC is replaced by
    ''' SLV.EpsA.
    ''' </summary>
    Public Function DispRatio(ByVal dblDisp As Double, ByVal dblDispC As Double) As Double
        Dim Epsa As Double
        Dim Dn As Double
        Dim rkrit As Double

        Epsa = SLV.EpsA

        If IsEQZero(dblDispC) Then dblDispC = Epsa
        rkrit = 1.959964
        Dn = dblDisp / Math.Sqrt(dblDispC) / rkrit
        DispRatio = Dn

    End Function


    ''' <summary>
    ''' Writes the gross-error report to Soubor and leaves the rows in Err2D. It returns 1 when QMIN
    ''' does not exceed ChiKrit (checked only outside auto mode), 2 when nothing is flagged, the
    ''' negated error number on a runtime error, and otherwise the default 0.
    ''' </summary>
    Public Function AnalGErr(ByVal Soubor As String, ByRef Err2D(,) As String) As Integer

        Dim VarRuzA As Double
        Dim VarDenA As Double
        Dim FileNum As Integer
        Dim lr As Integer
        Dim k1 As Integer
        Dim k2 As Integer
        Dim k3 As Integer
        Dim MinQbyEta As Double
        Dim ValQ As Double
        Dim Str10 As String

        Dim sktotal As Integer
        Dim skstos() As Integer

        Dim LenMax() As Integer
        Dim MesAdj As String
        Dim MesCaption() As String
        Dim ValAdj As Double
        Dim Txt1 As String

        Dim Arr2D(,) As String

        CursorWait2Current()

        ReDim Err2D(0, 9)

        On Error GoTo ChybaAnalGErr
        FileNum = FreeFile()
        ' Auto mode appends to the existing file without a header. Otherwise the file is
        ' overwritten and starts with header, import time and title.
        If TSK.AutoMode Then
            FileOpen(FileNum, Soubor, OpenMode.Append)
        Else
            FileOpen(FileNum, Soubor, OpenMode.Output)
            SaveHeader2(FileNum, " ")
            SaveImpTime(FileNum, " ")
            PrintUnderlined(FileNum, " " & M11_DESC2.Msg(1036, -1), "=")
            PrintLine(FileNum, " ")
            ' Outside auto mode, when the objective does not exceed the critical value, no
            ' variables are screened and only the closing lines are written.
            If IsLEZero(SLV.QMIN - SLV.ChiKrit) Then
                AnalGErr_End(FileNum)
                CursorDefault2Current()
                AnalGErr = 1
                Exit Function
            End If
        End If

        ' Sizes Err2D for the possible rows, then resets lr to -1 so that it tracks the last
        ' filled row.
        lr = BDT.Strm.n * (1 + BDT.C.n) +
               BDT.Reac.n * BDT.RNode.n + BDT.T.n + BDT.P.n +
               BDT.X.n + BDT.Eps.n + BDT.A.n
        ReDim Err2D(lr, Err2D.GetUpperBound(1))
        lr = -1
        AnalGErr2(BDT.Strm.Tp, "S", SLV.iHmot, Err2D, lr)

        For k1 = 1 To BDT.Strm.n
            ' Components are screened only when SLV.BilSlo is 1 and the stream's components are
            ' balanced.
            If SLV.BilSlo <> 1 Then GoTo NewK1
            If Not AreCompsBalanced(k1) Then GoTo NewK1
            For k3 = 1 To BDT.C.n
                ' Only the first two characters of the type code are compared, so longer codes
                ' that start with the MC code also qualify.
                If Left(BDT.C.Tp(k1, k3), 2) <> ValTP.MC Then GoTo NewK3
                For k2 = 1 To SLV.NX - SLV.nNOV
                    If SLV.iKonc(k1, k3) <> SLV.iPX(k2) Then GoTo NewK2
                    If Not SuspectVar("C", k1, k3, VarRuzA, VarDenA, ValQ) Then GoTo NewK2
                    AnalGErr_Append("C", k1, k3, VarRuzA, VarDenA, ValQ, Err2D, lr)
                    Exit For
NewK2:
                Next
NewK3:
            Next k3
NewK1:
        Next k1

        AnalGErr2(BDT.T.Tp, "T", SLV.iTep, Err2D, lr)
        AnalGErr2(BDT.P.Tp, "P", SLV.iTlak, Err2D, lr)
        AnalGErr2(BDT.X.Tp, "X", SLV.iVlh, Err2D, lr)
        AnalGErr2(BDT.Eps.Tp, "EPS", SLV.iEps, Err2D, lr)
        AnalGErr2(BDT.A.Tp, "V", SLV.iRuz, Err2D, lr)

        ' Virtual variables follow the regular ones in BDT.A and are screened separately here.
        For k1 = BDT.A.n + 1 To BDT.A.n + BDT.nViA
            If Left(BDT.A.Tp(k1), 2) <> ValTP.MC Then GoTo RXJ2
            For k2 = 1 To SLV.NX - SLV.nNOV
                If SLV.iRuz(k1) <> SLV.iPX(k2) Then GoTo RXJ1
                If Not SuspectVar("V", k1, 0, VarRuzA, VarDenA, ValQ) Then GoTo RXJ1
                AnalGErr_Append("V", k1, 0, VarRuzA, VarDenA, ValQ, Err2D, lr)
                Exit For
RXJ1:
            Next
RXJ2:
        Next k1

        If lr < 0 Then
            PrintLine(FileNum, " " & M11_DESC2.Msg(543, -1))
            PrintLine(FileNum, " " & M11_DESC2.Msg(601, -1))
            AnalGErr_End(FileNum)
            CursorDefault2Current()
            AnalGErr = 2
            Exit Function
        End If

        ' Trims Err2D to the filled rows before sorting, so that empty rows do not enter the sort
        ' or the printout.
        RedimPreserveStr2(Err2D, lr, Err2D.GetUpperBound(1))
        SortAndOrderArray(0, Err2D, Err2D.GetUpperBound(1))
        If TSK.AutoMode And lr > 4 Then
            ' Auto mode keeps the five rows with the largest |ValAdj|, the last five of the sort,
            ' moved to indices 0 to 4.
            For k1 = 0 To 4
                For k2 = 0 To Err2D.GetUpperBound(1)
                    Err2D(k1, k2) = Err2D(lr - 4 + k1, k2)
                Next
            Next
            lr = 4
            RedimPreserveStr2(Err2D, lr, Err2D.GetUpperBound(1))
        End If

        PrintLine(FileNum, " " & PutSpaces(M11_DESC2.Msg(1156, -1)))
        PrintLine(FileNum, " ")

        MesCaption = {FmtTxt(M11_DESC2.Msg(121, -1), 5, True, "", 0) & M11_DESC2.Msg(184, -1),
                      M11_DESC2.Msg(2338, -1), M11_DESC2.Msg(1131, -1),
                      M11_DESC2.Msg(2339, -1), M11_DESC2.Msg(1133, -1),
                      M11_DESC2.Msg(1139, -1), M11_DESC2.Msg(1140, -1),
                      M11_DESC2.Msg(205, -1), M11_DESC2.Msg(124, -1)}

        ' MesCaption has nine entries, so column 9 (the sort key) is used for sorting but never
        ' printed.
        Dim MaxColumn As Integer = UBound(MesCaption)
        ReDim LenMax(MaxColumn)
        For k2 = 0 To MaxColumn
            ' Column widths start at the caption lengths and grow below to fit the widest
            ' formatted value.
            If LenMax(k2) < Len(MesCaption(k2)) Then LenMax(k2) = Len(MesCaption(k2))
        Next

        ' Text columns 0, 3, 7 and 8 are kept as they are. Column 2 gets one decimal and the other
        ' numeric columns get three. The formatted text replaces the stored value in Err2D.
        For k1 = 0 To lr
            For k2 = 0 To MaxColumn
                Select Case k2
                    Case 0, 3, 7, 8
                        MesAdj = Err2D(k1, k2)
                    Case 2
                        ValAdj = Val(Err2D(k1, k2))
                        MesAdj = Trim(FmtNum(ValAdj, 16, 1, "", 0))
                    Case Else
                        ValAdj = Val(Err2D(k1, k2))
                        MesAdj = Trim(FmtNum(ValAdj, 16, 3, "", 0))
                End Select
                Err2D(k1, k2) = MesAdj
                If LenMax(k2) < Len(Err2D(k1, k2)) Then LenMax(k2) = Len(Err2D(k1, k2))
            Next k2
        Next k1

        ReDim skstos(MaxColumn)
        Txt1 = Space(200)
        skstos(0) = 1
        Mid(Txt1, skstos(0) + 1) = MesCaption(0)
        For k2 = 1 To MaxColumn
            ' Each column starts two characters after the previous column's width. For example,
            ' with skstos(0) = 1 and LenMax(0) = 20, column 1 starts at 23.
            skstos(k2) = skstos(k2 - 1) + LenMax(k2 - 1) + 1 + 1
            Mid(Txt1, skstos(k2)) = MesCaption(k2)
            Select Case k2
                Case 0, 3, 7, 8
                    Mid(Txt1, skstos(k2)) = MesCaption(k2)
                Case Else
                    Mid(Txt1, skstos(k2)) = FmtTxt(MesCaption(k2), LenMax(k2), False, "", 0)
            End Select
        Next
        sktotal = skstos(MaxColumn) + LenMax(MaxColumn)
        Txt1 = Left(Txt1, sktotal)
        PrintLine(FileNum, " " & Txt1)
        PrintLine(FileNum, "  " & New String("-"c, sktotal - 1))

        ' Rows print in reverse of the sorted order, last row first.
        For k1 = lr To 0 Step -1
            Txt1 = Space(sktotal)
            For k2 = 0 To MaxColumn
                Select Case k2
                    Case 0, 3, 7, 8
                        Str10 = Err2D(k1, k2)
                    Case Else
                        Str10 = FmtTxt(Err2D(k1, k2), LenMax(k2), False, "", 0)
                End Select
                Mid(Txt1, skstos(k2)) = Str10
            Next
            PrintLine(FileNum, " " & Txt1)
        Next k1

        MinQbyEta = GetMinQ()
        PrintLine(FileNum, " ")
        PrintLine(FileNum, " " & M11_DESC2.Msg(555, -1) & " >= " & M05_Common.Round4(MinQbyEta))
        PrintLine(FileNum, " " & M11_DESC2.Msg(1532, -1) & " >= " & SLV.SRatio)

        PrintLine(FileNum, " ")
        PrintLine(FileNum, " " & M11_DESC2.Msg(1038, -1))
        PrintLine(FileNum, "  " & FmtTxt(M11_DESC2.Msg(2338, -1), 12, True, "", 0) & "= " & M11_DESC2.Msg(1039, -1))
        PrintLine(FileNum, "  " & Space(14) & M11_DESC2.Msg(1040, -1))
        PrintLine(FileNum, "  " & FmtTxt(M11_DESC2.Msg(1131, -1), 12, True, "", 0) & "= " & M11_DESC2.Msg(1167, -1))
        PrintLine(FileNum, "  " & FmtTxt(M11_DESC2.Msg(2339, -1), 12, True, "", 0) & "= " & M11_DESC2.Msg(2905, -1))
        PrintLine(FileNum, "  " & FmtTxt(M11_DESC2.Msg(1133, -1), 12, True, "", 0) & "= " & M11_DESC2.Msg(210, -1))
        PrintLine(FileNum, "  " & FmtTxt(M11_DESC2.Msg(1139, -1), 12, True, "", 0) & "= " & M11_DESC2.Msg(211, -1))
        PrintLine(FileNum, "  " & FmtTxt(M11_DESC2.Msg(1140, -1), 12, True, "", 0) & "= " & M11_DESC2.Msg(211, -1) & " minus " & M11_DESC2.Msg(210, -1))

        ReDim Arr2D(-1, -1)
        NotesOnTypes(Err2D, 0, Arr2D)

        PrintLine(FileNum, " ")
        For k1 = 0 To Arr2D.GetUpperBound(0)
            ' NotesOnTypes may leave unused rows, so printing stops at the first empty label.
            If Arr2D(k1, 0) = "" Then Exit For
            PrintLine(FileNum, "  " & Arr2D(k1, 0) & Arr2D(k1, 1))
        Next

        If TSK.AutoMode Then
            PrintLine(FileNum, " ")
            PrintLine(FileNum, " ")
            FileClose(FileNum)
        Else
            AnalGErr_End(FileNum)
        End If

        CursorDefault2Current()
        Exit Function

' On any runtime error, the handler records the error number as a negative result, writes a
' failure line and closes the file.
ChybaAnalGErr:
        AnalGErr = -Err().Number
        QuitProcess("AnalGErr")
        PrintLine(FileNum, " " & M11_DESC2.Msg(1163, -1))
        PrintLine(FileNum, " ")
        FileClose(FileNum)
        CursorDefault2Current()

    End Function

    ''' <summary>
    ''' Screens every MC-type variable of one group. A variable is appended at most once: after the
    ''' first position in SLV.iPX that matches it and that SuspectVar flags.
    ''' </summary>
    Public Sub AnalGErr2(ByVal ValTP2() As String, ByVal Tp As String, ByVal iVar() As Integer,
         ByRef Err2D(,) As String, ByRef intRows As Integer)

        Dim VarCount As Integer
        Dim i As Integer
        Dim k2 As Integer
        Dim VarRuzA As Double
        Dim VarDenA As Double
        Dim ValQ As Double

        VarCount = M54_Import.GetVarCount(Tp)
        For k2 = 1 To VarCount
            If Left(ValTP2(k2), 2) <> ValTP.MC Then GoTo NextK_2
            For i = 1 To SLV.NX - SLV.nNOV
                If iVar(k2) <> SLV.iPX(i) Then GoTo NextI
                If Not SuspectVar(Tp, k2, 0, VarRuzA, VarDenA, ValQ) Then GoTo NextI
                AnalGErr_Append(Tp, k2, 0, VarRuzA, VarDenA, ValQ, Err2D, intRows)
                Exit For
NextI:
            Next
NextK_2:
        Next

    End Sub

    ''' <summary>
    ''' Fills one Err2D row. The callers pass SuspectVar's outputs, so ValAdj and ValThrAbs come
    ''' from VarRuzA and VarDenA; ValThrRel is not stored.
    ''' </summary>
    Public Sub AnalGErr_Append(ByVal QTP As String, ByVal Idx As Integer, ByVal Idx2 As Integer,
        ByVal ValAdj As Double, ByVal ValThrAbs As Double,
        ByVal ValThrRel As Double,
        ByRef Err2D(,) As String,
        ByRef intRows As Integer)

        Dim InpVal As Double
        Dim OutVal As Double
        Dim BasUnit As String
        Dim Unit As String
        Dim Txt2 As String = ""
        Dim VarDif As Double
        Dim TxtVar As String = ""
        Dim VarSrcID As String = ""
        Dim VarTag As String = ""
        Dim VarUnit As String = ""
        Dim VarMinVal As String = ""
        Dim VarLastVal As String = ""
        Dim VarMasterTag As String = ""

        intRows = intRows + 1
        Call M54_Import.AnalImpRef(QTP, Idx, Idx2, VarSrcID, VarTag, VarUnit, VarMinVal, VarLastVal, VarMasterTag)

        InpVal = M54_Import.GetVarInpValue(QTP, Idx, Idx2)
        OutVal = M54_Import.GetVarOutValue(QTP, Idx, Idx2)
        ' For streams the type code is replaced by the stream's own symbol. Unless that symbol is
        ' VarTP.M, the values are divided by BDT.StockFact before unit conversion.
        If QTP = "S" Then
            QTP = GetStrmSymbol(Idx)
            If QTP <> VarTP.M Then
                InpVal = InpVal / BDT.StockFact : OutVal = OutVal / BDT.StockFact
            End If
        End If

        BasUnit = M38_Units.BaseUnit(QTP)
        Unit = M54_Import.GetVarUnit(QTP, Idx)

        InpVal = M38_Units.RecalcToTaskUnits(QTP, BasUnit, InpVal, 0)
        OutVal = M38_Units.RecalcToTaskUnits(QTP, BasUnit, OutVal, 0)

        TxtVar = GetItemDesc(QTP, Idx, Idx2)
        Dim SubRo As Integer
        Dim SubKr As Integer
        If QTP = VarTP.V Then
            If Idx > BDT.A.n Then
                Call AnalVirtAux(TxtVar, SubRo, SubKr)
                ' A virtual variable is shown under the description of the stream or component it
                ' refers to: SubKr = 0 selects the stream.
                If SubKr = 0 Then TxtVar = GetItemDesc("S", SubRo, 0) Else TxtVar = GetItemDesc("C", SubRo, SubKr)
            End If
        End If

        VarDif = OutVal - InpVal
        Err2D(intRows, 0) = "  " & RTrim(TxtVar)
        Err2D(intRows, 1) = M05_Common.Round4(ValAdj)
        Err2D(intRows, 2) = M05_Common.Round4(ValThrAbs)
        Err2D(intRows, 3) = VarTag
        Err2D(intRows, 4) = Trim(Str(InpVal))
        Err2D(intRows, 5) = Trim(Str(OutVal))
        Err2D(intRows, 6) = Trim(Str(VarDif))
        Err2D(intRows, 7) = Unit
        Err2D(intRows, 8) = M54_Import.GetVarDesc(QTP, Idx, Idx2)

        Txt2 = FmtNum(Math.Abs(ValAdj), 8, 3, "", 0)
        ' Zero-padding to 12 characters makes the text order of this key match the numeric order
        ' of |ValAdj|. For example, "3.500" becomes "00000003.500".
        Err2D(intRows, 9) = Right(New String("0"c, 12) & Trim(Txt2), 12)

    End Sub

    ''' <summary>
    ''' Writes the closing lines and closes the file, so FileNum must not be used after this call.
    ''' </summary>
    Public Sub AnalGErr_End(ByVal FileNum As Integer)

        PrintLine(FileNum, " ")
        PrintLine(FileNum, " ")
        PrintLine(FileNum, " " & M11_DESC2.Msg(1089, -1))
        PrintLine(FileNum, " ")
        FileClose(FileNum)

    End Sub


    ''' <summary>
    ''' Builds a display row like AnalGErr_Append, but with fixed-width formatted text: the relative
    ''' threshold gets no decimals and a percent sign, and column 4 holds the zero-padded |ValAdj|
    ''' sort key.
    ''' </summary>
    Public Sub AnalNormAdjust_Append(ByVal QTP As String, ByVal Idx As Integer, ByVal Idx2 As Integer,
        ByVal ValAdj As Double, ByVal ValThrAbs As Double,
        ByVal ValThrRel As Double,
        ByRef Array2D(,) As String, ByRef intRows As Integer)

        Dim TxtVar As String
        Dim VarAdj As String
        Dim VarThrAbs As String
        Dim VarThrRel As String

        intRows = intRows + 1

        TxtVar = GetItemDesc(QTP, Idx, Idx2)
        Dim SubRo As Integer
        Dim SubKr As Integer
        If QTP = VarTP.V Then
            If Idx > BDT.A.n Then
                Call AnalVirtAux(TxtVar, SubRo, SubKr)
                If SubKr = 0 Then TxtVar = GetItemDesc("S", SubRo, 0) Else TxtVar = GetItemDesc("C", SubRo, SubKr)
            End If
        End If
        VarAdj = FmtNum(ValAdj, 8, 3, "", 0)
        VarThrAbs = FmtNum(ValThrAbs, 11, 1, "", 0)
        VarThrRel = FmtNum(ValThrRel, 13, 0, "", 0)

        Array2D(intRows, 0) = M82_Libra.FmtTxt(TxtVar, 23, True, "", 2)
        Array2D(intRows, 1) = VarAdj
        Array2D(intRows, 2) = VarThrAbs
        Array2D(intRows, 3) = VarThrRel & " %"

        VarAdj = M82_Libra.FmtNum(System.Math.Abs(ValAdj), 8, 3, "", 0)
        Array2D(intRows, 4) = Right(New String("0"c, 12) & Trim(VarAdj), 12)

    End Sub


End Module
End Namespace
