' Evaluates model functions called from formulas: property-table lookups, log and arithmetic mean
' temperature differences with a correction factor, sensitivity values, user-defined expressions,
' vector statistics with a Grubbs outlier check, and a small reconciliation task built on the fly.
' Inputs are read by position from L_InputVals. L_ArgsToBasic converts inputs to base units and
' L_VarsToBasic leaves results in base units. Routines that change the shared globals (BDT,
' BDT_Solv, SLV, WRK, GUI) clone them first and restore them on the exit path. Results come back
' through blnSuccess and ErrNum, with runtime errors 5, 6 and 11 returned negated.
Option Strict Off
Option Explicit On

Imports Y = System.Double

Namespace Torlafen.Net
Partial Module M66_Calc

    ''' <summary>
    ''' Func picks the table: "@" TPar, "&amp;" DPar (density), "~" DVPar (viscosity), "#" CPar.
    ''' StrpID names the curve inside that table. TempPos or AuxPos give the input variable
    ''' position. ConcPos is not read. A missing table value returns 0 with ErrNum -5, and an
    ''' unknown Func returns 0 with ErrNum -9.
    ''' </summary>
    Public Function TableProperty(
                    ByVal Func As String,
                    ByVal StrpID As String,
                    ByVal TempPos As Integer,
                    ByVal AuxPos As Integer,
                    ByVal ConcPos As Integer,
                    ByRef blnSuccess As Boolean,
                    Optional ByRef ErrNum As Integer = 0
                    ) As Double

        Dim res As Double = 0
        Dim BasicUnit As String
        Dim OrigUnit As String
        Dim ValType As String
        Dim Dimen As String = ""
        Dim aux As Double
        Dim temp As Double
        Dim Found As Boolean
        Dim pos As Integer

        ErrNum = 0
        ' blnSuccess becomes True only after a lookup returns a value that IsValMissing does not
        ' flag, so each failure path just leaves it False.
        blnSuccess = False
        On Error GoTo LError

        Select Case Func
            Case "@"
                ' The "@" input is read as a type "V" variable and goes to the lookup without
                ' input-unit conversion; only the output is rescaled, using the curve's Y unit.
                aux = GetVarValue("V", AuxPos, 0, L_InputVals)
                res = GetStrapValue(M90_Stock.TPar, StrpID, "TANK", "TANK2", aux)
                Found = M54_Import.IsValMissing(res)
                If Not Found Then
                    If Not L_VarsToBasic Then  'calculation in task units
                        ' The curve index comes from matching StrpID against TPar.ID, so OrigUnit
                        ' is the Y unit of that same curve.
                        pos = M82_Libra.GetVectorIdx(0, StrpID, M90_Stock.TPar.ID)
                        OrigUnit = M90_Stock.TPar.UnitY(pos)
                        res = M38_Units.RecalcAuxValue(0, res, OrigUnit, False)
                    End If 'L_VarsToBasic
                    blnSuccess = True
                End If 'found
                If Not blnSuccess Then
                    res = 0
                    ErrNum = -5 ' vypocetni chyba
                End If
            Case "&"
                temp = GetVarValue("T", TempPos, 0, L_InputVals)
                ' Table curves are indexed in base units, so a task-unit temperature is converted
                ' with the solver's temperature factor and reference before the lookup.
                If L_ArgsToBasic Then temp = M38_Units.RecalcVAL(temp, M62_Solver.uFactT, M62_Solver.uRefT, True)    'vstupni hodnota na bazove jednotky pro prohlizec tabulek
                res = GetStrapValue(M90_Stock.DPar, StrpID, "DENS", "DENS2", temp)
                Found = M54_Import.IsValMissing(res)
                If Not Found Then
                    If Not L_VarsToBasic Then  'vypoctena hodnota ociselnovaci jednotky pro vystup na obrazovku
                        ' The density table yields KG/M^3, which is rescaled to the task's density
                        ' unit only when results are expected in task units.
                        res = M38_Units.RecalcD("KG/M^3", M02_Declar.BDT.U.Dens, res)
                    End If 'L_VarsToBasic
                    blnSuccess = True
                End If 'found
                If Not blnSuccess Then
                    res = 0
                    ErrNum = -5 ' vypocetni chyba
                End If
            Case "~"
                temp = GetVarValue("T", TempPos, 0, L_InputVals)
                If L_ArgsToBasic Then temp = M38_Units.RecalcVAL(temp, M62_Solver.uFactT, M62_Solver.uRefT, True)    'vstupni hodnota na bazove jednotky pro prohlizec tabulek
                res = GetStrapValue(M90_Stock.DVPar, StrpID, "VISC", "VISC2", temp)
                Found = M54_Import.IsValMissing(res)
                If Not Found Then
                    If Not L_VarsToBasic Then  'vystupni hodnota na zobrazovaci jednotku
                        ' The viscosity table yields PAS, which is converted to the task's
                        ' viscosity unit in the same way.
                        res = M38_Units.RecalcDV("PAS", M02_Declar.BDT.U.Visc, res)
                    End If
                    blnSuccess = True
                End If 'found
                If Not blnSuccess Then
                    res = 0
                    ErrNum = -5 ' vypocetni chyba
                End If
            Case "#"
                ' CPar is loaded before use, and if it is not Known, or StrpID is not among its
                ' IDs (pos = -1), the case falls through to ErrNum -5.
                ReadStraps(M90_Stock.CPar, "AUX")
                If M90_Stock.CPar.Known Then
                    pos = M82_Libra.GetVectorIdx(0, StrpID, M90_Stock.CPar.ID)
                    If pos > -1 Then
                        OrigUnit = M90_Stock.CPar.UnitX(pos)
                        ' The curve's X unit decides the variable type used to read the input, so
                        ' the argument can be any quantity for which GetVarType gives a type.
                        ValType = M38_Units.GetVarType(OrigUnit, Dimen)
                        aux = GetVarValue(ValType, AuxPos, 0, L_InputVals)
                        If L_ArgsToBasic Then
                            BasicUnit = M38_Units.BaseUnit(ValType)
                            aux = M38_Units.RecalcFromTaskUnits(ValType, BasicUnit, aux, 0)
                        End If
                        res = GetStrapValue(M90_Stock.CPar, StrpID, "AUX", "AUX2", aux)
                        Found = M54_Import.IsValMissing(res)
                        If Not Found Then
                            If Not L_VarsToBasic Then  'vystupni hodnota na zobrazovaci jednotku
                                OrigUnit = M90_Stock.CPar.UnitY(pos)
                                res = M38_Units.RecalcStrapValue(res, OrigUnit, False)
                            End If
                            blnSuccess = True
                        End If 'found
                    End If 'pos > -1
                End If
                If Not blnSuccess Then
                    res = 0
                    ErrNum = -5 ' vypocetni chyba
                End If
            Case Else
                ' An unknown function code leaves res at 0 and blnSuccess False.
                ErrBeep()
                ErrNum = -9 'neimplementovana funkce
        End Select

        ' Returning here keeps the normal path out of the LError block, which is reached only by a
        ' raised error.
        Return res

LError:

        ErrNum = Err.Number
        ' Errors 5, 6 and 11 are negated to match the calculation-error convention; any other
        ' error number is returned positive, and the result is 0.
        If ErrNum = 5 Then ErrNum = -ErrNum
        If ErrNum = 6 Then ErrNum = -ErrNum
        If ErrNum = 11 Then ErrNum = -ErrNum
        Return 0

    End Function

    ''' <summary>
    ''' Reads four temperatures by position and forms the two end differences of a countercurrent
    ''' exchanger. GetLMTD combines them, and the result is scaled by GetEps for nMP. Success needs
    ''' both no error and a non-zero result.
    ''' </summary>
    Public Function ModelLMTD(ByVal TempPos1 As Integer,
                              ByVal TempPos2 As Integer,
                              ByVal TempPos3 As Integer,
                              ByVal TempPos4 As Integer,
                              ByVal nMP As Integer,
                              ByRef blnSuccess As Boolean,
                              Optional ByRef ErrNum As Integer = 0) As Double

        Dim res As Double = 0

        Dim T1 As Double
        Dim T2 As Double
        Dim T3 As Double
        Dim T4 As Double
        Dim dT1, dT2 As Double

        ErrNum = 0
        blnSuccess = True
        On Error GoTo LError

        T1 = GetVarValue("T", TempPos1, 0, L_InputVals)
        T2 = GetVarValue("T", TempPos2, 0, L_InputVals)
        ' Positions 3 and 4 are swapped here, so each difference pairs opposite ends of the
        ' exchanger.
        T3 = GetVarValue("T", TempPos4, 0, L_InputVals) 'coz of countercurrent exchange
        T4 = GetVarValue("T", TempPos3, 0, L_InputVals)

        If L_ArgsToBasic Then
            T1 = M38_Units.RecalcVAL(T1, M62_Solver.uFactT, M62_Solver.uRefT, True)
            T2 = M38_Units.RecalcVAL(T2, M62_Solver.uFactT, M62_Solver.uRefT, True)
            T3 = M38_Units.RecalcVAL(T3, M62_Solver.uFactT, M62_Solver.uRefT, True)
            T4 = M38_Units.RecalcVAL(T4, M62_Solver.uFactT, M62_Solver.uRefT, True)
        End If

        ' Example: values 100, 60, 20, 50 at positions 1 to 4 give dT1 = 100 - 50 = 50 and dT2 =
        ' 60 - 20 = 40.
        dT1 = T1 - T3
        dT2 = T2 - T4

        res = GetLMTD(dT1, dT2)

        'Correction factor eps
        Dim Eps As Double = GetEps(T1, T2, T4, T3, nMP)
        ' GetEps is passed T1, T2, T4, T3, which puts the temperatures back in position order 1,
        ' 2, 3, 4.
        res *= Eps

' With no Return before it, the normal path also runs this block; Err.Number is then 0, so ErrNum
' stays 0.
LError:

        ErrNum = Err.Number
        Select Case ErrNum
            Case 5, 6, 11    'pri vypoctu vraci prot. hodnota obvykle extended error
                ErrNum = -ErrNum
        End Select
        ' A zero mean difference counts as failure even without an error.
        blnSuccess = ((ErrNum = 0) AndAlso IsNonZero(res))
        Return res

    End Function

    ''' <summary>
    ''' Same flow as ModelLMTD, with the same position swap and correction factor, except that
    ''' GetAMTD combines the two differences.
    ''' </summary>
    Public Function ModelAMTD(ByVal TempPos1 As Integer,
                              ByVal TempPos2 As Integer,
                              ByVal TempPos3 As Integer,
                              ByVal TempPos4 As Integer,
                              ByVal nMP As Integer,
                              ByRef blnSuccess As Boolean,
                              Optional ByRef ErrNum As Integer = 0) As Double

        Dim res As Double = 0

        Dim T1 As Double
        Dim T2 As Double
        Dim T3 As Double
        Dim T4 As Double
        Dim dT1, dT2 As Double

        ErrNum = 0
        blnSuccess = True
        On Error GoTo LError

        T1 = GetVarValue("T", TempPos1, 0, L_InputVals)
        T2 = GetVarValue("T", TempPos2, 0, L_InputVals)
        T3 = GetVarValue("T", TempPos4, 0, L_InputVals)   'coz of countercurrent exchange (vstupni teploty na strane chladiva prohozene )
        T4 = GetVarValue("T", TempPos3, 0, L_InputVals)

        If L_ArgsToBasic Then
            T1 = M38_Units.RecalcVAL(T1, M62_Solver.uFactT, M62_Solver.uRefT, True)
            T2 = M38_Units.RecalcVAL(T2, M62_Solver.uFactT, M62_Solver.uRefT, True)
            T3 = M38_Units.RecalcVAL(T3, M62_Solver.uFactT, M62_Solver.uRefT, True)
            T4 = M38_Units.RecalcVAL(T4, M62_Solver.uFactT, M62_Solver.uRefT, True)
        End If

        dT1 = T1 - T3
        dT2 = T2 - T4

        res = GetAMTD(dT1, dT2)

        'Correction factor eps
        Dim Eps As Double = GetEps(T1, T2, T4, T3, nMP)
        res *= Eps

LError:

        ErrNum = Err.Number
        Select Case ErrNum
            Case 5, 6, 11    'pri vypoctu vraci prot. hodnota obvykle extended error
                ErrNum = -ErrNum
        End Select
        blnSuccess = ((ErrNum = 0) AndAlso IsNonZero(res))
        Return res

    End Function

    Public Function ModelSen(ByVal Part() As String, ByRef blnSuccess As Boolean, Optional ByRef ErrNum As Integer = 0) As Double

        Dim dblRes As Double = 0
        Dim B As TypeBDT
        Dim B_Sol As TypeBDT
        Dim S As TypeSLV
        Dim Vzaj(-1, -1) As String

        Dim fact As Double
        Dim VarPos1, VarPos As Integer
        Dim VarTP As String
        Dim VarID, VarTemp, VarPres As Integer
        Dim RepNum As Integer

        ErrNum = 0
        blnSuccess = True

        ' Sensitivities need a solved task with BalBas of at most 1 and a non-zero SLV.nSP;
        ' otherwise the function returns 0 with ErrNum 110.
        If BDT.BalBas > 1 Or Not BDT.Solved Then
            ErrNum = 110
            Exit Function
        End If

        If SLV.nSP = 0 Then
            ErrNum = 110
            Exit Function
        End If

        On Error GoTo LError

        ' Part(1) is the dependent variable's type and Part(2) its ID. Part(3) is read only for
        ' types "C" and "NR". Part(4) to Part(6) hold the independent variable in the same layout.
        VarTP = Part(1)
        VarID = Val(Part(2))
        VarTemp = 0
        VarPres = 0
        If VarTP = "C" Then VarTemp = Val(Part(3))
        If VarTP = "NR" Then VarPres = Val(Part(3))

        VarPos1 = GetDependParPos(VarTP, VarID, VarTemp, VarPres)

        ' This exit happens before any global is replaced, so nothing needs restoring.
        If IsEQZero(SLV.SY(VarPos1)) Then ErrNum = 110 : Exit Function

        ' BDT, BDT_Solv and SLV are saved, and BDT is replaced by a copy of BDT_Anal for the
        ' analysis; the block at LError restores all three.
        B = CloneObj(M02_Declar.BDT)
        B_Sol = CloneObj(BDT_Solv)
        S = CloneObj(SLV)
        BDT = CloneObj(BDT_Anal)

        Dim F_Unit As String = ""
        If VarTemp <> 0 Then
            'dependent variable is component (Conc_unit)
            F_Unit = BDT.U.Conc
        Else
            F_Unit = GetVarUnit(VarTP, VarID)
        End If

        fact = GetVarFact(VarTP, VarID, "", 0)

        ' Variables of types S, HF, MF and M are also scaled by the task's StockFact.
        If VarTP = "S" OrElse VarTP = "HF" _
        OrElse VarTP = "MF" OrElse VarTP = "M" Then fact *= BDT.StockFact

        VarPos = -1
        ' Only a return of -1 leads to reading the independent variable; any other return leaves
        ' VarPos at -1 and the result at 0.
        Dim res As Integer = AnalSen2(VarPos1, RepNum, F_Unit, fact, Vzaj)
        If res = -1 Then
            VarTP = Part(4)
            VarID = Val(Part(5))
            VarTemp = 0
            VarPres = 0
            If VarTP = "C" Then VarTemp = Val(Part(6))
            If VarTP = "NR" Then VarPres = Val(Part(6))
            VarPos = GetIndependParPos(VarTP, VarID, VarTemp, VarPres, Vzaj)
        End If

        If VarPos > -1 Then
            ' Column 1 of the matching Vzaj row holds the sensitivity as text; text that does not
            ' parse yields 0, which then counts as failure.
            If Not IsAppDbl(Vzaj(VarPos, 1), dblRes) Then dblRes = 0
        End If

' Both normal and error paths reach this block, so the saved globals are always put back before
' returning.
LError:

        ErrNum = Err.Number
        Select Case ErrNum
            Case 5, 6, 11    'pri vypoctu vraci prot. hodnota obvykle extended error
                ErrNum = -ErrNum
        End Select

        BDT = CloneObj(B)
        BDT_Solv = CloneObj(B_Sol)
        SLV = CloneObj(S)

        blnSuccess = ((ErrNum = 0) And IsNonZero(dblRes))
        Return dblRes

    End Function

    ''' <summary>
    ''' Evaluates a formula through PutValues and returns the text result in strVal, which is empty
    ''' on any error or message. When Title is non-empty, the value or the error is also shown in a
    ''' message box. BDT is saved at the start and restored at the end.
    ''' </summary>
    Public Sub CalculateUDE(ByVal Title As String,
                            ByVal strName As String,
                            ByVal strFormula As String,
                            ByVal blnModel As Boolean,
                            ByVal blnInput As Boolean,
                            ByRef strVal As String,
                            Optional ByVal ShowErrorOnly As Boolean = False,
                            Optional ByRef ErrNum As Integer = 0)

        Dim strMsg As String
        Dim strTitle As String = ""
        Dim ErrMess As String
        Dim B As New TypeBDT
        B = CloneObj(BDT)

        ErrNum = 0

        BasicUnitFactors(BDT.U.Flow, BDT.U.Conc, BDT.U.Temp, BDT.U.Pres,
                            BDT.U.Wetn, BDT.U.Heat, BDT.U.Leng, BDT.U.Dens, BDT.U.Visc, BDT.U.Volu, BDT.U.Spen)

        strFormula = OdstranBileZnaky(strFormula)
        strFormula = ConvertReferences(strFormula, True)

        ' StockFact is forced to 1 on the working BDT; the restore at the end brings back the
        ' caller's factor.
        BDT.StockFact = 1  'by default!

        If Not BDT.Solved Then PrepareOutV()

        '*************** v-vstupni strFormula zamenuje za vystup (pokud mozno=promennou:V) v-vystup: res hodnota nebo  ***
        'kod chyby, ErrMess=text(pokud nebyla vyhodnocena na hodnotu; Replace se provadi od nejznacejsich, aby se neprepsali

        ErrMess = ""
        strVal = PutValues(strFormula, True, blnModel, blnInput, ErrNum, ErrMess)

        If ErrNum <> 0 OrElse ErrMess <> "" Then strVal = ""

        ' An empty Title evaluates silently, and ShowErrorOnly suppresses only the success box.
        If Title <> "" Then     'zobrazime uzivateli

            strTitle = Title & " " & strName & ":"
            If ErrNum = 0 AndAlso ErrMess = "" Then

                If Not ShowErrorOnly Then
                    strMsg = Msg(226, -1) & " = " & strVal   'hodnota 
                    MsgBox(strMsg, MsgBoxStyle.Information, strTitle)
                End If

            Else    'doslo k problemu

                ' The error box shows the error number alone, the message alone, or both,
                ' depending on which of ErrNum and ErrMess are set.
                If ErrMess = "" Then
                    strMsg = Msg(1303, -1) & " #" & ErrNum
                    MsgBox(strMsg, MsgBoxStyle.Critical, strTitle)
                Else
                    If ErrNum = 0 Then
                        MsgBox(ErrMess, MsgBoxStyle.Critical, strTitle)
                    Else
                        strMsg = Msg(806, -1) & " #" & ErrNum & vbNewLine &
                            Msg(807, -1) & " " & ErrMess
                        MsgBox(strMsg, MsgBoxStyle.Critical, strTitle)
                    End If
                End If

            End If
        End If

        BDT = CloneObj(B)

    End Sub

    ''' <summary>
    ''' Sorts Part and PartDbl together by ascending PartDbl from index FirstItem upward, using a
    ''' DataView over a two-column DataTable. Returns True only if at least one item was sorted; an
    ''' exception returns False.
    ''' </summary>
    Public Function VectorsOrdered(ByRef Part() As String, ByRef PartDbl() As Double, Optional ByVal FirstItem As Integer = 1) As Boolean

        Dim nVals As Integer = 0
        Dim i As Integer
        Dim dt As New DataTable("dt")
        Dim dr As DataRow
        Dim sort As DataView
        Dim nItems As Integer

        Try

            dt.Columns.Add("Word", GetType(String))
            dt.Columns.Add("Length", GetType(Double))

            For i = FirstItem To UBound(Part, 1)

                dr = dt.NewRow
                dr("Word") = Part(i)
                dr("Length") = PartDbl(i)
                dt.Rows.Add(dr)

            Next

            sort = New DataView(dt)
            sort.Sort = "Length ASC"
            ' ReDim without Preserve resets the entries below FirstItem. Example: FirstItem 1 and
            ' arrays 0..3 give 3 rows and nItems 3; index 0 comes back as Nothing and 0.
            nItems = sort.Count - 1 + FirstItem
            ReDim Part(nItems)
            ReDim PartDbl(nItems)
            For i = FirstItem To UBound(PartDbl)
                Part(i) = sort(i - FirstItem).Item(0).ToString
                PartDbl(i) = CDbl(sort(i - FirstItem).Item(1))
            Next
            nVals = sort.Count
            dt.Clear()

        Catch ex As Exception
            nVals = -1
        End Try

        Return (nVals > 0)

    End Function

    ''' <summary>
    ''' Builds a throwaway task with one component and a node named ENVIRON. It adds one measured
    ''' variable of type VarTP per entry from 1 to UBound(Tag), using Value and MErr, plus equations
    ''' that force each variable equal to the first, then runs RunBase. Only Tag's upper bound is
    ''' used; its contents are not read. The caller's state is restored on every exit.
    ''' </summary>
    Public Sub SolveFakeTask(ByVal VarTP As String,
                             ByVal SetNonM As Integer,
                             ByVal Tag() As String,
                             ByVal Value() As Double,
                             ByVal MErr() As Double,
                             ByRef Status As Y,
                             ByRef dblRecVal As Y)

        Dim i As Integer
        Dim VarPos As Integer
        Dim nInc As Integer
        Dim MVal, MEr, MEr2 As Double
        Dim ResStatus As Integer
        Dim VarID As String = ""
        ' Every piece of global state this routine changes is captured here and written back at
        ' LError.
        Dim TaskChanged As Boolean = TSK.TaskChanged
        Dim W As TypeWRK = CloneObj(WRK)
        Dim B As TypeBDT = CloneObj(BDT)
        Dim H As TypeBDT = CloneObj(BDT_Hist)
        Dim Bs As TypeBDT = CloneObj(BDT_Solv)
        Dim G As TypeGUI = CloneObj(GUI)
        Dim bNoSaving As Boolean
        Dim bAutoMode As Boolean

        On Error GoTo LError

        InitReconVariables()
        InitSolverVariables()

        BDT.BalTime2 = ""
        BDT.BalStep = 60
        DefaultUnits()
        BDT.Desc = "___Fake"
        BDT.C.n = 1
        UpdateArrays()

        FreeName("C", BDT.C.ID(1))
        TaskCFG_Defaults()
        RedimPresGUI(CFG.IncidMax, CFG.FractMax)

        BDT.Node.ID(0) = "ENVIRON"

        ' Component type "C" is handled as "X".
        If VarTP = "C" Then VarTP = "X"

        nInc = UBound(Tag)
        SetVarCount(VarTP, nInc)
        UpdateArrays()

        For i = 1 To nInc
            FreeName(VarTP, VarID)
            SetVarID(VarTP, i, 0, VarID)
            MVal = Value(i)
            MEr = MErr(i)
            SetValType(VarTP, i, 0, "M")
            SetVarInpValue(VarTP, i, 0, MVal)
            SetVarError(VarTP, i, 0, MEr)
        Next i

        ' SetNonM selects one variable (1-based) to make non-measured; 0 or less keeps all
        ' measured.
        If SetNonM > 0 Then  'make one val in the vector as non-measured!
            SetValType(VarTP, SetNonM, 0, "N")
        End If

        BDT.UDE.n = nInc - 1
        RedimPresUDE(BDT.UDE.n)
        For i = 1 To BDT.UDE.n
            BDT.UDE.Used(i) = 1
            BDT.UDE.ID(i) = GetFreeName2("UDE", BDT.UDE.ID, i)
        Next
        VarPos = 1
        ' Each equation subtracts variable k from variable 1; for three variables this gives v1 -
        ' v2 and v1 - v3.
        For i = 2 To BDT.UDE.n + 1
            VarPos = VarPos + 1
            BDT.UDE.Body(i - 1) = GetVarForUDE(VarTP, Str(1)) & "-" & GetVarForUDE(VarTP, Str(VarPos))
        Next i

        ' Saving and preprocessing are switched off and automatic mode is switched on for the run;
        ' the previous saving and mode flags are kept for restoring.
        bNoSaving = G_NoSaving
        bAutoMode = TSK.AutoMode
        G_NoSaving = True
        G_NoPreproc = True
        TSK.AutoMode = True

        SLV.UzivVyp = 1
        SLV.BilTep = 0
        SLV.BilKin = 0
        SLV.HydrVyp = 0

        ResStatus = RunBase(0, Nothing, Nothing, Nothing, 0)

        If ResStatus = 0 Then

            VarPos = 1
            ' The reconciled value is taken from the first variable still marked measured, or from
            ' variable 1 if none is.
            For i = 1 To nInc
                If Left(GetValType(VarTP, i, 0), 1) = M02_Declar.ValTP.M Then
                    VarPos = i
                    Exit For
                End If
            Next i

            Status = GetMinQ()

            ' Status and dblRecVal are written only when RunBase returns 0; dblRecVal is written
            ' only when the GetMinQ status is at most 1000.
            If IsLEZero(Status - 1000) Then
                dblRecVal = GetVarOutValue(VarTP, VarPos, 0)
                MEr = GetVarError(VarTP, VarPos, 0)
                MEr2 = GetVarAErr(VarTP, VarPos, 0)
            End If

        End If

' The normal path falls into this block as well, so the restore runs after both success and
' errors.
LError:

        G_NoSaving = bNoSaving
        G_NoPreproc = False
        TSK.AutoMode = bAutoMode
        TSK.TaskChanged = TaskChanged
        WRK = W
        BDT = B
        BDT_Hist = H
        BDT_Solv = Bs
        GUI = G
        WRK = CloneObj(W)
        BDT = CloneObj(B)
        BDT_Hist = CloneObj(H)
        BDT_Solv = CloneObj(Bs)
        GUI = CloneObj(G)

    End Sub

    ''' <summary>
    ''' Computes average, min, max and SD over PartDbl from index 1, and sorts Part with PartDbl in
    ''' place. nVals is UBound(PartDbl), the number of values from index 1. If sorting fails, the
    ''' median stays equal to the average.
    ''' </summary>
    Public Sub VectorCharacteristics(ByRef Part() As String, ByRef PartDbl() As Double, ByRef dblAvg As Double,
                                     ByRef dblMin As Double,
                                     ByRef dblMax As Double,
                                     ByRef dblMed As Double,
                                     ByRef dblSD As Double)

        Dim nVals As Integer
        dblAvg = GetVectAvg(1, PartDbl, 0)
        dblMin = GetVectMin(1, PartDbl, 0)
        dblMax = GetVectMax(1, PartDbl, 0)
        dblSD = GetVectSD(1, PartDbl, 0)
        nVals = UBound(PartDbl)
        dblMed = dblAvg
        If VectorsOrdered(Part, PartDbl, 1) Then   'calculate median:
            ' Example: with 4 values the median is the mean of sorted items 2 and 3; with 5 values
            ' it is item 3.
            If (nVals \ 2) * 2 = nVals Then
                dblMed = (PartDbl(nVals \ 2) + PartDbl(nVals \ 2 + 1)) / 2
            Else
                dblMed = PartDbl(nVals \ 2 + 1)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Compares the standardized distances of min and max from the average with the critical value
    ''' from GetGrubbs_05(nVals). At most the larger deviation is flagged, and both flags can stay
    ''' set only when the two distances are equal. Returns True if either flag is set.
    ''' </summary>
    Public Function GrubbsTest(ByVal nVals As Integer, ByVal dblAvg As Double,
                               ByVal dblMin As Double,
                               ByVal dblMax As Double,
                               ByVal dblSD As Double,
                               Optional ByRef blnGrubbs1 As Boolean = False,
                               Optional ByRef blnGrubbsN As Boolean = False) As Boolean

        Dim blnGrub As Boolean
        Dim dblGrub1 As Double
        Dim dblGrubN As Double
        Dim dblGrub05 As Double

        ' A zero SD returns False and leaves both flags as the caller passed them.
        If IsEQZero(dblSD) Then
            Return False
        End If

        ' Example: average 10, min 4, max 13, SD 2 gives 3 and 1.5; with a critical value of 2.5
        ' only blnGrubbs1 is True.
        dblGrub1 = (dblAvg - dblMin) / dblSD
        dblGrubN = (dblMax - dblAvg) / dblSD
        dblGrub05 = GetGrubbs_05(nVals)
        blnGrubbs1 = dblGrub1 > dblGrub05
        blnGrubbsN = dblGrubN > dblGrub05
        If dblGrub1 > dblGrubN Then blnGrubbsN = False
        If dblGrubN > dblGrub1 Then blnGrubbs1 = False

        blnGrub = blnGrubbs1 Or blnGrubbsN

        Return blnGrub

    End Function


End Module
End Namespace
