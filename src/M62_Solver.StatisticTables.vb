' Supplies fixed lookup tables of statistical critical values indexed by an integer count, plus
' small checks used by an iterative solver. The table functions are pure: they read no shared
' state and return 0 for any count outside their range, except the chi-squared lookup, which
' extrapolates past 100, and the Student lookup, which uses its last value for any index beyond
' the listed ones. The solver checks read the global SLV, BDT, ELM and TSK objects but never
' change them. The caller must update SLV.IT, SLV.PrevIT and the residuals SLV.QEQ, SLV.QX and
' SLV.QY before calling IsModelSolved or TooMuchIter. TooMuchIter is the only member that writes
' output, to the result file, the log file and the message bar.
Option Strict Off
Option Explicit On

Namespace Torlafen.Net
Partial Module M62_Solver

    ''' <summary>
    ''' Looks up a tabulated value for IterX from 1 to 100 and extrapolates with GetChiSquared2
    ''' above 100; the values grow with IterX, for example 1 gives 3.84, 2 gives 5.99 and 100 gives
    ''' 124.3.
    ''' </summary>
    Function GetChiSquared(ByVal IterX As Integer) As Double
        Dim DiffX As Double, i As Integer

        ' No case covers IterX of zero or below, so DiffX keeps its default of 0 and the function
        ' returns 0 for those inputs.
        Select Case IterX
            Case Is = 1 : DiffX = 3.84
            Case Is = 2 : DiffX = 5.99
            Case Is = 3 : DiffX = 7.81
            Case Is = 4 : DiffX = 9.49
            Case Is = 5 : DiffX = 11.1
            Case Is = 6 : DiffX = 12.6
            Case Is = 7 : DiffX = 14.1
            Case Is = 8 : DiffX = 15.5
            Case Is = 9 : DiffX = 16.9
            Case Is = 10 : DiffX = 18.3
            Case Is = 11 : DiffX = 19.7
            Case Is = 12 : DiffX = 21.0
            Case Is = 13 : DiffX = 22.4
            Case Is = 14 : DiffX = 23.7
            Case Is = 15 : DiffX = 25.0
            Case Is = 16 : DiffX = 26.3
            Case Is = 17 : DiffX = 27.6
            Case Is = 18 : DiffX = 28.9
            Case Is = 19 : DiffX = 30.1
            Case Is = 20 : DiffX = 31.4
            Case Is = 21 : DiffX = 32.7
            Case Is = 22 : DiffX = 33.9
            Case Is = 23 : DiffX = 35.2
            Case Is = 24 : DiffX = 36.4
            Case Is = 25 : DiffX = 37.7
            Case Is = 26 : DiffX = 38.9
            Case Is = 27 : DiffX = 40.1
            Case Is = 28 : DiffX = 41.3
            Case Is = 29 : DiffX = 42.6
            Case Is = 30 : DiffX = 43.8
            Case Is = 31 : DiffX = 45.0
            Case Is = 32 : DiffX = 46.2
            Case Is = 33 : DiffX = 47.4
            Case Is = 34 : DiffX = 48.6
            Case Is = 35 : DiffX = 49.8
            Case Is = 36 : DiffX = 51.0
            Case Is = 37 : DiffX = 52.2
            Case Is = 38 : DiffX = 53.4
            Case Is = 39 : DiffX = 54.6
            Case Is = 40 : DiffX = 55.8
            Case Is = 41 : DiffX = 56.9
            Case Is = 42 : DiffX = 58.1
            Case Is = 43 : DiffX = 59.3
            Case Is = 44 : DiffX = 60.5
            Case Is = 45 : DiffX = 61.7
            Case Is = 46 : DiffX = 62.8
            Case Is = 47 : DiffX = 64.0
            Case Is = 48 : DiffX = 65.2
            Case Is = 49 : DiffX = 66.3
            Case Is = 50 : DiffX = 67.5
            Case Is = 51 : DiffX = 68.7
            Case Is = 52 : DiffX = 69.8
            Case Is = 53 : DiffX = 71.0
            Case Is = 54 : DiffX = 72.2
            Case Is = 55 : DiffX = 73.3
            Case Is = 56 : DiffX = 74.5
            Case Is = 57 : DiffX = 75.6
            Case Is = 58 : DiffX = 76.8
            Case Is = 59 : DiffX = 77.9
            Case Is = 60 : DiffX = 79.1
            Case Is = 61 : DiffX = 80.2
            Case Is = 62 : DiffX = 81.4
            Case Is = 63 : DiffX = 82.5
            Case Is = 64 : DiffX = 83.7
            Case Is = 65 : DiffX = 84.8
            Case Is = 66 : DiffX = 86.0
            Case Is = 67 : DiffX = 87.1
            Case Is = 68 : DiffX = 88.3
            Case Is = 69 : DiffX = 89.4
            Case Is = 70 : DiffX = 90.5
            Case Is = 71 : DiffX = 91.7
            Case Is = 72 : DiffX = 92.8
            Case Is = 73 : DiffX = 93.9
            Case Is = 74 : DiffX = 95.1
            Case Is = 75 : DiffX = 96.2
            Case Is = 76 : DiffX = 97.4
            Case Is = 77 : DiffX = 98.5
            Case Is = 78 : DiffX = 99.6
            Case Is = 79 : DiffX = 100.7
            Case Is = 80 : DiffX = 101.9
            Case Is = 81 : DiffX = 103.0
            Case Is = 82 : DiffX = 104.1
            Case Is = 83 : DiffX = 105.3
            Case Is = 84 : DiffX = 106.4
            Case Is = 85 : DiffX = 107.5
            Case Is = 86 : DiffX = 108.6
            Case Is = 87 : DiffX = 109.8
            Case Is = 88 : DiffX = 110.9
            Case Is = 89 : DiffX = 112.0
            Case Is = 90 : DiffX = 113.1
            Case Is = 91 : DiffX = 114.3
            Case Is = 92 : DiffX = 115.4
            Case Is = 93 : DiffX = 116.5
            Case Is = 94 : DiffX = 117.6
            Case Is = 95 : DiffX = 118.8
            Case Is = 96 : DiffX = 119.9
            Case Is = 97 : DiffX = 121.0
            Case Is = 98 : DiffX = 122.1
            Case Is = 99 : DiffX = 123.2
            Case Is = 100 : DiffX = 124.3
            ' Shifts the quadratic so it meets the table at 100: GetChiSquared2(100) is 124.6443,
            ' so the offset is 124.3 - 124.6443 = -0.3443. For 101 this gives 125.7499 - 0.3443 =
            ' 125.4056. The recursive call for 100 hits a table case, so it does not recurse
            ' again.
            Case Is > 100 : DiffX = GetChiSquared2(IterX)
                DiffX = DiffX + GetChiSquared(100) - GetChiSquared2(100)
        End Select

        Return DiffX
    End Function

    ''' <summary>
    ''' A quadratic in IterX with a negative square term, so it rises only up to IterX of about 890
    ''' (1.2463 / 0.0014) and falls beyond that; GetChiSquared adds the offset described above.
    ''' </summary>
    Function GetChiSquared2(ByVal IterX As Integer) As Double
        'for solver confidence intervals, valid for iter >= 5
        Return 7.0143 + (1.2463 - 0.0007 * IterX) * IterX
    End Function

    ''' <summary>
    ''' Returns the tabulated value for 3 to 25 points; any other PointNum matches no case and
    ''' returns the Double default of 0, so callers must keep the count within 3 to 25.
    ''' </summary>
    Function GetGrubbs_01(ByVal PointNum As Integer) As Double
        'tabela A.5, 1% merilna negotovost

        Select Case PointNum
            Case 3 : GetGrubbs_01 = 1.414
            Case 4 : GetGrubbs_01 = 1.723
            Case 5 : GetGrubbs_01 = 1.955
            Case 6 : GetGrubbs_01 = 2.13
            Case 7 : GetGrubbs_01 = 2.265
            Case 8 : GetGrubbs_01 = 2.374
            Case 9 : GetGrubbs_01 = 2.464
            Case 10 : GetGrubbs_01 = 2.54
            Case 11 : GetGrubbs_01 = 2.606
            Case 12 : GetGrubbs_01 = 2.663
            Case 13 : GetGrubbs_01 = 2.714
            Case 14 : GetGrubbs_01 = 2.759
            Case 15 : GetGrubbs_01 = 2.8
            Case 16 : GetGrubbs_01 = 2.837
            Case 17 : GetGrubbs_01 = 2.871
            Case 18 : GetGrubbs_01 = 2.903
            Case 19 : GetGrubbs_01 = 2.932
            Case 20 : GetGrubbs_01 = 2.959
            Case 21 : GetGrubbs_01 = 2.984
            Case 22 : GetGrubbs_01 = 3.008
            Case 23 : GetGrubbs_01 = 3.03
            Case 24 : GetGrubbs_01 = 3.051
            Case 25 : GetGrubbs_01 = 3.071
        End Select
    End Function

    ''' <summary>
    ''' Same layout and range as GetGrubbs_01, with the 5% table; each entry is no larger than the
    ''' 1% entry for the same PointNum (1.412 against 1.414 at 3 points).
    ''' </summary>
    Function GetGrubbs_05(ByVal PointNum As Integer) As Double
        'tabela A.6, 5% merilna negotovost

        Select Case PointNum
            Case 3 : GetGrubbs_05 = 1.412
            Case 4 : GetGrubbs_05 = 1.689
            Case 5 : GetGrubbs_05 = 1.869
            Case 6 : GetGrubbs_05 = 1.996
            Case 7 : GetGrubbs_05 = 2.093
            Case 8 : GetGrubbs_05 = 2.172
            Case 9 : GetGrubbs_05 = 2.237
            Case 10 : GetGrubbs_05 = 2.294
            Case 11 : GetGrubbs_05 = 2.343
            Case 12 : GetGrubbs_05 = 2.387
            Case 13 : GetGrubbs_05 = 2.426
            Case 14 : GetGrubbs_05 = 2.461
            Case 15 : GetGrubbs_05 = 2.493
            Case 16 : GetGrubbs_05 = 2.523
            Case 17 : GetGrubbs_05 = 2.551
            Case 18 : GetGrubbs_05 = 2.577
            Case 19 : GetGrubbs_05 = 2.6
            Case 20 : GetGrubbs_05 = 2.623
            Case 21 : GetGrubbs_05 = 2.644
            Case 22 : GetGrubbs_05 = 2.664
            Case 23 : GetGrubbs_05 = 2.683
            Case 24 : GetGrubbs_05 = 2.701
            Case 25 : GetGrubbs_05 = 2.717
        End Select
    End Function

    ''' <summary>
    ''' Covers only 3 to 20 points, a narrower range than the Grubbs tables; any other count returns
    ''' 0. The values fall as PointNum grows.
    ''' </summary>
    Function GetDeanDixon_01(ByVal PointNum As Integer) As Double
        'tabela A.9, 1% merilna negotovost

        Select Case PointNum
            Case 3 : GetDeanDixon_01 = 0.9881
            Case 4 : GetDeanDixon_01 = 0.8886
            Case 5 : GetDeanDixon_01 = 0.7819
            Case 6 : GetDeanDixon_01 = 0.6987
            Case 7 : GetDeanDixon_01 = 0.6371
            Case 8 : GetDeanDixon_01 = 0.5914
            Case 9 : GetDeanDixon_01 = 0.5554
            Case 10 : GetDeanDixon_01 = 0.526
            Case 11 : GetDeanDixon_01 = 0.5028
            Case 12 : GetDeanDixon_01 = 0.4831
            Case 13 : GetDeanDixon_01 = 0.4664
            Case 14 : GetDeanDixon_01 = 0.4517
            Case 15 : GetDeanDixon_01 = 0.4385
            Case 16 : GetDeanDixon_01 = 0.4268
            Case 17 : GetDeanDixon_01 = 0.4166
            Case 18 : GetDeanDixon_01 = 0.4081
            Case 19 : GetDeanDixon_01 = 0.4002
            Case 20 : GetDeanDixon_01 = 0.3922
        End Select
    End Function

    Function GetDeanDixon_05(ByVal PointNum As Integer) As Double
        'tabela A.10, 5% merilna negotovost

        Select Case PointNum
            Case 3 : GetDeanDixon_05 = 0.9411
            Case 4 : GetDeanDixon_05 = 0.7651
            Case 5 : GetDeanDixon_05 = 0.6423
            Case 6 : GetDeanDixon_05 = 0.5624
            Case 7 : GetDeanDixon_05 = 0.5077
            Case 8 : GetDeanDixon_05 = 0.4673
            Case 9 : GetDeanDixon_05 = 0.4363
            Case 10 : GetDeanDixon_05 = 0.4122
            Case 11 : GetDeanDixon_05 = 0.3922
            Case 12 : GetDeanDixon_05 = 0.3755
            Case 13 : GetDeanDixon_05 = 0.3615
            Case 14 : GetDeanDixon_05 = 0.3496
            Case 15 : GetDeanDixon_05 = 0.3389
            Case 16 : GetDeanDixon_05 = 0.3293
            Case 17 : GetDeanDixon_05 = 0.3208
            Case 18 : GetDeanDixon_05 = 0.3135
            Case 19 : GetDeanDixon_05 = 0.3068
            Case 20 : GetDeanDixon_05 = 0.3005
        End Select
    End Function

    ''' <summary>
    ''' Entries for 3 to 7 points equal those of GetDeanDixon_01. From 8 points on the values differ
    ''' and are not monotonic: they jump up at 8, 11 and 14 points and fall between those jumps.
    ''' Counts outside 3 to 20 return 0.
    ''' </summary>
    Function GetDeanDixon_01_r(ByVal PointNum As Integer) As Double
        'tabela A.11, 1% merilna negotovost

        Select Case PointNum
            Case 3 : GetDeanDixon_01_r = 0.9881
            Case 4 : GetDeanDixon_01_r = 0.8886
            Case 5 : GetDeanDixon_01_r = 0.7819
            Case 6 : GetDeanDixon_01_r = 0.6987
            Case 7 : GetDeanDixon_01_r = 0.6371
            Case 8 : GetDeanDixon_01_r = 0.682
            Case 9 : GetDeanDixon_01_r = 0.634
            Case 10 : GetDeanDixon_01_r = 0.597
            Case 11 : GetDeanDixon_01_r = 0.674
            Case 12 : GetDeanDixon_01_r = 0.643
            Case 13 : GetDeanDixon_01_r = 0.617
            Case 14 : GetDeanDixon_01_r = 0.64
            Case 15 : GetDeanDixon_01_r = 0.617
            Case 16 : GetDeanDixon_01_r = 0.598
            Case 17 : GetDeanDixon_01_r = 0.58
            Case 18 : GetDeanDixon_01_r = 0.564
            Case 19 : GetDeanDixon_01_r = 0.551
            Case 20 : GetDeanDixon_01_r = 0.538
        End Select
    End Function

    ''' <summary>
    ''' Mirrors GetDeanDixon_05 for 3 to 7 points and shows the same jumps at 8, 11 and 14 as
    ''' GetDeanDixon_01_r; counts outside 3 to 20 return 0.
    ''' </summary>
    Function GetDeanDixon_05_r(ByVal PointNum As Integer) As Double
        'tabela A.12, 5% merilna negotovost

        Select Case PointNum
            Case 3 : GetDeanDixon_05_r = 0.9411
            Case 4 : GetDeanDixon_05_r = 0.7651
            Case 5 : GetDeanDixon_05_r = 0.6423
            Case 6 : GetDeanDixon_05_r = 0.5624
            Case 7 : GetDeanDixon_05_r = 0.5077
            Case 8 : GetDeanDixon_05_r = 0.554
            Case 9 : GetDeanDixon_05_r = 0.512
            Case 10 : GetDeanDixon_05_r = 0.477
            Case 11 : GetDeanDixon_05_r = 0.575
            Case 12 : GetDeanDixon_05_r = 0.546
            Case 13 : GetDeanDixon_05_r = 0.522
            Case 14 : GetDeanDixon_05_r = 0.546
            Case 15 : GetDeanDixon_05_r = 0.524
            Case 16 : GetDeanDixon_05_r = 0.505
            Case 17 : GetDeanDixon_05_r = 0.489
            Case 18 : GetDeanDixon_05_r = 0.475
            Case 19 : GetDeanDixon_05_r = 0.462
            Case 20 : GetDeanDixon_05_r = 0.45
        End Select
    End Function

    Function GetStudent95_0(ByVal PointNum As Integer) As Double
        'tabela A.8

        Select Case PointNum - 2
            ' The case index is PointNum minus 2, so 3 points reads case 1 (6.3137) and 31 points
            ' reads case 29.
            Case 1 : GetStudent95_0 = 6.31374859949573
            Case 2 : GetStudent95_0 = 2.91998730972409
            Case 3 : GetStudent95_0 = 2.35336301557254
            Case 4 : GetStudent95_0 = 2.13184648600873
            Case 5 : GetStudent95_0 = 2.01504917640705
            Case 6 : GetStudent95_0 = 1.94318090507295
            Case 7 : GetStudent95_0 = 1.8945775082102
            Case 8 : GetStudent95_0 = 1.85954831977142
            Case 9 : GetStudent95_0 = 1.83311385626439
            Case 10 : GetStudent95_0 = 1.81246150532388
            Case 11 : GetStudent95_0 = 1.79588369064732
            Case 12 : GetStudent95_0 = 1.78228674485581
            Case 13 : GetStudent95_0 = 1.77093170350417
            Case 14 : GetStudent95_0 = 1.76130924955941
            Case 15 : GetStudent95_0 = 1.75305103766731
            Case 16 : GetStudent95_0 = 1.74588421941734
            Case 17 : GetStudent95_0 = 1.73960643223836
            Case 18 : GetStudent95_0 = 1.73406306203105
            Case 19 : GetStudent95_0 = 1.72913132701069
            Case 20 : GetStudent95_0 = 1.72471800397034
            Case 21 : GetStudent95_0 = 1.72074351212359
            Case 22 : GetStudent95_0 = 1.71714418684132
            Case 23 : GetStudent95_0 = 1.71387000591494
            Case 24 : GetStudent95_0 = 1.71088231581962
            Case 25 : GetStudent95_0 = 1.70814018929377
            Case 26 : GetStudent95_0 = 1.70561634149635
            Case 27 : GetStudent95_0 = 1.70328803505981
            Case 28 : GetStudent95_0 = 1.70113025887986
            Case 29 : GetStudent95_0 = 1.6991270967992
            ' Above index 29 one value stands for a whole range. For example, 45 points gives
            ' index 43, which falls in 40 To 59 and returns 1.68385.
            Case 30 To 39 : GetStudent95_0 = 1.69726035892381
            Case 40 To 59 : GetStudent95_0 = 1.68385213328293
            Case 60 To 119 : GetStudent95_0 = 1.67064854394994
            ' Case Else catches both large indexes (120 and up) and PointNum of 2 or less (index 0
            ' or negative), so small counts get the smallest value, 1.65765, not 0.
            Case Else : GetStudent95_0 = 1.65764959092485
        End Select
    End Function

    ''' <summary>
    ''' Treats the model as solved only when all three residual magnitudes are within their limits;
    ''' a residual exactly equal to its limit still counts as solved.
    ''' </summary>
    Function IsModelSolved(ByVal MaxQEQ As Double, ByVal MaxQX As Double, ByVal MaxQY As Double) As Boolean

        If Math.Abs(SLV.QEQ) > MaxQEQ Then Return False
        If Math.Abs(SLV.QX) > MaxQX Then Return False
        If Math.Abs(SLV.QY) > MaxQY Then Return False

        Return True
    End Function

    ''' <summary>
    ''' Decides whether the iterations since SLV.PrevIT have reached the limit and reports it;
    ''' returns True only when the limit is reached and blnSolved is False.
    ''' </summary>
    Function TooMuchIter(ByVal intSSDDO As Integer, ByVal blnSolved As Boolean) As Boolean

        Dim strTX As String, IterLimit1 As Integer, IterLimit2 As Integer, ElemPos As Integer

        ' ElemPos is never assigned, so the limit is always requested for position 0. Subtracting
        ' 1 makes the later comparisons fire when the count reaches the limit: with a limit of 50,
        ' IterLimit1 is 49 and 50 iterations trigger.
        IterLimit1 = M64_Solver2.GetIterLimit(ElemPos) - 1

        ' One result row per call is written only outside DLL mode and when saving is enabled. The
        ' row holds the iteration number and the formatted QEQ, QX, QY and QMIN values in
        ' fixed-width columns.
        If Not TSK.DLLMode And Not G_NoSaving Then
            strTX = FmtNum(SLV.IT, 5, 0)
            strTX += FmtTxt(FmtExp(SLV.QEQ, 1, 4, 2), 13)
            strTX += FmtTxt(FmtExp(SLV.QX, 1, 4, 2), 11)
            strTX += FmtTxt(FmtExp(SLV.QY, 1, 4, 2), 13)
            strTX += FmtTxt(FmtExp(SLV.QMIN, 1, 4, 2), 13)
            ' A positive intSSDDO only tags the row with SQP; it has no other effect on the check.
            If intSSDDO > 0 Then strTX += "  SQP"
            AppendToFile(RF.Res, strTX)

            ' The over-limit note in the result file is written only when the limit is exceeded
            ' and blnSolved is False.
            IterLimit2 = SLV.IT - SLV.PrevIT
            If IterLimit2 > IterLimit1 Then
                If Not blnSolved Then AppendToFile(RF.Res, "", " " & Msg(1134, -1) & " !!!")
            End If
        End If

        ' The same limit test is repeated outside the saving guard, so the message bar and the log
        ' react even when no result row was written.
        If SLV.IT - SLV.PrevIT > IterLimit1 Then
            If Not blnSolved And Not TSK.DLLMode Then MessBar(G_CurForm, Msg(1134, -1) & " !!!", 4)

            If Not TSK.DLLMode Then
                If TSK.AutoMode Then
                    ' In auto mode the log entry is written whatever blnSolved is. SLV.PrevIT of 0
                    ' means counting started at the first iteration; any other value produces the
                    ' SQP-labelled message.
                    If SLV.PrevIT = 0 Then
                        AppendToFile(RF.LOG, GetBalInterval2(BDT.BalTime2) & ": " & Msg(1134, -1) & " !!!", "")
                    Else
                        AppendToFile(RF.LOG, GetBalInterval2(BDT.BalTime2) & ": SQP: " & Msg(1134, -1) & " !!!", "")
                    End If
                End If
            End If
        End If

        Return (SLV.IT - SLV.PrevIT > IterLimit1 And Not blnSolved)
    End Function

    ''' <summary>
    ''' Returns True as soon as one eligible stream on the node has component CompPos either not of
    ''' the fixed type or with a nonzero output value. It returns False for a node with no streams,
    ''' or when every eligible stream is fixed at zero.
    ''' </summary>
    Function IsNonZeroConc(ByVal NodePos As Integer, ByVal CompPos As Integer) As Boolean

        Dim ix As Integer, i As Integer, strTp As String, CompVal As Double

        For ix = 1 To BDT.Node.nInS(NodePos)
            ' The sign of the stored stream index is dropped, so streams are handled alike
            ' whatever their sign in InS.
            i = Math.Abs(BDT.Node.InS(NodePos, ix))
            ' Only streams with EnS of 0 are examined. Type and value are read through BDT.MS(i),
            ' the stream the data is taken from, not from i itself.
            If BDT.EnS(i) = 0 Then
                strTp = Left$(BDT.C.Tp(BDT.MS(i), CompPos), 1)
                CompVal = BDT.C.OutV(BDT.MS(i), CompPos)
                If strTp <> ValTP.f Or IsNonZero(CompVal) Then Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Applies only to a stream with EnS of 0 that is its own entry in BDT.MS. A stream mapped to
    ''' another one returns False even when its components are unfixed.
    ''' </summary>
    Function IsNonFixedConc(ByVal StrmPos As Integer) As Boolean
        'will return true if there is at least one unfixed concentration

        Dim ix As Integer, strTp As String, nC As Integer

        If BDT.EnS(StrmPos) = 0 Then
            If BDT.MS(StrmPos) = StrmPos Then
                nC = BDT.C.n
                For ix = 1 To nC
                    strTp = Left$(BDT.C.Tp(StrmPos, ix), 1)
                    If strTp <> ValTP.f Then Return True
                Next
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Uses the same stream guards as IsNonFixedConc but reads the types from the auxiliary array.
    ''' It expects BDT.C.n consecutive entries starting at AuxPos, one per component.
    ''' </summary>
    Function IsNonFixedConc2(ByVal StrmPos As Integer, ByVal AuxPos As Integer) As Boolean
        'will return true if there is at least one unfixed concentration

        Dim nC As Integer, ix As Integer, strTp As String

        If BDT.EnS(StrmPos) = 0 Then
            If BDT.MS(StrmPos) = StrmPos Then
                nC = BDT.C.n
                For ix = 1 To nC
                    ' Component ix maps to auxiliary slot AuxPos + ix - 1. For example, with
                    ' AuxPos 10 and three components it checks slots 10, 11 and 12.
                    strTp = Left$(BDT.A.Tp(AuxPos + ix - 1), 1)
                    If strTp <> ValTP.f Then Return True
                Next
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' True when component CompPos has no unfixed element link, including the case of no linked
    ''' elements at all. The position arrays are filled but thrown away.
    ''' </summary>
    Function CompWithFixedElem(ByVal CompPos As Integer) As Boolean

        Dim Count As Integer, intAuxPos() As Integer, intElemPos() As Integer, intEcPos() As Integer

        Return Not IsNonFixedElem(CompPos, Count, intAuxPos, intElemPos, intEcPos)
    End Function

    ''' <summary>
    ''' Scans every element and collects each one that links to CompPos with an unfixed auxiliary
    ''' type. The three ByRef arrays are parallel and zero-based, with one entry per match.
    ''' </summary>
    Function IsNonFixedElem(ByVal CompPos As Integer, ByRef Count As Integer, ByRef intAuxPos() As Integer, ByRef intElemPos() As Integer, ByRef intEcPos() As Integer) As Boolean
        'this function will tell if comp has free chem Eq, connected to at least one unfixed element

        Dim strID As String, ix As Integer, isNonFixedEl As Boolean, LastIdx As Integer
        Dim EiPos As Integer, AuxPos As Integer, strTp As String

        ' The outputs are reset first, so with no match the caller gets Count 0 and all three
        ' arrays set to Nothing, not empty arrays.
        Count = 0
        intAuxPos = Nothing
        intElemPos = Nothing
        intEcPos = Nothing

        isNonFixedEl = False
        LastIdx = -1
        For ix = 1 To ELM.n
            strID = ELM.ID(ix)
            ' AuxPos of 0 or less means the element has no auxiliary entry for this component, and
            ' the element is skipped. EiPos holds whatever value it has after this call, and that
            ' value is stored with the match.
            AuxPos = GetAuxElemPos(ix, CompPos, EiPos)
            If AuxPos > 0 Then
                strTp = Left$(BDT.A.Tp(AuxPos), 1)
                If strTp <> ValTP.f Then        'not fixed
                    isNonFixedEl = True
                    LastIdx = LastIdx + 1
                    ' The first match creates one-slot arrays and later matches grow all three
                    ' arrays together by one slot. For example, if elements 2 and 5 match, Count
                    ' is 2 and intElemPos is {2, 5}.
                    If LastIdx = 0 Then
                        ReDim intAuxPos(0)
                        ReDim intElemPos(0)
                        ReDim intEcPos(0)
                    Else
                        ReDim Preserve intAuxPos(LastIdx)
                        ReDim Preserve intElemPos(LastIdx)
                        ReDim Preserve intEcPos(LastIdx)
                    End If
                    intAuxPos(LastIdx) = AuxPos
                    intElemPos(LastIdx) = ix
                    intEcPos(LastIdx) = EiPos
                End If
            End If
        Next
        Count = LastIdx + 1
        Return isNonFixedEl
    End Function

    ''' <summary>
    ''' Returns SLV.QEQ plus the square of SLV.GC(iEQ) without storing it, so the caller can judge
    ''' one equation's added contribution before accepting it.
    ''' </summary>
    Function GetQEQ(ByVal iEQ As Integer) As Double

        On Error GoTo errHandler

        GetQEQ = SLV.QEQ + SLV.GC(iEQ) * SLV.GC(iEQ)

errHandler:
        ' The normal path also runs into this label, but Err.Number is then 0 and the sum stays as
        ' computed. Error 6 (Overflow) replaces the result with 1.0E+308. Any other error leaves
        ' the Double default of 0.
        If Err.Number = 6 Then
            GetQEQ = 1.0E+308
        End If
    End Function

End Module
End Namespace
