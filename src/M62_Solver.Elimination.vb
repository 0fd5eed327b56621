Namespace Torlafen.Net
Partial Module M62_Solver

    ''' <summary>
    ''' Applies solver results to the variables of TypV whose solver positions are given in PoziceV.
    ''' Free variables take Y, measured ones take GV, and each type is reset to record whether it
    ''' was corrected. Pocet = 0 means all TypV.n variables.
    ''' </summary>
    Public Sub AdjoinV2(ByRef TypV As TypeV, ByRef PoziceV() As Integer, Optional Pocet As Integer = 0)
        'assignes the variables into gradient vector GV. Before, the GV elements should be multiplied by factor 1/DV (dividing variables),
        'by which, however, they should be finally corrected in the closing part of the main procedures Solv(0,1,2,3)
        Dim i As Integer, j As Integer, IndicAdjoin As Integer       'indicator of adjoined components
        Dim TypMain As String 'main type
        If Pocet = 0 Then Pocet = TypV.n
        For i = 1 To Pocet
            ' Only the first character of the type code is compared.
            TypMain = Left(TypV.Tp(i), 1)
            If TypMain = ValTP.n Then
                IndicAdjoin = 0
                For j = 1 To SLV.HMY
                    If PoziceV(i) = SLV.iPY(SLV.iSP(j)) Then
                        ' A match beyond nSP still corrects OutV, but the type ends as NN after
                        ' the loop.
                        If j <= SLV.nSP Then IndicAdjoin = 1
                        ' A correction that would make OutV negative is replaced by halving OutV,
                        ' so a nonnegative value stays nonnegative.
                        If TypV.OutV(i) + SLV.Y(PoziceV(i)) < 0 Then
                            TypV.OutV(i) = TypV.OutV(i) / 2
                        Else
                            TypV.OutV(i) = TypV.OutV(i) + SLV.Y(PoziceV(i))
                        End If
                        TypV.Tp(i) = ValTP.No
                        Exit For
                    End If
                Next j
                If IndicAdjoin = 0 Then TypV.Tp(i) = ValTP.NN       'the component did not change => NN instead of setting No
            ElseIf TypMain = ValTP.M Then
                IndicAdjoin = 0
                For j = 1 To SLV.NX - SLV.nNOV
                    If PoziceV(i) = SLV.iPX(j) Then
                        TypV.Tp(i) = ValTP.MC
                        IndicAdjoin = 1
                        If TypV.OutV(i) + SLV.GV(j) < 0 Then
                            TypV.OutV(i) = TypV.OutV(i) / 2
                        Else
                            TypV.OutV(i) = TypV.OutV(i) + SLV.GV(j)
                        End If
                        ' QMIN sums squared changes scaled by 1.96/MErr. For example, InV 100,
                        ' OutV 102 and MErr 3.92 add (2/3.92*1.96)^2 = 1. A zero MErr gives an
                        ' infinite or NaN term rather than an error.
                        SLV.QMIN = SLV.QMIN + ((TypV.OutV(i) - TypV.InV(i)) / TypV.MErr(i) * 1.96) ^ 2     'add the square of change of the component of X to Measured Errors
                        Exit For
                    End If
                Next j
                ' A measured variable outside the first NX-nNOV columns is marked MN and its
                ' output reset to its input.
                If IndicAdjoin = 0 Then
                    TypV.Tp(i) = ValTP.MN
                    TypV.OutV(i) = TypV.InV(i)
                End If
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Computes Y for each pivot row from the reduced system and the X vector GV as -(GX*GV) - GC,
    ''' using only the first NX-nNOV X columns. Returns 0 when nSP is zero or negative, otherwise 0
    ''' or the negated error number.
    ''' </summary>
    Public Function Coapt() As Integer
        On Error GoTo ErrorHandler
        Dim iSP As Integer, iPY As Integer, iX As Integer
        Dim OldTime As DateTime
        OldTime = Now
        If SLV.nSP <= 0 Then Coapt = 0 : Exit Function   'no specification

        SLV.QY = 0
        For iSP = 1 To SLV.HMY   'for all specifications
            iPY = SLV.iPY(SLV.iSP(iSP))
            SLV.Y(iPY) = 0     'initializing
            For iX = 1 To SLV.NX - SLV.nNOV
                If SLV.IX(SLV.iSP(iSP), iX) <> 0 Then
                    SLV.Y(iPY) = SLV.Y(iPY) - SLV.GX(SLV.IX(SLV.iSP(iSP), iX)) * SLV.GV(iX)   'solution value
                End If
            Next iX
            SLV.Y(iPY) = SLV.Y(iPY) - SLV.GC(SLV.iSP(iSP))
            SLV.QY = AddSquare(SLV.QY, SLV.Y(iPY))       'YTY-vektoru
        Next iSP
        ' The value accumulated over HMY rows is divided by nSP, not by HMY.
        SLV.QY = Math.Sqrt(SLV.QY) / SLV.nSP

        ' Ypuv copies all NY entries, including ones not recomputed above.
        For iPY = 1 To SLV.NY
            SLV.Ypuv(iPY) = SLV.Y(iPY)
        Next iPY
        Coapt = 0
        Exit Function
ErrorHandler:
        QuitProcess("Coapt")
        Coapt = -Err.Number
    End Function

    ''' <summary>
    ''' Gauss-Jordan elimination with full pivoting on a sparse system. IY and IX hold, per equation
    ''' and column, an index into the value arrays GY and GX, with 0 meaning an absent element.
    ''' Column order is tracked in iPY and iPX, equation order in jPY. Returns 0, or the negated
    ''' error number after QuitProcess.
    ''' </summary>
    Public Function Elim() As Integer
        On Error GoTo ErrorHandler
        Dim x, jmen, x_jmen, x_kmen As Integer
        Dim iX, ipy, jpy, iter, ik, jk As Integer
        Dim pomY As Double, pomX As Double, poudi As Double
        Dim haly, yY, yXi As Double
        Dim OldTime As DateTime
        OldTime = Now

        iter = 0
        SLV.IterX = 0       'indicator of no X-variables in the solution basis
        SLV.HMY = 0         'initializing reduction of Y
        ' x_jmen and x_kmen count freed slots of GX and GY stacked in iGX and iGY. Fill-in reuses
        ' the top of the stack before extending KGX or KGY.
        x_jmen = 0          'nonzero elements in X         (1)
        x_kmen = 0          '             in Y
        For iX = 1 To SLV.NX  'initializing
            SLV.iPX(iX) = iX
        Next iX
        For ipy = 1 To SLV.NY
            SLV.iPY(ipy) = ipy
        Next ipy
        ReDim SLV.jPY(SLV.NEQ)
        For jpy = 1 To SLV.NEQ
            SLV.jPY(jpy) = jpy
        Next jpy
        '------------------------------FAZE 1.=Y
        'procedura PrubSYS ---------------------------------------------------
        iter = 1
        ' Phase 1 picks the largest absolute GY in the remaining block, and a pivot must exceed
        ' EpsA. When none does, iter is stepped back, so it ends equal to the number of Y pivots,
        ' later stored as HMY.
        Do
            pomY = SLV.EpsA
            For ik = iter To SLV.NEQ
                If ik > UBound(SLV.IY) Then Exit For        'possible variable Y beyond the bounds of the integer variables SYS
                For jk = iter To SLV.NY
                    If SLV.IY(ik, jk) Then
                        If IsGTZero(Math.Abs(SLV.GY(SLV.IY(ik, jk))) - pomY) Then
                            ipy = ik
                            jpy = jk
                            pomY = Math.Abs(SLV.GY(SLV.IY(ik, jk)))
                        End If
                    End If
                Next jk
            Next ik

            'procedura ZamenaR(si,sj,siter) ---------------------------------
            If IsEQZero(pomY - SLV.EpsA) Then
                iter = iter - 1
                Exit Do
            End If
            ' Rows swap only from column iter on, because Y columns before iter are already
            ' eliminated from every row except their own pivot row.
            If iter <> ipy Then         'vymena radku
                For jk = iter To SLV.NY
                    Swap(SLV.IY(iter, jk), SLV.IY(ipy, jk))
                Next jk
                For jk = 1 To SLV.NX
                    Swap(SLV.IX(iter, jk), SLV.IX(ipy, jk))
                Next jk
                Swap(SLV.GC(iter), SLV.GC(ipy))
                Swap(SLV.jPY(iter), SLV.jPY(ipy))
            End If
            If iter <> jpy Then         'vymena sloupce
                For ik = 1 To SLV.NEQ
                    If ik <= UBound(SLV.IY) Then Swap(SLV.IY(ik, iter), SLV.IY(ik, jpy)) 'posible variable Y has come out of the bounds of integer variables SYS
                Next ik
                Swap(SLV.iPY(iter), SLV.iPY(jpy))
            End If
            'konec z ------------------------------------------

            'procedura UpravaR(si,siter,hmx,asy,asx) -----------------------------------
            haly = SLV.GY(SLV.IY(iter, iter))
            For jk = iter To SLV.NY
                If SLV.IY(iter, jk) <> 0 Then SLV.GY(SLV.IY(iter, jk)) = SLV.GY(SLV.IY(iter, jk)) / haly
            Next jk
            For jk = 1 To SLV.NX
                If SLV.IX(iter, jk) <> 0 Then SLV.GX(SLV.IX(iter, jk)) = SLV.GX(SLV.IX(iter, jk)) / haly
            Next jk
            SLV.GC(iter) = SLV.GC(iter) / haly
            '------------------KONEC V (B1)----------------------

            For ik = 1 To SLV.NEQ
                ' Elimination runs over every other row, above as well as below, so each pivot
                ' column keeps a single 1 in its pivot row.
                If ik <= UBound(SLV.IY) Then 'possible variable Y beyond the bounds of integer variables of SYS
                    If ik <> iter And SLV.IY(ik, iter) <> 0 Then

                        'procedura SnizOR(ik,k) ===========================================================
                        yY = SLV.GY(SLV.IY(ik, iter))
                        ' Because the pivot row was normalised, row ik's entry in column iter
                        ' becomes exactly yY - yY*1 = 0, and with a positive EpsA it is released
                        ' by the absolute-zero test.
                        For jk = iter To SLV.NY
                            If SLV.IY(iter, jk) <> 0 Then
                                If SLV.IY(ik, jk) = 0 Then
                                    If x_kmen > 0 Then
                                        SLV.IY(ik, jk) = SLV.iGY(x_kmen)
                                        x_kmen = x_kmen - 1
                                    Else
                                        SLV.KGY = SLV.KGY + 1
                                        SLV.IY(ik, jk) = SLV.KGY
                                    End If
                                    SLV.GY(SLV.IY(ik, jk)) = (-yY) * SLV.GY(SLV.IY(iter, jk))
                                    poudi = Math.Abs(SLV.GY(SLV.IY(ik, jk))) - SLV.EpsA    'absolute zero
                                    If IsLTZero(poudi) Then
                                        x_kmen = x_kmen + 1 : SLV.iGY(x_kmen) = SLV.IY(ik, jk) : SLV.IY(ik, jk) = 0
                                    End If
                                Else
                                    pomX = SLV.GY(SLV.IY(ik, jk))
                                    SLV.GY(SLV.IY(ik, jk)) = SLV.GY(SLV.IY(ik, jk)) - yY * SLV.GY(SLV.IY(iter, jk))
                                    ' An updated element counts as zero when it fell below EpsR
                                    ' times its previous size or below EpsA. For example, with
                                    ' EpsR = 1e-6 and an old value of 5, anything under 5e-6 is
                                    ' dropped and its slot pushed onto iGY.
                                    haly = Math.Abs(pomX) * SLV.EpsR - Math.Abs(SLV.GY(SLV.IY(ik, jk)))    'relative zero
                                    poudi = Math.Abs(SLV.GY(SLV.IY(ik, jk))) - SLV.EpsA    'absolute zero
                                    If IsGTZero(haly) Or IsLTZero(poudi) Then
                                        x_kmen = x_kmen + 1 : SLV.iGY(x_kmen) = SLV.IY(ik, jk) : SLV.IY(ik, jk) = 0
                                    End If
                                End If
                            End If
                        Next jk

                        For jk = 1 To SLV.NX
                            If SLV.IX(iter, jk) <> 0 Then
                                If SLV.IX(ik, jk) = 0 Then
                                    If x_jmen > 0 Then
                                        SLV.IX(ik, jk) = SLV.iGX(x_jmen)
                                        x_jmen = x_jmen - 1
                                    Else
                                        SLV.KGX = SLV.KGX + 1
                                        SLV.IX(ik, jk) = SLV.KGX
                                    End If
                                    SLV.GX(SLV.IX(ik, jk)) = (-yY) * SLV.GX(SLV.IX(iter, jk))
                                    poudi = Math.Abs(SLV.GX(SLV.IX(ik, jk))) - SLV.EpsA    'absolute zero
                                    If IsLTZero(poudi) Then
                                        x_jmen = x_jmen + 1 : SLV.iGX(x_jmen) = SLV.IX(ik, jk) : SLV.IX(ik, jk) = 0
                                    End If
                                Else
                                    pomX = SLV.GX(SLV.IX(ik, jk))
                                    SLV.GX(SLV.IX(ik, jk)) = SLV.GX(SLV.IX(ik, jk)) - yY * SLV.GX(SLV.IX(iter, jk))
                                    haly = Math.Abs(pomX) * SLV.EpsR - Math.Abs(SLV.GX(SLV.IX(ik, jk)))    'relative zero
                                    poudi = Math.Abs(SLV.GX(SLV.IX(ik, jk))) - SLV.EpsA    'absolute zero
                                    If IsGTZero(haly) Or IsLTZero(poudi) Then
                                        x_jmen = x_jmen + 1 : SLV.iGX(x_jmen) = SLV.IX(ik, jk) : SLV.IX(ik, jk) = 0
                                    End If
                                End If
                            End If
                        Next jk

                        SLV.GC(ik) = SLV.GC(ik) - SLV.GC(iter) * yY                       'zmena vektoru c

                    End If
                End If
            Next ik

            ' Running out of equations here ends elimination with IterX = 0, which also skips the
            ' X phase.
            If iter = SLV.NEQ Then SLV.IterX = 0 : Exit Do    'the empty space of reduced matrices does not increase e.g. integer variables insufficient
            If iter = SLV.NY Then Exit Do
            iter = iter + 1
        Loop
        'test on equality of the last layer
        If SLV.NY > 0 Then SLV.HMY = iter Else SLV.HMY = 0

        'Of variables X
        If SLV.NX > 0 And iter < SLV.NEQ Then
            ' Phase 2 continues in the rows after the Y pivots, pivoting on X columns with IterX
            ' as the current column. After the loop, rows HMY+1..iter are the X pivot rows and
            ' IterX counts the X pivots.
            iter = iter + 1               'Move to new solution layer and start with equations with variables X
            SLV.IterX = 1            'ending indicator of variables Y
            Do
                pomY = SLV.EpsA
                For ik = iter To SLV.NEQ
                    For jk = SLV.IterX To SLV.NX
                        If ik > UBound(SLV.IX) Then Exit For        'equations beyond the bounds of the integer variables SYS
                        If SLV.IX(ik, jk) Then
                            If IsGTZero(Math.Abs(SLV.GX(SLV.IX(ik, jk))) - pomY) Then
                                ipy = ik
                                jpy = jk
                                pomY = Math.Abs(SLV.GX(SLV.IX(ik, jk)))
                            End If
                        End If
                    Next jk
                Next ik

                'procedura ZamenaR(si,sj,siter) -------------------------
                If IsEQZero(pomY - SLV.EpsA) Then
                    iter = iter - 1
                    SLV.IterX = SLV.IterX - 1
                    Exit Do
                End If

                poudi = SLV.GX(SLV.IX(ipy, jpy))
                If iter <> ipy Then         'vymena radku
                    For jk = SLV.IterX To SLV.NX
                        Swap(SLV.IX(iter, jk), SLV.IX(ipy, jk))
                    Next jk
                    Swap(SLV.GC(iter), SLV.GC(ipy))
                    Swap(SLV.jPY(iter), SLV.jPY(ipy))
                End If
                If SLV.IterX <> jpy Then         'vymena sloupce
                    For ik = 1 To SLV.NEQ
                        If ik <= UBound(SLV.IX) Then Swap(SLV.IX(ik, SLV.IterX), SLV.IX(ik, jpy)) 'posible variable X has come out of the bounds of integer variables SYS
                    Next ik
                    Swap(SLV.iPX(SLV.IterX), SLV.iPX(jpy))
                End If
                'konec z ------------------------------------------

                'procedura UpravaR(si,siter,hmx,asy,asx) -----------------------------------
                poudi = SLV.GX(SLV.IX(iter, SLV.IterX))
                For jk = SLV.IterX To SLV.NX
                    If SLV.IX(iter, jk) Then SLV.GX(SLV.IX(iter, jk)) = SLV.GX(SLV.IX(iter, jk)) / poudi
                Next jk
                SLV.GC(iter) = SLV.GC(iter) / poudi
                '------------------KONEC V (B1)----------------------

                For ik = 1 To SLV.NEQ
                    If ik <= UBound(SLV.IX) Then 'possible variable X beyond the bounds of integer variables SYS
                        If ik <> iter And SLV.IX(ik, SLV.IterX) <> 0 Then

                            'procedura SnizOR(ik,iter,hmx) ===================================
                            yXi = SLV.GX(SLV.IX(ik, SLV.IterX))
                            For jk = SLV.IterX To SLV.NX
                                If SLV.IX(iter, jk) <> 0 Then
                                    If SLV.IX(ik, jk) = 0 Then
                                        If x_jmen > 0 Then
                                            SLV.IX(ik, jk) = SLV.iGX(x_jmen)  'last element of the stack pile
                                            x_jmen = x_jmen - 1          'the stack pile is reduced
                                        Else
                                            SLV.KGX = SLV.KGX + 1
                                            SLV.IX(ik, jk) = SLV.KGX
                                        End If
                                        SLV.GX(SLV.IX(ik, jk)) = (-yXi) * SLV.GX(SLV.IX(iter, jk))
                                    Else
                                        pomX = SLV.GX(SLV.IX(ik, jk))
                                        SLV.GX(SLV.IX(ik, jk)) = SLV.GX(SLV.IX(ik, jk)) - yXi * SLV.GX(SLV.IX(iter, jk))
                                        haly = Math.Abs(pomX) * SLV.EpsR - Math.Abs(SLV.GX(SLV.IX(ik, jk)))    'relative zero
                                        poudi = Math.Abs(SLV.GX(SLV.IX(ik, jk))) - SLV.EpsA    'absolute zero
                                        If IsGTZero(haly) Or IsLTZero(poudi) Then
                                            x_jmen = x_jmen + 1 : SLV.iGX(x_jmen) = SLV.IX(ik, jk) : SLV.IX(ik, jk) = 0
                                        End If
                                    End If
                                End If
                            Next jk

                            SLV.GC(ik) = SLV.GC(ik) - SLV.GC(iter) * yXi                       'zmena vektoru c

                        End If
                    End If
                Next ik

                'test on equality if is there not any value X in the last layer
                If iter = SLV.NEQ Then Exit Do
                If SLV.IterX = SLV.NX Then Exit Do
                SLV.IterX = SLV.IterX + 1                                    'zvyseni indikatoru u vystupni promenne
                iter = iter + 1
            Loop
        End If

        '==============================FAZE 2.=Z
        'Setting boundaries that determine the space reduction
        If SLV.NY > 0 Then
            ' Some Y columns have no pivot. Only pivot rows with no entry in those columns
            ' HMY+1..NY can be solved on their own. They are listed in iSP, moved to the front,
            ' and counted in nSP.
            If SLV.NY > SLV.HMY Then 'number of linearly dependent specifications is higher than of general
                For ik = 1 To SLV.HMY : SLV.iSP(ik) = ik : Next ik     'initializing
                x = 0
                For ik = 1 To SLV.HMY      '(Z2)
                    jmen = 0
                    For jk = SLV.HMY + 1 To SLV.NY
                        If SLV.IY(ik, jk) <> 0 Then
                            jmen = 1
                            Exit For
                        End If
                    Next jk
                    If jmen = 0 Then        '(Z3)
                        x = x + 1
                        SLV.iSP(x) = ik
                    End If
                Next ik
                SLV.nSP = x
                ' iSP is increasing with iSP(k) >= k, so each swap moves a selected row forward
                ' without displacing one still to be moved. Swapping iPY together with the rows
                ' keeps row k pivoting in column k, which is why columns 1..HMY of IY are not
                ' swapped.
                For ik = 1 To SLV.nSP
                    If SLV.iSP(ik) <> ik Then
                        Swap(SLV.iPY(ik), SLV.iPY(SLV.iSP(ik)))
                        For jk = SLV.HMY + 1 To SLV.NY
                            Swap(SLV.IY(ik, jk), SLV.IY(SLV.iSP(ik), jk))
                        Next jk
                        For jk = 1 To SLV.NX
                            Swap(SLV.IX(ik, jk), SLV.IX(SLV.iSP(ik), jk))
                        Next jk

                        Swap(SLV.GC(ik), SLV.GC(SLV.iSP(ik)))
                        Swap(SLV.jPY(ik), SLV.jPY(SLV.iSP(ik)))
                        SLV.iSP(ik) = ik
                    End If
                Next ik
            Else    'If linearly independent dependencies >= of linearly dependent ones
                SLV.nSP = SLV.NY
                For ik = 1 To SLV.NY  'initializing si = ordinal number of the specification
                    SLV.iSP(ik) = ik
                Next ik
                SLV.nSP = SLV.NY
            End If 'NY>hmy
        End If

        'Determine STOCHIOMETRIC CONSTRAINTS--------------------------------------------------------------------
        '!!!!!!!!! the search cannot be done x-ways on the basis of reduced NXO, because of the correct allocation of empty columns and so the matrix GX then can be reduced. Therefore the reduction must be done before the search of empty columns (NXO)     
        'iterx = 0, if there is no variable X in the solution basis
        If SLV.IterX < SLV.NX And SLV.IterX > 0 Then
            ' Free X columns after IterX with no entry in the X pivot rows are moved to the right
            ' end and counted in nNOV. Coapt and AdjoinV2 use only the first NX-nNOV columns. For
            ' example, with NX = 10, IterX = 6 and empty columns 8 and 10, column 10 stays, 8
            ' swaps with 9, nNOV = 2, and 8 columns are used.
            x = 0 '(C2)
            For jk = SLV.NX To (SLV.IterX + 1) Step -1
                jmen = 0 '(C3)
                For ik = SLV.HMY + 1 To iter
                    If SLV.IX(ik, jk) Then
                        jmen = 1 : Exit For
                    End If
                Next ik
                If jmen = 0 Then             '(C4)
                    x = x + 1 '(C5)
                    If jk <> SLV.NX - x + 1 Then     '(C7)
                        For ik = 1 To iter
                            Swap(SLV.IX(ik, jk), SLV.IX(ik, SLV.NX - x + 1))
                        Next ik
                        Swap(SLV.iPX(jk), SLV.iPX(SLV.NX - x + 1))
                    End If
                End If
            Next jk
            SLV.nNOV = x
        Else
            If SLV.NX = SLV.IterX Then      'there is no free variable X
                SLV.nNOV = 0
            Else    'iterx = 0  ======= = 0); variables X have no representation in specifications
                ' With no X pivot, all X columns are excluded.
                If SLV.IterX = 0 Then           'linearly dependent specifications
                    SLV.nNOV = SLV.NX
                Else
                    ErrBeep()
                End If
            End If
        End If 'iterx<nx

        'VZOREK PROTOZE V ELI JIZ USPORADA VEKTOR C
        For ik = 1 To SLV.NEQ
            If ik <= UBound(SLV.GC) Then SLV.GCres(ik) = SLV.GC(ik)
        Next ik 'Results for solution basis OparSpec MINGC #########

        If SLV.IterX < 0 Then SLV.IterX = 0    'otherwise = 0 

        SaveElapsedTime("Elim", OldTime)
        Elim = 0
        Exit Function
ErrorHandler:
        QuitProcess("Elim")
        Elim = -Err.Number
    End Function

    ''' <summary>
    ''' Inverts a symmetric matrix stored in GRS as a packed lower triangle, row by row, so element
    ''' (i,k) with k&lt;=i sits at i*(i-1)/2+k. For IM = 3 six entries are used, and (3,2) is at 5.
    ''' The inverse overwrites GRS in the same layout. Returns True only on success.
    ''' </summary>
    Public Function InverseGRS(ByVal IM As Integer) As Boolean
        On Error GoTo ErrorHandler
        Dim xx, sums, sum1, sum3 As Double
        Dim k, i, j, ij0, i1, ijk As Integer
        Dim kii, kj As Integer

        ij0 = 0
        For i = 1 To IM
            k = ij0 + 1
            j = 0
            For kii = 1 To i
                xx = SLV.GRS(ij0 + 1)
                For kj = k To ij0
                    If kj <= ij0 Then
                        j = j + 1
                        xx = xx - SLV.GRS(kj) * SLV.GRS(j)
                    End If
                Next kj
                j = j + 1
                ij0 = ij0 + 1
                'Calculation of invert GRS
                If i = kii Then
                    ' A nonpositive pivot means the matrix is not positive definite. The function
                    ' then returns False with GRS already partly overwritten by the factor, so the
                    ' input cannot be reused.
                    If IsLEZero(xx) Then Exit Function
                    ' The diagonal of the Cholesky factor is stored as its reciprocal, which the
                    ' later steps multiply by instead of dividing.
                    SLV.GRS(ij0) = 1 / Math.Sqrt(xx)
                Else
                    SLV.GRS(ij0) = xx * SLV.GRS(j)
                End If
            Next kii
        Next i

        ' Second pass inverts the triangular factor in place. sum3 picks the stored reciprocal
        ' diagonal of row i, at index i*(i+1)/2.
        ij0 = 0
        k = 0
        j = 0
        For i = 2 To IM
            ij0 = ij0 + 1
            k = k + i
            sum3 = SLV.GRS(k + 1)
            For kii = 2 To i
                ij0 = ij0 + 1
                j = j + 1
                i1 = j
                ijk = i - 2
                sums = 0
                For kj = k To ij0 Step -1
                    sums = sums - SLV.GRS(kj) * SLV.GRS(i1)
                    i1 = i1 - ijk
                    ijk = ijk - 1
                Next kj
                SLV.GRS(ij0) = sums * sum3
            Next kii
        Next i

        ' Third pass multiplies the inverted factor by its transpose, giving the inverse of the
        ' original matrix.
        ij0 = 0
        For i = 1 To IM
            k = ij0 + i
            For kii = 1 To i
                i1 = k
                ij0 = ij0 + 1
                j = ij0
                sum1 = 0
                For kj = i To IM
                    sum1 = sum1 + SLV.GRS(i1) * SLV.GRS(j)
                    i1 = i1 + kj
                    j = j + kj
                Next kj
                SLV.GRS(ij0) = sum1
            Next kii
        Next i
        InverseGRS = True
        Exit Function
ErrorHandler:
        QuitProcess("InverseGRS")
    End Function

    ''' <summary>
    ''' Starts every output from its input. Concentrations are copied only where AreConcsNeeded is
    ''' true, and X and A also cover the nViX and nViA entries past n. Returns True, or False after
    ''' QuitProcess.
    ''' </summary>
    Public Function PrepareOutV() As Boolean
        On Error GoTo ErrorHandler
        Dim i As Integer, k As Integer
        For i = 1 To BDT.Strm.n
            BDT.Strm.OutV(i) = BDT.Strm.InV(i)
            If AreConcsNeeded(i) Then
                For k = 1 To BDT.C.n
                    BDT.C.OutV(i, k) = BDT.C.InV(i, k)
                Next k
                ' With a single component, its output is forced to 1 whatever the input.
                If BDT.C.n = 1 Then BDT.C.OutV(i, 1) = 1
            End If
        Next i
        For i = 1 To BDT.T.n 'loop for temperature
            BDT.T.OutV(i) = BDT.T.InV(i)
        Next i
        For i = 1 To BDT.P.n 'loop for pressure
            BDT.P.OutV(i) = BDT.P.InV(i)
        Next i
        For i = 1 To BDT.X.n + BDT.nViX  'loop for other temporary variables
            BDT.X.OutV(i) = BDT.X.InV(i)
        Next i
        For i = 1 To BDT.Eps.n 'loop for thermodynamic equilibrium constant
            BDT.Eps.OutV(i) = BDT.Eps.InV(i)
        Next i
        For i = 1 To BDT.A.n + BDT.nViA      'loop for other (global) variables
            BDT.A.OutV(i) = BDT.A.InV(i)
        Next i
        PrepareOutV = True
        Exit Function
ErrorHandler:
        QuitProcess("PrepareOutV")
    End Function

    ''' <summary>
    ''' Types and errors are always restored, input values only when InclValues is set. BDT arrays
    ''' must hold at least OldBDT's counts.
    ''' </summary>
    Public Sub RestoreValues(ByVal OldBDT As TypeBDT, Optional ByVal InclValues As Boolean = True)
        'restores variables after testing the hypotheses on the initial model in DS or automatic detection of specifications
        Dim i As Integer, j As Integer, IndicMonteCarlo As Boolean
        For i = 1 To OldBDT.Strm.n
            BDT.FlowBas(i) = OldBDT.FlowBas(i)       'recovering the basis flows
            BDT.ConcBas(i) = OldBDT.ConcBas(i)
            BDT.Strm.Tp(i) = OldBDT.Strm.Tp(i)      'recovering the type of variables which must be restored
            BDT.Strm.MErr(i) = OldBDT.Strm.MErr(i)   'restoring this variable also to the unused input variables
            If InclValues Then
                ' The test runs after Tp is restored, so it uses the saved type. During Monte
                ' Carlo, measured inputs keep their current values.
                IndicMonteCarlo = G_MonteCarlo And BDT.Strm.Tp(i) = ValTP.M     'variable is treated on Monte Carlo analysis
                If Not IndicMonteCarlo Then BDT.Strm.InV(i) = OldBDT.Strm.InV(i)
                'correction
                If BDT.Strm.Tp(i) = ValTP.n Then
                    ' A free stream with zero input and no import reference is given 1 so that it
                    ' has a defined value.
                    If IsEQZero(BDT.Strm.InV(i)) Then               'free variable without import reference -> making defined
                        If BDT.Strm.ImpRef(i) = "" Then
                            BDT.Strm.InV(i) = 1                     'making defined
                        End If
                    End If
                End If
            End If
            ' Component data is restored only when BilSlo is 1 and the stream balances components.
            If SLV.BilSlo = 1 Then
                If AreCompsBalanced(i) Then
                    For j = 1 To BDT.C.n            'restoring other input variables C
                        BDT.C.Tp(i, j) = OldBDT.C.Tp(i, j)
                        BDT.C.MErr(i, j) = OldBDT.C.MErr(i, j) 'restoring this variable also to the unused input variables
                        IndicMonteCarlo = G_MonteCarlo And BDT.C.Tp(i, j) = ValTP.M
                        If InclValues And Not IndicMonteCarlo Then BDT.C.InV(i, j) = OldBDT.C.InV(i, j)
                    Next j
                End If
            End If
        Next i
        RestoreValuesX(OldBDT.T, BDT.T, InclValues)        'recovers common variables in ADJOIN T
        RestoreValuesX(OldBDT.P, BDT.P, InclValues)
        RestoreValuesX(OldBDT.X, BDT.X, InclValues)
        RestoreValuesX(OldBDT.Eps, BDT.Eps, InclValues)        'recovers the chemical constants Eps
        RestoreValuesX(OldBDT.A, BDT.A, InclValues)        'recovers other (global) variables
    End Sub

    Public Sub RestoreValuesX(ByVal OldTypV As TypeV, ByRef TypV As TypeV, Optional ByVal InclValues As Boolean = True)
        'set to define the variable in TypV according to OldTypV and  the value in the structures BDT according to the actual solved values
        Dim i As Integer, IndicMonteCarlo As Boolean
        For i = 1 To OldTypV.n
            TypV.Tp(i) = OldTypV.Tp(i)
            TypV.MErr(i) = OldTypV.MErr(i)
            IndicMonteCarlo = G_MonteCarlo And TypV.Tp(i) = ValTP.M     'variable is treated on Monte Carlo analysis
            ' As in RestoreValues, the type is restored first and the Monte Carlo test uses the
            ' restored type.
            If InclValues Then If Not IndicMonteCarlo Then TypV.InV(i) = OldTypV.InV(i)
        Next i
    End Sub

    Public Sub RestoreRelErrors(ByVal OldBDT As TypeBDT)
        'restores the relative measurement method errors
        RestoreRelErrorsX(OldBDT.Strm.n, OldBDT.Strm.MErr, BDT.Strm.MErr)
        RestoreRelErrorsC(OldBDT)
        RestoreRelErrorsX(OldBDT.T.n, OldBDT.T.MErr, BDT.T.MErr)
        RestoreRelErrorsX(OldBDT.P.n, OldBDT.P.MErr, BDT.P.MErr)
        RestoreRelErrorsX(OldBDT.X.n, OldBDT.X.MErr, BDT.X.MErr)
        RestoreRelErrorsX(OldBDT.Eps.n, OldBDT.Eps.MErr, BDT.Eps.MErr)
        RestoreRelErrorsX(OldBDT.A.n, OldBDT.A.MErr, BDT.A.MErr)
    End Sub

    ''' <summary>
    ''' Only negative saved errors are copied back. A nonnegative saved entry leaves the current
    ''' error unchanged.
    ''' </summary>
    Public Sub RestoreRelErrorsX(ByVal nVar As Integer, ByVal OldMErr() As Double, ByRef NewMErr() As Double)
        Dim i As Integer
        For i = 1 To nVar
            If IsLTZero(OldMErr(i)) Then NewMErr(i) = OldMErr(i) 'restores the former relative method errors 
        Next i
    End Sub

    Public Sub RestoreRelErrorsC(ByVal OldBDT As TypeBDT)
        Dim i As Integer, j As Integer
        If SLV.BilSlo <> 1 Then Exit Sub
        For i = 1 To OldBDT.Strm.n
            If AreCompsBalanced(i) Then
                For j = 1 To BDT.C.n            'restoring other input variables C
                    ' The sign rule here is the opposite of RestoreRelErrorsX: only positive saved
                    ' errors are copied.
                    If IsGTZero(OldBDT.C.MErr(i, j)) Then       'positive error (negative is for constants T)
                        BDT.C.MErr(i, j) = OldBDT.C.MErr(i, j)
                    End If
                Next j
            End If
        Next i
    End Sub

End Module
End Namespace
