' Derives heats of formation and heats of combustion for fuel components from their element
' makeup, by way of the flue gas their burning would produce. Element lists come either from a
' database query (ReadTableFuelElems) or from the in-memory ELM tables (ReadTaskFuelElems).
' CalcFGasComposit turns a list into an 11-slot vector of oxygen use and products, and
' GetFGasFHeat weighs that vector with the formation heats cached in FG. The FHeat and CHeat
' functions apply the two sides of Hfuel = Hproducts + CH·MW, and GetCorrForHigher shifts the
' products toward liquid water for the higher value. Every caller here reaches GetCorrForHigher
' only after GetFGasFHeat has loaded FG. ErrNum records the stage where a failing call stopped.
Namespace Torlafen.Net
Module M43_Burn

    Public Structure TypeFG
        Public Known As Boolean
        Public Idx() As Integer
        Public ID() As String
        Public Tp() As Integer
        Public MW() As Double
        Public FHeat() As Double
    End Structure
    ''' <summary>
    ''' Shared by every call. GetFGasFHeat fills it once and sets Known; nothing in this module
    ''' clears it, so later calls reuse the first load.
    ''' </summary>
    Public FG As TypeFG

    ''' <summary>
    ''' Element list whose positions are the case numbers in CalcFGasComposit (0 O, 1 C, 2 H, 3 N, 4
    ''' S, 5 Cl, 6 F, 7 Br, 8 I, per its comments). An element absent from it makes IsFuelCompositOK
    ''' reject the fuel.
    ''' </summary>
    Public G_FuelElems() As String
    Public G_FGasComps() As String

    ''' <summary>
    ''' Returns a table component's formation heat from its combustion heat dblCHeat, using Hf =
    ''' Hproducts + dblCHeat·MW. blnLower keeps water as steam; otherwise GetCorrForHigher's shift
    ''' is added. On False, dblFHeat stays 0 and ErrNum holds the failing stage.
    ''' </summary>
    Public Function IsTableFHeatCalc(dblMW As Double,
                               strCCounter As String,
           blnLower As Boolean,
    ByVal dblCHeat As Double,
                                      ByRef dblFHeat As Double,
                                      ByRef ErrNum As Integer) As Boolean
        Dim dblFGasFHeat As Double
        Dim dblFHeat2 As Double

        Dim dblFG() As Double

        Dim strCName As String
        Dim iCT As Integer

        Dim dblCorrForHigher As Double

        dblFHeat = 0

        Try
            ReDim dblFG(-1)
            ErrNum = 0
            ' On failure, ErrNum keeps the 1, 2 or 3 set by IsTableCompBurned.
            If IsTableCompBurned(strCCounter, dblFGasFHeat, dblFG, ErrNum) Then
                dblFHeat2 = dblFGasFHeat
                If Not blnLower Then
                    dblCorrForHigher = GetCorrForHigher(dblFG)
                    dblFHeat2 = dblFGasFHeat + dblCorrForHigher
                End If
                ErrNum = 4
                strCName = LookForCompName(strCCounter, iCT)

                ' A dblMW of -1 asks CetCustomMW for the weight. Because dblMW is ByVal, the
                ' looked-up value stays inside this call.
                If IsEQZero(dblMW + 1) Then
                    dblMW = CetCustomMW(strCName, iCT)
                End If

                If IsLEZero(dblMW) Then Return False
                ErrNum = 0
                ' Categories 1 and above give products per 100 mass units, so the heats are scaled
                ' to one mole. For example, 6.25 at MW 16 becomes 6.25 / 100 × 16 = 1.
                If iCT >= 1 Then
                    dblFGasFHeat = dblFGasFHeat / 100 * dblMW
                    dblFHeat2 = dblFHeat2 / 100 * dblMW
                End If

                ' Example: products -800, dblCHeat 50 and MW 16 give -800 + 50 × 16 = 0.
                If blnLower Then
                    dblFHeat = dblFGasFHeat + dblCHeat * dblMW
                Else
                    dblFHeat = dblFHeat2 + dblCHeat * dblMW
                End If

                Return True
            End If
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Custom-component twin of IsTableFHeatCalc. Its elements come from ReadTaskFuelElems, and its
    ''' weight always comes from LookForCompMW, with no -1 request.
    ''' </summary>
    Public Function IsCustomFHeatCalc(strCCounter As String,
                                 blnLower As Boolean, ByVal dblCHeat As Double,
                                     ByRef dblFHeat As Double,
                                     ByRef ErrNum As Integer) As Boolean
        Dim dblFGasFHeat As Double
        Dim dblFG() As Double

        Dim dblMW As Double
        Dim strCName As String
        Dim iCT As Integer

        Dim dblCorrForHigher As Double

        dblFHeat = 0

        Try
            ErrNum = 0
            ReDim dblFG(-1)
            If IsCustomCompBurned(strCCounter, dblFGasFHeat, dblFG, ErrNum) Then

                ErrNum = 4
                strCName = LookForCompName(strCCounter, iCT)

                dblMW = LookForCompMW(strCName, strCCounter, iCT)
                If IsLEZero(dblMW) Then Return False
                ErrNum = 0
                ' The correction is added before the per-mole scaling below. Both steps are
                ' linear, so the result equals the table version, which scales both heats
                ' afterwards.
                If Not blnLower Then
                    dblCorrForHigher = GetCorrForHigher(dblFG)
                    dblFGasFHeat = dblFGasFHeat + dblCorrForHigher
                End If
                If iCT >= 1 Then dblFGasFHeat = dblFGasFHeat / 100 * dblMW
                dblFHeat = dblFGasFHeat + dblCHeat * dblMW

                Return True
            End If
            Return False
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Inverse of IsTableFHeatCalc. It reads the tabulated formation heat into dblFHeat and returns
    ''' both combustion heats per unit of MW in one call: the lower with water as steam, the higher
    ''' with the GetCorrForHigher shift.
    ''' </summary>
    Public Function IsTableCHeatCalc(strCCounter As String,
              ByRef dblFHeat As Double,
              ByRef dblCHeatLower As Double,
              ByRef dblCHeatHigher As Double,
              ByRef ErrNum As Integer) As Boolean
        Dim dblFGasFHeat As Double
        Dim dblFGasFHeat2 As Double
        Dim dblDeltaH As Double
        Dim dblMW As Double
        Dim dblFG() As Double

        Dim dblCorrForHigher As Double
        Dim strCName As String
        Dim iCT As Integer

        'М = -ΔH / CH
        On Error GoTo L0

        ' Every exit, the error handler included, restores the cursor with CursorDefault2Current.
        ' Any added Return needs the same call.
        CursorWait2Current()
        ErrNum = 0
        ReDim dblFG(-1)
        If Not IsTableCompBurned(strCCounter, dblFGasFHeat, dblFG, ErrNum) Then
            CursorDefault2Current()
            Return False
        End If

        ' The higher value is always formed here, unlike in the FHeat functions, where blnLower
        ' chooses.
        dblCorrForHigher = GetCorrForHigher(dblFG)
        dblFGasFHeat2 = dblFGasFHeat + dblCorrForHigher

        ErrNum = 4
        strCName = LookForCompName(strCCounter, iCT)
        dblMW = GetTableMW(strCName, iCT, strCCounter)
        If IsLEZero(dblMW) Then
            CursorDefault2Current()
            Return False
        End If
        If iCT >= 1 Then
            dblFGasFHeat = dblFGasFHeat / 100 * dblMW
            dblFGasFHeat2 = dblFGasFHeat2 / 100 * dblMW
        End If

        ' ErrNum 5 marks a component with no usable tabulated formation heat.
        ErrNum = 5
        dblFHeat = GetTableFHeat(strCCounter)
        If IsValMissing(dblFHeat) Then
            CursorDefault2Current()
            Return False
        End If

        ' Example: products -890, dblFHeat -75 and MW 16 give dblDeltaH -815 and dblCHeatLower 815
        ' / 16 = 50.9375. The more negative higher products heat yields the larger higher value.
        dblDeltaH = dblFGasFHeat - dblFHeat
        dblCHeatLower = -dblDeltaH / dblMW
        dblDeltaH = dblFGasFHeat2 - dblFHeat
        dblCHeatHigher = -dblDeltaH / dblMW

        ErrNum = 0
        CursorDefault2Current()
        Return True
' Reached only through On Error. The function's own return value is never assigned in this body,
' so this path returns False, with ErrNum left at the stage reached.
L0:
        CursorDefault2Current() : Return IsTableCHeatCalc
    End Function

    ''' <summary>
    ''' Returns the heat shift from steam to liquid water for the water amount in dblFG. That amount
    ''' is the slot at Steam's position in FG.ID, multiplied by (water formation heat - steam
    ''' formation heat). The result is 0 when Steam is not in FG.ID or its amount is not positive.
    ''' </summary>
    Public Function GetCorrForHigher(ByRef dblFG() As Double) As Double
        ' Static, so once the difference is nonzero it is reused for the rest of the process.
        ' While it is still 0, for instance after a lookup that found a missing heat, each call
        ' looks again and contributes 0.
        Static dblSteam As Double = 0
        Dim dblH2OLiquidFHeat As Double
        Dim dblH2OGasousFHeat As Double
        Dim iH2O_Steam As Integer, iH2O_Water As Integer
        Dim iPos As Integer
        GetCorrForHigher = 0
        iPos = GetItemPosition(1, "Steam", FG.ID)
        If iPos > 0 Then
            Dim PL As Double
            PL = dblFG(iPos)
            If IsGTZero(PL) Then
                If IsNonZero(dblSteam) Then
                    GetCorrForHigher = dblSteam * PL
                Else
                    iH2O_Steam = LookForCompCounter("Steam")
                    iH2O_Water = LookForCompCounter("Water")
                    dblH2OGasousFHeat = LookForCompFHeat("Steam")
                    dblH2OLiquidFHeat = LookForCompFHeat("Water")
                    If Not IsValMissing(dblH2OGasousFHeat) AndAlso Not IsValMissing(dblH2OLiquidFHeat) Then
                        ' When both names give the same heat, the steam value is reread from the
                        ' table by Steam's counter before the difference is taken. Example: water
                        ' -286 and steam -242 give -44, so 2 units of water add -88.
                        If IsEQZero(dblH2OLiquidFHeat - dblH2OGasousFHeat) Then dblH2OGasousFHeat = GetTableFHeat(iH2O_Steam.ToString)
                        dblSteam = dblH2OLiquidFHeat - dblH2OGasousFHeat
                    End If
                End If
                GetCorrForHigher = dblSteam * PL
            End If
        End If
    End Function

    ''' <summary>
    ''' Mass-weighted mean of the lower and higher combustion heats over rows 0 to UBound of
    ''' strComps. Column 0 holds the component counter and column 2 its mass; rows whose mass is not
    ''' positive are skipped.
    ''' </summary>
    Public Function AreMixCHeatsCalc(ByRef strComps(,) As String,
                                   ByRef dblCHeatLower As Double,
                                   ByRef dblCHeatHigher As Double,
                                   ByRef ErrNum As Integer) As Boolean
        Dim I As Integer

        Dim strCCounter As String
        Dim dblPixMass As Double, TotPixMass As Double
        Dim dblCHeatLSum As Double, dblCHeatHSum As Double


        TotPixMass = 0
        dblCHeatLower = 0
        dblCHeatHigher = 0
        dblCHeatLSum = 0
        dblCHeatHSum = 0
        For I = 0 To UBound(strComps)
            strCCounter = strComps(I, 0)
            dblPixMass = Val(PutDot(strComps(I, 2)))
            If IsLEZero(dblPixMass) Then GoTo NEXT_I
            ' The literal 0 fills the ByRef formation heat slot, so that value is discarded. The
            ' two outputs serve as per-row scratch, and the first failing row ends the whole call
            ' with False.
            If Not IsTableCHeatCalc(strCCounter, 0, dblCHeatLower, dblCHeatHigher, ErrNum) Then Return False
            TotPixMass = TotPixMass + dblPixMass
            dblCHeatLSum = dblCHeatLSum + dblCHeatLower * dblPixMass
            dblCHeatHSum = dblCHeatHSum + dblCHeatHigher * dblPixMass
NEXT_I:
        Next I
        ' Example: mass 2 at 50 and mass 3 at 40 give (100 + 120) / 5 = 44. With no positive mass,
        ' both outputs stay 0 and False is returned.
        If Not IsLEZero(TotPixMass) Then
            dblCHeatLower = dblCHeatLSum / TotPixMass
            dblCHeatHigher = dblCHeatHSum / TotPixMass
            Return True
        End If
        Return False


    End Function

    ''' <summary>
    ''' ErrNum names the step that stopped it: 1 for no element list, 2 for an element outside
    ''' G_FuelElems, 3 for an exception while building dblFG or summing its heat.
    ''' </summary>
    Public Function IsTableCompBurned(strCCounter As String,
                                     ByRef dblFGasFHeat As Double,
                                     ByRef dblFG() As Double,
                                     ByRef ErrNum As Integer) As Boolean
        Dim strElems() As String
        Dim dblFract() As Double
        Dim dblAW() As Double

        ReDim strElems(-1), dblFract(-1), dblAW(-1)
        Try
            ErrNum = 1

            If ReadTableFuelElems(strCCounter, strElems, dblFract, dblAW) <> 0 Then Return False

            ErrNum = 2
            If Not IsFuelCompositOK(strElems) Then Return False

            ErrNum = 3
            CalcFGasComposit(strCCounter, strElems, dblFract, dblAW, dblFG)
            dblFGasFHeat = GetFGasFHeat(dblFG)

            ErrNum = 0
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same steps as IsTableCompBurned, except that the elements come from the in-memory ELM
    ''' tables. dblFG starts as Nothing, so a failure before CalcFGasComposit leaves it Nothing.
    ''' </summary>
    Public Function IsCustomCompBurned(strCCounter As String,
                                     ByRef dblFGasFHeat As Double,
                                     ByRef dblFG() As Double,
                                     ByRef ErrNum As Integer) As Boolean
        Dim strElems() As String
        Dim dblFract() As Double
        Dim dblAW() As Double

        dblFGasFHeat = 0 : dblFG = Nothing
        Try

            ErrNum = 1

            ReDim strElems(-1), dblFract(-1), dblAW(-1)
            If ReadTaskFuelElems(strCCounter, strElems, dblFract, dblAW) <> 0 Then Return False

            ErrNum = 2
            If Not IsFuelCompositOK(strElems) Then Return False
            ErrNum = 3
            CalcFGasComposit(strCCounter, strElems, dblFract, dblAW, dblFG)
            dblFGasFHeat = GetFGasFHeat(dblFG)

            ErrNum = 0
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Formats dblFG for inspection: the oxygen use first, negated, then each nonzero product as
    ''' /amount name. Example: {2, 1, 2, 0, ...} gives -2 O2/1 CO2/2 H2O.
    ''' </summary>
    Public Function GetDebugLine(ByVal dblFG() As Double) As String
        Dim I As Integer
        Dim strGas() As String

        strGas = {"O2", "CO2", "H2O", "N2", "SO2", "CL2", "F2", "BR2", "I2"}
        GetDebugLine = Str(-dblFG(0)) & " " & strGas(0)

        For I = 1 To UBound(dblFG)
            If IsNonZero(dblFG(I)) Then
                GetDebugLine = GetDebugLine & "/" & Trim(Str(dblFG(I))) & " " & strGas(I)
            End If
        Next I

    End Function

    ''' <summary>
    ''' Reads one table component's elements through a query: column 1 is the element, column 2 its
    ''' fraction, column 3 its atomic weight. Returns 0 on success, 1 for counter "0", 2 for no
    ''' rows, and 3 if a fraction or weight does not parse. Any nonzero result leaves one-element
    ''' arrays.
    ''' </summary>
    Public Function ReadTableFuelElems(strCCounter As String,
                                       ByRef strElem() As String,
                                       ByRef dblEFract() As Double,
                                       ByRef dblAW() As Double) As Integer
        On Error GoTo L0
        Dim iCount As Integer

        Dim I As Integer
        Dim iErr As Integer

        Dim strCName As String
        Dim strElemsSQL As String

        Dim strElems(-1, -1) As String

        ReDim strElem(0), dblEFract(0), dblAW(0)
        iErr = 1

        If strCCounter = "0" Then Return iErr

        strCName = LookForCompName(strCCounter, 0)
        strElemsSQL = GetCompElemsSQL(strCName)

        LoadFCH(strElemsSQL, strElems)
        ' Set before the check, so both an empty first cell and an exception while reading
        ' strElems(0, 0) end as 2.
        iErr = 2
        If strElems(0, 0) <> "" Then iErr = 0

        If iErr = 0 Then
            iCount = UBound(strElems)

            ReDim strElem(iCount), dblEFract(iCount), dblAW(iCount)

            For I = 0 To iCount
                strElem(I) = strElems(I, 1)
                If Not IsAppDbl(strElems(I, 2), dblEFract(I)) Then  ' в pm Fraction
                    dblEFract(I) = 0
                    iErr = 3
                End If
                If Not IsAppDbl(strElems(I, 3), dblAW(I)) Then dblAW(I) = 0 : iErr = 3
            Next I
        End If
' Normal flow and On Error both land here. The arrays are reset only for a nonzero code.
L0:
        If iErr <> 0 Then
            ReDim strElem(0), dblEFract(0), dblAW(0)
        End If

        Return iErr
    End Function

#Region "Новые Верси IsComp(2014) Burned"

    ''' <summary>
    ''' Builds a component's element list from ELM. The component's row iComp is found by name in
    ''' BDT.C.DtbID; each element column with a positive ELM.Atom count yields its ID, an amount and
    ''' its ELM.AW atomic weight.
    ''' </summary>
    Public Function ReadTaskFuelElems(strCCounter As String,
                                      ByRef strElem() As String,
                                      ByRef dblEFract() As Double,
                                      ByRef dblAW() As Double) As Integer
        Dim iCatNum As Integer
        Dim strComp As String
        Dim iComp As Integer
        Dim iCount As Integer

        ' Besides the handler below, the return value is not assigned here. Exceptions are
        ' swallowed with a nonzero result, and a nonzero value at Finally resets the outputs.
        ProvideELM(ReadTaskFuelElems)

        Try
            strComp = LookForCompName(strCCounter, iCatNum)
            iComp = GetItemPosition(1, strComp, BDT.C.DtbID)

            iCount = UBound(ELM.Atom, 2)
            ReDim strElem(iCount), dblEFract(iCount), dblAW(iCount)

            iCount = -1
            For I As Integer = 1 To UBound(ELM.Atom, 2)
                If IsGTZero(ELM.Atom(iComp, I)) Then
                    iCount = iCount + 1
                    strElem(iCount) = ELM.ID(I)
                    ' Categories -1 and 0 keep atom counts, while 1 and 2 store ELM.Frac as a
                    ' percent (0.75 becomes 75). This matches CalcFGasComposit, which divides by
                    ' atomic weight only for categories above 0. Any other category leaves the
                    ' amount 0.
                    Select Case iCatNum
                        Case -1
                            dblEFract(iCount) = ELM.Atom(iComp, I)
                        Case 0
                            dblEFract(iCount) = ELM.Atom(iComp, I)
                        Case 1
                            dblEFract(iCount) = ELM.Frac(iComp, I) * 100
                        Case 2
                            dblEFract(iCount) = ELM.Frac(iComp, I) * 100
                    End Select
                    dblAW(iCount) = ELM.AW(I)
                End If
            Next I

            ' The arrays were sized for every element column and are trimmed to the matches. No
            ' match leaves a single empty entry, which IsFuelCompositOK rejects.
            If iCount < 0 Then
                ReDim strElem(0), dblEFract(0), dblAW(0)
            Else
                ReDim Preserve strElem(iCount), dblEFract(iCount), dblAW(iCount)
            End If
        Catch ex As Exception
            ReadTaskFuelElems = 1
        Finally
            If ReadTaskFuelElems <> 0 Then
                ReDim strElem(0), dblEFract(0), dblAW(0)
            End If
        End Try
    End Function
    ''' <summary>
    ''' True only when G_FuelElems is set, the list is not empty, and every element is found in it.
    ''' The first unknown element ends the scan.
    ''' </summary>
    Public Function IsFuelCompositOK(ByRef strElems() As String) As Boolean

        Dim intKey As Integer
        Dim blnMissing As Boolean

        If Not (IsArrayOK(G_FuelElems)) Then Return False

        If strElems(0) = "" Then Return False

        For I As Integer = 0 To UBound(strElems)
            intKey = GetVarVectorIdx(0, strElems(I), G_FuelElems)
            If intKey < 0 Then
                blnMissing = True
                Exit For
            End If
        Next I
        Return Not blnMissing
    End Function

    ''' <summary>
    ''' Fills dblFG from the element amounts, with oxygen use at slot 0 and product amounts at slots
    ''' 1 to 8. dblFG is left untouched when G_FuelElems is not set or the list is empty.
    ''' </summary>
    Public Sub CalcFGasComposit(strCCount As String,
                                ByRef strElems() As String,
                                dblFract() As Double,
                                dblAW() As Double,
                                ByRef dblFG() As Double)

        Dim intKey As Integer

        Dim TableComp As Boolean
        Dim strCName As String
        Dim iCT As Integer


        If Not IsArrayOK(G_FuelElems) Then Exit Sub 'проверка состава
        If strElems(0) = "" Then Exit Sub 'проверка состава
        ' Creates 11 zeroed slots. Slot 0 grows with C, H and S and falls with any O already in
        ' the fuel.
        ReDim dblFG(10) '{O2,CO2,H2O,N2,SO2,CL2,F2,BR2,I2}, O2 - расход кислорода


        strCName = LookForCompName(strCCount, iCT)
        ' A category above 0 means the amounts are mass percents, converted to moles by atomic
        ' weight; otherwise they are atom counts.
        TableComp = (iCT > 0)

        For I As Integer = 0 To UBound(strElems)
            intKey = GetVarVectorIdx(0, strElems(I), G_FuelElems)


            If Not TableComp Then

                ' Example, with counts C 1 and H 4: CO2 1, H2O 2, and O2 1 + 1 = 2.
                Select Case intKey
                    Case 0  ' O
                        dblFG(0) = dblFG(0) - 0.5 * dblFract(I)
                    Case 1  ' C -> CO2
                        dblFG(1) = dblFG(1) + 1.0 * dblFract(I)
                        dblFG(0) = dblFG(0) + 1.0 * dblFract(I)
                    Case 2  ' H -> H2O
                        dblFG(2) = dblFG(2) + 0.5 * dblFract(I)
                        dblFG(0) = dblFG(0) + 0.25 * dblFract(I)
                    Case 3  ' N -> N2
                        dblFG(3) = dblFG(3) + 0.5 * dblFract(I)
                    Case 4  ' S -> SO2
                        dblFG(4) = dblFG(4) + 1.0 * dblFract(I)
                        dblFG(0) = dblFG(0) + 1.0 * dblFract(I)
                    Case 5  ' Cl -> Cl2
                        dblFG(5) = dblFG(5) + 0.5 * dblFract(I)
                    Case 6  ' F -> F2
                        dblFG(6) = dblFG(6) + 0.5 * dblFract(I)
                    Case 7  ' Br -> Br2
                        dblFG(7) = dblFG(7) + 0.5 * dblFract(I)
                    Case 8  ' I -> I2
                        dblFG(8) = dblFG(8) + 0.5 * dblFract(I)
                    Case 9
                        dblFG(9) = 0.0
                    Case 10
                        dblFG(10) = 0.0
                End Select

            Else
                ' Example, with C 75 at weight 12: CO2 6.25 and O2 6.25 per 100 mass units. H
                ' gives H2O 0.5 × fraction / weight and adds half of that to O2.
                Select Case intKey
                    Case 0  ' O
                        dblFG(0) = dblFG(0) - 0.5 * dblFract(I) / dblAW(I)
                    Case 1  ' C -> CO2
                        dblFG(1) = 1.0 * dblFract(I) / dblAW(I)
                        dblFG(0) = dblFG(0) + 1.0 * dblFG(1)
                    Case 2  ' H -> H2O
                        dblFG(2) = 0.5 * dblFract(I) / dblAW(I)
                        dblFG(0) = dblFG(0) + 0.5 * dblFG(2)
                    Case 3  ' N -> N2
                        dblFG(3) = 0.5 * dblFract(I) / dblAW(I)
                    Case 4  ' S -> SO2
                        dblFG(4) = 1.0 * dblFract(I) / dblAW(I)
                        dblFG(0) = dblFG(0) + 1.0 * dblFG(4)
                    Case 5  ' Cl -> Cl2
                        dblFG(5) = 0.5 * dblFract(I) / dblAW(I)
                    Case 6  ' F -> F2
                        dblFG(6) = 0.5 * dblFract(I) / dblAW(I)
                    Case 7  ' Br -> Br2
                        dblFG(7) = 0.5 * dblFract(I) / dblAW(I)
                    Case 8  ' I -> I2
                        dblFG(8) = 0.5 * dblFract(I) / dblAW(I)
                    Case 9
                        dblFG(9) = 0.0 * dblFract(I) / dblAW(I)
                    Case 10
                        dblFG(10) = 0.0 * dblFract(I) / dblAW(I)
                End Select 'intKey
            End If

        Next I

    End Sub

    ''' <summary>
    ''' Sums FG.FHeat(I) × dblFract(I) from I = 1, so oxygen slot 0 adds nothing. dblFract needs a
    ''' slot for every position in FG.ID.
    ''' </summary>
    Public Function GetFGasFHeat(ByVal dblFract() As Double) As Double
        Dim dblFSum As Double
        Dim dblFHeatSum As Double
        Dim iPos As Integer
        dblFSum = 0.0 : dblFHeatSum = 0.0
        If Not FG.Known Then
            ReadAllCompParams(FG.ID, FG.Idx, FG.Tp, FG.MW, FG.FHeat, FCH.Comp)
            iPos = GetItemPosition(1, "Steam", FG.ID)
            ' The stored Steam heat is replaced by GetTableFHeat's value for Steam's counter.
            If iPos > 0 Then FG.FHeat(iPos) = GetTableFHeat(FG.Idx(iPos).ToString)

            FG.Known = True
        End If
        For I As Integer = 1 To UBound(FG.ID)
            dblFHeatSum = dblFHeatSum + FG.FHeat(I) * dblFract(I)
            dblFSum = dblFSum + dblFract(I)
        Next I
        Return dblFHeatSum
    End Function

#End Region

    ''' <summary>
    ''' Amount-weighted sum over rows 1 and up: column 0 holds the name, column 1 the amount.
    ''' Missing heats count as 0. The sum is not divided by the total, so it equals a mean only when
    ''' the amounts sum to 1. Example: 0.6 of -75 and 0.4 of -84 give -78.6.
    ''' </summary>
    Public Function GetMixFHeat(ByRef Comp2D(,) As String) As Double
        Dim I As Integer
        Dim PG As Double
        Dim dblFHeatSum As Double
        Dim dblFHeat As Double, PSum As Double
        Dim strCCounter As String, strCCountName As String
        dblFHeatSum = 0.0 : PSum = 0.0

        For I = 1 To UBound(Comp2D)
            strCCounter = Comp2D(I, 0)
            PG = Val(PutDot(Comp2D(I, 1)))
            If IsGTZero(PG) Then

                ' Column 0 is resolved to a counter, and that counter's text keys the formation
                ' heat lookup.
                strCCountName = Trim(LookForCompCounter(strCCounter).ToString)
                dblFHeat = GetTableFHeat(strCCountName)
                If IsValMissing(dblFHeat) Then dblFHeat = 0.0

                dblFHeatSum = dblFHeatSum + dblFHeat * PG
                PSum = PSum + PG
            End If
        Next I

        Return dblFHeatSum
    End Function
End Module
End Namespace
