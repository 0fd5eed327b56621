' Builds text formulas for virtual flow and concentration measurements from the shared BDT data,
' using bracketed tokens such as [S<…>], [V<…>], [C<…>] and [D<…>]. GetVirtFlowUDE and
' GetVirtConcUDE both call ProvideMW first, and they return early with CError set when it reports
' a nonzero result. Each one builds a head, one or two operators and a tail as separate strings
' and joins them only at the end. The branch chosen by BDT.BalBas and by the stream's flow or
' concentration basis therefore only swaps those pieces. GetVirtConcUDE passes its pieces by
' reference to MassBalVirtConc or MoleBalVirtConc, which rewrite them.
Namespace Torlafen.Net
Partial Module M62_Solver

    ''' <summary>
    ''' Returns the flow formula for stream StrmPos, using the auxiliary variable at AuxPos as the
    ''' sample term. CError is cleared on entry and set only when ProvideMW returns a nonzero
    ''' FOverBal; the function then exits before its return value is assigned, so the caller
    ''' receives Nothing.
    ''' </summary>
    Public Function GetVirtFlowUDE(AuxPos As Integer, StrmPos As Integer, ByRef CError As Boolean) As String

        CError = False

        Dim c As Integer
        Dim BD As Integer

        Dim SPos As Integer
        Dim TempS As Integer
        Dim PresS As Integer
        Dim WetnS As Integer
        Dim VirtUDE As String
        Dim virtOp As String
        Dim VirtUDE2 As String
        Dim VirtOp2 As String
        Dim FOverBal As Integer

        ' Str puts a leading space before non-negative numbers and always writes a period as the
        ' decimal separator, so Trim(Str(...)) gives locale-independent tokens such as [S<4>].
        VirtUDE = "[S<" & Trim(Str(StrmPos)) & ">]"
        BD = BDT.FlowBas(StrmPos)

        SPos = AuxPos

        'Volume or moles of sample
        VirtUDE = VirtUDE & "-[V<" & Trim(Str(SPos)) & ">]"

        'consider use of lab data
        If BDT.StS(StrmPos) = 0 Then
            ' Without lab data (StS zero), the sample term is divided by the stock factor, but
            ' only when that factor is not 1 within the IsNonZero tolerance; StockFact 0.5 appends
            ' "/.5", because Str drops the leading zero.
            If IsNonZero(1 - BDT.StockFact) Then VirtUDE = VirtUDE & "/" & Trim(Str(BDT.StockFact))
        End If

        ' These defaults apply when no branch changes them: the tail starts as an open parenthesis
        ' and is joined with multiplication. Branches either replace the tail or extend it, and
        ' some change the operator.
        VirtUDE2 = "("
        virtOp = "*"

        ProvideMW(FOverBal)
        CError = FOverBal <> 0
        If CError Then Exit Function

        ' Branches first on balance basis and then on the stream's flow basis BD; the ErrBeep
        ' cases leave the defaults untouched.
        Select Case BDT.BalBas
            Case 0  'Mass Balance
                Select Case BD
                    Case 0 'Given in concentration

                        ErrBeep()   'funcion could contain a major bug

                    Case 1 'Given as fraction
                        ' With a mass balance and fractional data, the flow is divided by the sum
                        ' of each fraction over its molecular weight.
                        virtOp = "/"
                        For c = 1 To BDT.C.n
                            ' A component is left out only when its type is ValTP.f and its output
                            ' value is zero within tolerance; components of any other type are
                            ' always included.
                            If BDT.C.Tp(BDT.MS(StrmPos), c) = ValTP.f And IsEQZero(BDT.C.OutV(BDT.MS(StrmPos), c)) Then GoTo NextCompC1
                            VirtUDE2 = VirtUDE2 & "[C<" & Trim(Str(BDT.MS(StrmPos))) & ":" & Trim(Str(c)) & ">]/"
                            VirtUDE2 = VirtUDE2 & Trim(Str(BDT.C.MW(c))) & "+"
NextCompC1:
                        Next
                        ' The closing +0) completes the trailing plus, and it still gives a valid
                        ' (0) when every component is skipped.
                        VirtUDE2 = VirtUDE2 & "0)"
                    Case 2 'Given as moles
                        ' The negated SModel value goes into the density token; c is reused
                        ' afterwards as a loop counter.
                        c = -BDT.SModel(StrmPos).Var
                        TempS = BDT.sTemp(StrmPos).Var
                        PresS = BDT.SPres(StrmPos).Var
                        WetnS = BDT.SWetn(StrmPos).Var
                        ' Density source priority: a positive SDens.Var is a variable position
                        ' ([V<n>]); otherwise a positive UDE index inlines that expression's body;
                        ' otherwise a [D<stream:model:temp:pres:wetness>] token is built from the
                        ' stream's condition positions.
                        If BDT.SDens(StrmPos).Var > 0 Then
                            VirtUDE2 = "[V<" & Trim(Str(BDT.SDens(StrmPos).Var)) & ">]"
                        ElseIf BDT.SDens(StrmPos).UDE > 0 Then
                            VirtUDE2 = BDT.UDE.Body(BDT.SDens(StrmPos).UDE)
                        Else
                            VirtUDE2 = "[D<" & Trim(Str(StrmPos)) & ":" & Trim(Str(c))
                            VirtUDE2 = VirtUDE2 & ":" & Trim(Str(TempS))
                            VirtUDE2 = VirtUDE2 & ":" & Trim(Str(PresS))
                            VirtUDE2 = VirtUDE2 & ":" & Trim(Str(WetnS))
                            VirtUDE2 = VirtUDE2 & ">]"
                        End If

                        VirtOp2 = "("
                        For c = 1 To BDT.C.n
                            If BDT.C.Tp(BDT.MS(StrmPos), c) = ValTP.f And IsEQZero(BDT.C.OutV(BDT.MS(StrmPos), c)) Then GoTo NextCompC3
                            VirtOp2 = VirtOp2 & "[C<" & Trim(Str(BDT.MS(StrmPos))) & ":" & Trim(Str(c)) & ">]/"
                            VirtOp2 = VirtOp2 & Trim(Str(BDT.C.MW(c))) & "+"
NextCompC3:
                        Next
                        VirtOp2 = VirtOp2 & "0)"
                    Case 3 'Given as Density

                        c = -BDT.SModel(StrmPos).Var

                        If BDT.SDens(StrmPos).Var > 0 Then
                            VirtUDE2 = "[V<" & Trim(Str(BDT.SDens(StrmPos).Var)) & ">]"
                        ElseIf BDT.SDens(StrmPos).UDE > 0 Then
                            VirtUDE2 = BDT.UDE.Body(BDT.SDens(StrmPos).UDE)
                            If VirtUDE2 Is Nothing Then VirtUDE2 = ""
                        Else
                            ' On the density basis the D token carries zeros for the temperature,
                            ' pressure and wetness positions, whereas the moles basis passes the
                            ' stream's own positions.
                            VirtUDE2 = "[D<" & Trim(Str(StrmPos)) & ":" & Trim(Str(c)) & ":0:0:0>]"
                        End If

                End Select

            Case 1 'Mole Balance
                Select Case BD
                    Case 0 'Given in concentration

                        ' With a mole balance and concentrations, the flow is divided by the sum
                        ' of each concentration times its molecular weight.
                        virtOp = "/"
                        For c = 1 To BDT.C.n
                            If BDT.C.Tp(BDT.MS(StrmPos), c) = ValTP.f And IsEQZero(BDT.C.OutV(BDT.MS(StrmPos), c)) Then GoTo NextCompC6
                            VirtUDE2 = VirtUDE2 & "[C<" & Trim(Str(BDT.MS(StrmPos))) & ":" & Trim(Str(c)) & ">]*"
                            VirtUDE2 = VirtUDE2 & Trim(Str(BDT.C.MW(c))) & "+"
NextCompC6:
                        Next
                        VirtUDE2 = VirtUDE2 & "0)"

                    Case 1 'Given as fraction

                        ErrBeep()   'funcion could contain a major bug

                    Case 2 'Given as moles

                        c = -BDT.SModel(StrmPos).Var
                        TempS = BDT.sTemp(StrmPos).Var
                        PresS = BDT.SPres(StrmPos).Var
                        WetnS = BDT.SWetn(StrmPos).Var

                        ' The tail becomes the density divided by the mass sum built below;
                        ' SDens.Var 12 with one component of MW 18 on MS entry 3 gives
                        ' [V<12>]/([C<3:1>]*18+0).
                        If BDT.SDens(StrmPos).Var > 0 Then
                            VirtUDE2 = "[V<" & Trim(Str(BDT.SDens(StrmPos).Var)) & ">]/"
                        ElseIf BDT.SDens(StrmPos).UDE > 0 Then
                            VirtUDE2 = BDT.UDE.Body(BDT.SDens(StrmPos).UDE) & "/"
                        Else
                            VirtUDE2 = "[D<" & Trim(Str(StrmPos)) & ":" & Trim(Str(c))
                            VirtUDE2 = VirtUDE2 & ":" & Trim(Str(TempS))
                            VirtUDE2 = VirtUDE2 & ":" & Trim(Str(PresS))
                            VirtUDE2 = VirtUDE2 & ":" & Trim(Str(WetnS))
                            VirtUDE2 = VirtUDE2 & ">]/"
                        End If

                        VirtOp2 = "("
                        For c = 1 To BDT.C.n
                            If BDT.C.Tp(BDT.MS(StrmPos), c) = ValTP.f And IsEQZero(BDT.C.OutV(BDT.MS(StrmPos), c)) Then GoTo NextCompC8
                            VirtOp2 = VirtOp2 & "[C<" & Trim(Str(BDT.MS(StrmPos))) & ":" & Trim(Str(c)) & ">]*"
                            VirtOp2 = VirtOp2 & Trim(Str(BDT.C.MW(c))) & "+"
NextCompC8:
                        Next
                        VirtOp2 = VirtOp2 & "0)"

                        VirtUDE2 = VirtUDE2 & VirtOp2

                    Case 3 'Given as Density

                        c = -BDT.SModel(StrmPos).Var

                        If BDT.SDens(StrmPos).Var > 0 Then
                            ' The opening parenthesis is appended together with the density, so
                            ' the loop below extends the same string and closes it with +0).
                            VirtUDE2 = "[V<" & Trim(Str(BDT.SDens(StrmPos).Var)) & ">]/("
                        ElseIf BDT.SDens(StrmPos).UDE > 0 Then
                            VirtUDE2 = BDT.UDE.Body(BDT.SDens(StrmPos).UDE) & "/("
                        Else
                            VirtUDE2 = "[D<" & Trim(Str(StrmPos)) & ":" & Trim(Str(c)) & ":0:0:0>]/("
                        End If

                        For c = 1 To BDT.C.n
                            If BDT.C.Tp(BDT.MS(StrmPos), c) = ValTP.f And IsEQZero(BDT.C.OutV(BDT.MS(StrmPos), c)) Then GoTo NextCompC12
                            VirtUDE2 = VirtUDE2 & "[C<" & Trim(Str(BDT.MS(StrmPos))) & ":" & Trim(Str(c)) & ">]*"
                            VirtUDE2 = VirtUDE2 & Trim(Str(BDT.C.MW(c))) & "+"
NextCompC12:
                        Next
                        VirtUDE2 = VirtUDE2 & "0)"

                End Select

            Case 2 'Volume Balance

                ErrBeep()   'funcion could contain a major bug

            Case 4 'Molar Volume Balance

                ErrBeep()   'funcion could contain a major bug

        End Select

        ' Joins head, operator and tail. With a mass balance, fractional data, StrmPos 4, AuxPos 9
        ' and StockFact 1, the result is [S<4>]-[V<9>]/([C<3:1>]/18+0).
        VirtUDE = VirtUDE & virtOp & VirtUDE2

        GetVirtFlowUDE = VirtUDE

    End Function


    ''' <summary>
    ''' Returns the concentration formula for component CompPos of stream StrmPos, with AuxPos as
    ''' the sample variable. SteamPos reports the steam component position when the concentration
    ''' basis is 10 or above, and 0 otherwise.
    ''' </summary>
    Public Function GetVirtConcUDE(AuxPos As Integer, StrmPos As Integer, CompPos As Integer,
                                   ByRef SteamPos As Integer, ByRef CError As Boolean) As String

        CError = False

        Dim VirtUDE As String = ""
        Dim virtOp As String
        Dim VirtUDE2 As String
        Dim VirtOp2 As String
        Dim VirtUDE3 As String
        Dim CB As Integer
        Dim SteamP As Integer
        Dim WaterP As Integer
        Dim SPos As Integer
        Dim FOverBal As Integer

        ' SteamPos is reset here, so callers see 0 whenever the basis is below 10 or the function
        ' exits early.
        SteamPos = 0
        WaterP = 0

        SPos = AuxPos
        ' The concentration basis is looked up through the stream's MS entry, not through StrmPos
        ' directly.
        CB = BDT.ConcBas(BDT.MS(StrmPos))

        ' Basis 12 exits before the return value is assigned, so the caller receives Nothing while
        ' CError stays False.
        If CB = 12 Then Exit Function   'OHT

        If CB >= 10 Then          'Ser: ValBas
            SteamPos = GetSteamPos()
            WaterP = GetWaterPos()
            ' This counts as an error only when neither a steam nor a water position is found;
            ' either one is enough.
            CError = SteamPos = 0 And WaterP = 0
        End If
        If CError Then Exit Function

        VirtUDE3 = "[C<" & Trim(Str(BDT.MS(StrmPos))) & ":" & Trim(Str(CompPos)) & ">]"
        SteamP = SteamPos
        ' When SWater is nonzero, the water position replaces the steam position as the component
        ' passed to the balance routine.
        If CB >= 10 Then If BDT.SWater(StrmPos) <> 0 Then SteamP = WaterP

        'Volume or moles of sample
        VirtUDE3 = VirtUDE3 & "-[V<" & Trim(Str(SPos)) & ">]"

        ' The defaults give head/MW(comp)*( … . The balance routine receives VirtUDE3, virtOp,
        ' VirtUDE, VirtOp2 and VirtUDE2 as VirtUDE, strOper, VirtUDE2, strOper2 and VirtUDE3, so
        ' the head and tail names swap across the call.
        VirtUDE = Trim(Str(BDT.C.MW(CompPos)))

        VirtUDE2 = "("
        virtOp = "/"
        VirtOp2 = "*"

        ProvideMW(FOverBal)
        CError = FOverBal <> 0
        If CError Then Exit Function

        Select Case BDT.BalBas
            Case 0 'Mass balance
                MassBalVirtConc(StrmPos, CompPos, AuxPos, SteamP, VirtUDE3, virtOp,
                                       VirtUDE, VirtOp2, VirtUDE2)
            Case 1 'Mole balance
                MoleBalVirtConc(StrmPos, CompPos, AuxPos, SteamP, VirtUDE3, virtOp,
                                       VirtUDE, VirtOp2, VirtUDE2)
            Case 2 'Volume balance
                ErrBeep()   'funcion could contain a major bug
            Case 4 'Molar volume balance
                ErrBeep()   'funcion could contain a major bug
        End Select

        ' The final order is head, operator, molecular weight, second operator and tail; a balance
        ' routine empties the pieces it does not use.
        VirtUDE3 = VirtUDE3 & virtOp & VirtUDE & VirtOp2 & VirtUDE2

        GetVirtConcUDE = VirtUDE3
    End Function

    ''' <summary>
    ''' Rewrites the five pieces of a concentration formula for a mass balance, according to the
    ''' stream's concentration basis; H2oPos is the water component chosen by the caller. For any
    ''' other balance basis it exits and leaves the pieces unchanged.
    ''' </summary>
    Public Sub MassBalVirtConc(StrmPos As Integer, CompPos As Integer, AuxPos As Integer,
                                 H2oPos As Integer, ByRef VirtUDE As String, ByRef strOper As String,
                                    ByRef VirtUDE2 As String, ByRef strOper2 As String, ByRef VirtUDE3 As String)

        If BDT.BalBas <> 0 Then  'NotMB
            Exit Sub
        End If

        Dim c As Integer
        Dim SPos As Integer
        Dim TempS As Integer
        Dim PresS As Integer
        Dim WetnS As Integer
        Dim CB1 As Integer
        Dim VirtOp4 As String

        CB1 = BDT.ConcBas(BDT.MS(StrmPos))

        SPos = AuxPos

        'concentration type
        VirtOp4 = "("

        ' VirtOp4 is the sum of each included component's value over its molecular weight, using
        ' the same skip rule and +0) closure as the flow formulas.
        For c = 1 To BDT.C.n

            If BDT.C.Tp(BDT.MS(StrmPos), c) = ValTP.f And IsEQZero(BDT.C.OutV(BDT.MS(StrmPos), c)) Then GoTo NextCompLC2
            VirtOp4 = VirtOp4 & "[C<" & Trim(Str(BDT.MS(StrmPos))) & ":" & Trim(Str(c)) & ">]/"
            VirtOp4 = VirtOp4 & Trim(Str(BDT.C.MW(c))) & "+"
NextCompLC2:
        Next
        VirtOp4 = VirtOp4 & "0)"

        Select Case CB1
            Case 0
                ErrBeep()   'funcion could contain a major bug
            ' Basis 1 gives head*MW(comp)*sum; for example
            ' [C<3:1>]-[V<9>]*18*([C<3:1>]/18+[C<3:2>]/44+0).
            Case 1
                strOper = "*"
                strOper2 = "*"
                VirtUDE3 = VirtOp4
            ' Basis 2 drops the molecular weight and multiplies the head by the ratio of two D2
            ' tokens, one for the component and one with component 0. Both are built from the
            ' stream's temperature, pressure and wetness positions.
            Case 2
                VirtUDE2 = ""
                strOper = ""
                strOper2 = "*"
                TempS = BDT.sTemp(StrmPos).Var
                PresS = BDT.SPres(StrmPos).Var
                WetnS = BDT.SWetn(StrmPos).Var
                VirtUDE3 = "[D2<" & Trim(Str(StrmPos)) & ":" & Trim(Str(CompPos))
                VirtUDE3 = VirtUDE3 & ":" & Trim(Str(TempS))
                VirtUDE3 = VirtUDE3 & ":" & Trim(Str(PresS))
                VirtUDE3 = VirtUDE3 & ":" & Trim(Str(WetnS))
                VirtUDE3 = VirtUDE3 & ">]/"
                VirtUDE3 = VirtUDE3 & "[D2<" & Trim(Str(StrmPos)) & ":" & Trim(Str(0))
                VirtUDE3 = VirtUDE3 & ":" & Trim(Str(TempS))
                VirtUDE3 = VirtUDE3 & ":" & Trim(Str(PresS))
                VirtUDE3 = VirtUDE3 & ":" & Trim(Str(WetnS))
                VirtUDE3 = VirtUDE3 & ">]"
            ' Basis 10 empties the first operator and the molecular weight. For a non-water
            ' component the result is head*(1-[C<ms:water>]), because strOper2 keeps the caller's
            ' *.
            Case 10 'Ser: ValBas
                strOper = ""
                VirtUDE2 = ""
                If CompPos = H2oPos Then
                    ' For the water component the head is replaced and loses its -[V<…>] sample
                    ' term. The second operator is emptied, so the head's trailing minus joins the
                    ' tail directly.
                    VirtUDE = "[C<" & Trim(Str(BDT.MS(StrmPos))) & ":" & Trim(Str(CompPos)) & ">]-"
                    strOper2 = ""
                    If BDT.SWater(StrmPos) = 0 Then
                        ' Without a water variable, a non-empty SSteam selects a steam ratio. When
                        ' HyS is 0 it is SP over P from the stream's temperature and pressure
                        ' positions; otherwise it uses stream-level SP2/P2 tokens. Wetness is
                        ' multiplied in only on the HyS 0 path, and only when SWetn.Var is
                        ' positive.
                        If BDT.SSteam(StrmPos) <> "" Then
                            If BDT.HyS(StrmPos) = 0 Then
                                VirtUDE3 = "[SP<" & Trim(Str(BDT.sTemp(StrmPos).Var)) & ">]/"
                                VirtUDE3 = VirtUDE3 & "[P<" & Trim(Str(BDT.SPres(StrmPos).Var)) & ">]*"
                                VirtUDE3 = VirtUDE3 & Trim(Str(BDT.C.MW(H2oPos))) & "*" & VirtOp4
                                If BDT.SWetn(StrmPos).Var > 0 Then VirtUDE3 = VirtUDE3 & "*[X<" & Trim(Str(BDT.SWetn(StrmPos).Var)) & ">]"
                            Else
                                VirtUDE3 = "[SP2<" & Trim(Str(StrmPos)) & ">]/"
                                VirtUDE3 = VirtUDE3 & "[P2<" & Trim(Str(StrmPos)) & ">]*"
                                VirtUDE3 = VirtUDE3 & Trim(Str(BDT.C.MW(H2oPos))) & "*" & VirtOp4
                            End If
                        Else
                            ' With no steam text, the water value comes from the variable at
                            ' AuxPos shifted by H2oPos-CompPos. Inside this water branch the two
                            ' positions are equal, so the index is AuxPos itself.
                            VirtUDE3 = "[V<" & Trim(Str(SPos - CompPos + H2oPos)) & ">]"
                        End If
                    Else
                        VirtUDE3 = "[X<" & Trim(Str(BDT.SWater(StrmPos))) & ">]"
                    End If
                Else
                    VirtUDE3 = "(1-[C<" & Trim(Str(BDT.MS(StrmPos))) & ":" & Trim(Str(H2oPos)) & ">])"
                End If
            ' Basis 11 follows basis 10, but every water path appends *MW(water)*VirtOp4 after its
            ' term, and non-water components also use the steam or variable term.
            Case 11 'Ser: ValBas
                strOper = ""
                VirtUDE2 = ""
                If CompPos = H2oPos Then
                    VirtUDE = "[C<" & Trim(Str(BDT.MS(StrmPos))) & ":" & Trim(Str(CompPos)) & ">]-"
                    strOper2 = ""
                    If BDT.SWater(StrmPos) = 0 Then
                        If BDT.SSteam(StrmPos) <> "" Then
                            If BDT.HyS(StrmPos) = 0 Then
                                VirtUDE3 = "[SP<" & Trim(Str(BDT.sTemp(StrmPos).Var)) & ">]/"
                                VirtUDE3 = VirtUDE3 & "[P<" & Trim(Str(BDT.SPres(StrmPos).Var)) & ">]"
                                If BDT.SWetn(StrmPos).Var > 0 Then VirtUDE3 = VirtUDE3 & "*[X<" & Trim(Str(BDT.SWetn(StrmPos).Var)) & ">]"
                            Else
                                VirtUDE3 = "[SP2<" & Trim(Str(StrmPos)) & ">]/"
                                VirtUDE3 = VirtUDE3 & "[P2<" & Trim(Str(StrmPos)) & ">]"
                            End If
                        Else
                            VirtUDE3 = "[V<" & Trim(Str(SPos - CompPos + H2oPos)) & ">]"
                        End If
                        VirtUDE3 = VirtUDE3 & "*" & Trim(Str(BDT.C.MW(H2oPos))) & "*" & VirtOp4
                    Else
                        VirtUDE3 = "[X<" & Trim(Str(BDT.SWater(StrmPos))) & ">]"
                        VirtUDE3 = VirtUDE3 & "*" & Trim(Str(BDT.C.MW(H2oPos))) & "*" & VirtOp4
                    End If
                Else
                    If BDT.SSteam(StrmPos) <> "" Then
                        If BDT.HyS(StrmPos) = 0 Then
                            VirtUDE3 = "[SP<" & Trim(Str(BDT.sTemp(StrmPos).Var)) & ">]/"
                            VirtUDE3 = VirtUDE3 & "[P<" & Trim(Str(BDT.SPres(StrmPos).Var)) & ">]"
                            If BDT.SWetn(StrmPos).Var > 0 Then VirtUDE3 = VirtUDE3 & "*[X<" & Trim(Str(BDT.SWetn(StrmPos).Var)) & ">]"
                        Else
                            VirtUDE3 = "[SP2<" & Trim(Str(StrmPos)) & ">]/"
                            VirtUDE3 = VirtUDE3 & "[P2<" & Trim(Str(StrmPos)) & ">]"
                        End If
                    Else
                        ' Offset example: AuxPos 10, CompPos 3 and H2oPos 1 give [V<8>].
                        VirtUDE3 = "[V<" & Trim(Str(SPos - CompPos + H2oPos)) & ">]"
                    End If
                    ' The non-water result is head*(1-term)*MW(comp)*sum, with strOper2 still the
                    ' caller's *.
                    VirtUDE3 = "(1-" & VirtUDE3 & ")*" & Trim(Str(BDT.C.MW(CompPos))) & "*" & VirtOp4
                End If
            Case 12
                ErrBeep()   'funcion could contain a major bug
        End Select
    End Sub

End Module
End Namespace
