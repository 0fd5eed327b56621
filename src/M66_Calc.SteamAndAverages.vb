' Expands bracketed function codes inside formula text into numbers and evaluates the arithmetic
' that results. Each Put* routine finds one marker such as [IEE(...)], [AVG(...)], [AVGT(...)] or
' [XPS<...>], splits its arguments, computes a value with steam-property or tag-averaging
' routines, and splices it back in as "(value)", leaving plain arithmetic that PutValues3 can
' evaluate. GetIEE runs AnalyzeSteam on the inlet and outlet codes, gets the isentropic outlet
' state from IdealOutParams, and stores it through SetT2ID and SetX2ID. The module flags
' L_InputVals, L_ArgsToBasic and L_VarsToBasic choose which values are read and which unit
' conversions apply.
Imports Torlafen.Net.M44_ASME97

Namespace Torlafen.Net
Partial Module M66_Calc

    ''' <summary>
    ''' Evaluates a formula whose variables are already replaced by numbers. It returns 0 on any
    ''' failure and reports the reason through ErrNum: -12 for empty text, -11 for an infinite
    ''' result, -5 for NaN. The text is passed ByVal, so the caller's copy keeps any "**" it
    ''' contained.
    ''' </summary>
    Public Function PutValues3(strFormWithValues As String, ByRef ErrNum As Integer, ByRef strErrMess As String) As Double
        Dim ind As Integer

        ' With G_UseOldPuts set, the older evaluator does all the work, and the error message and
        ' number are cleared first.
        If G_UseOldPuts Then
            strErrMess = ""
            ErrNum = 0
            PutValues3 = PutValues33(strFormWithValues, ErrNum)
            Exit Function
        End If

        If strFormWithValues = "" Then
            ErrNum = -12
            PutValues3 = 0
            Exit Function
        End If
        '----
        'Substitute ^ instead of ** if any
        ind = InStr(strFormWithValues, "**")
        Do While ind <> 0
            ' The Mid statement overwrites in place, and "^ " has the same length as "**", so the
            ' positions in the text do not shift. For example, "2**3" becomes "2^ 3", and the
            ' search then runs again for the next occurrence.
            Mid(strFormWithValues, ind, 2) = "^ "
            ind = InStr(strFormWithValues, "**")
        Loop
        '*****************************************
        Try
            Dim Value As Double = EvaluateExpression(strFormWithValues)

            ' Taking the absolute value lets one test catch both positive and negative infinity.
            If Math.Abs(Value).Equals(Double.PositiveInfinity) Then
                ErrNum = -11
                Value = 0
            End If
            ' Double.Equals treats NaN as equal to NaN, so this test works where the = operator
            ' would always be False.
            If Value.Equals(Double.NaN) Then
                ErrNum = -5
                Value = 0
            End If
            PutValues3 = Value

        Catch ex As Exception
            strErrMess = ex.Message
            ' ErrNum is ByRef. If it already holds 5, 6 or 11 when the exception arrives, it is
            ' turned negative to match the negative codes used above.
            If ErrNum = 5 Then ErrNum = -ErrNum
            If ErrNum = 6 Then ErrNum = -ErrNum
            If ErrNum = 11 Then ErrNum = -ErrNum

            PutValues3 = 0  'Default value
        End Try

    End Function


    ''' <summary>
    ''' Replaces an [IEE(H1;H2;T2ID;X2ID)] marker with "(efficiency)" computed by GetIEE. Text
    ''' without the marker is returned unchanged.
    ''' </summary>
    Public Function PutIEE(strCode As String, blnInputVals As Boolean) As String

        Dim strSubstIn, strNomVal As String
        Dim intStart, intEnd As Integer  'In strCode

        strSubstIn = GetSubstring(strCode, "[IEE(", ")]", intStart, intEnd)

        If strSubstIn = "" Then Return strCode

        Dim arrWords() As String = {}
        LineDemount(strSubstIn, arrWords, ";", "")
        ' Growing the array to index 4 means arguments 1 to 4 can always be indexed, even when the
        ' marker holds fewer fields. Any missing field becomes Nothing.
        ReDim Preserve arrWords(4)

        ' GetIEE runs with L_InputVals cleared. Afterwards the flag is set to blnInputVals, not
        ' back to whatever it held before.
        L_InputVals = False
        Dim NomValue As Double = GetIEE(arrWords(1), arrWords(2), arrWords(3), arrWords(4), 20)
        ' Str always writes a period as the decimal point and adds a leading space to non-negative
        ' numbers, which Trim removes, so the spliced number parses regardless of culture.
        strNomVal = Trim(Str(NomValue))
        L_InputVals = blnInputVals

        ' Keeps the text before intStart and after intEnd and puts the parenthesised value between
        ' them. For example, "A+[IEE(a;b;c;d)]*2" with value 80 becomes "A+(80)*2".
        PutIEE = Left(strCode, intStart - 1) & "(" & strNomVal & ")" & Mid(strCode, intEnd + 1)

    End Function


    ''' <summary>
    ''' Splits an AVGT argument string on ":" into source ID, tag list, unit, error code and last
    ''' field. ReDim Preserve to 5 makes every field indexable, and a missing trailing field comes
    ''' back as Nothing, which VB string comparison treats as equal to "".
    ''' </summary>
    Public Sub BreakupAVGT(strCodeAVGT As String, ByRef SrcID As String, ByRef Tags As String, ByRef MUnit As String, ByRef MErr As String, ByRef MLast As String)

        MErr = ""
        MLast = ""
        Dim arrWords() As String = {}
        LineDemount2(strCodeAVGT, arrWords, ":", "[]")
        ReDim Preserve arrWords(5)
        SrcID = arrWords(1)
        Tags = arrWords(2)
        MUnit = arrWords(3)
        MErr = arrWords(4)
        MLast = arrWords(5)
    End Sub

    ''' <summary>
    ''' Replaces an [AVG(...)] marker with an average of the listed variables. Entries start at
    ''' index 1, and arrID, arrVals and arrErrs are sized to match.
    ''' </summary>
    Public Function PutAVG(strCode As String, blnInputVals As Boolean) As String

        Dim strSubstIn, strNomVal, strLeft, strRight As String
        Dim intStart, intEnd As Integer  'In strCode
        Dim ArgsAVG() As String = {}
        Dim ArgsVarPos() As Integer = {}
        Dim ArgsBalPos() As Integer = {}
        Dim ArgsVarName() As String = {}
        Dim ArgsDpZero(,) As String = {}
        Dim TotTags, DpTags, nTags As Integer
        Dim NomValue, Status As Double
        Dim arrID(), arrVals(), arrErrs() As String

        strSubstIn = GetSubstring(strCode, "[AVG(", ")]", intStart, intEnd)
        If strSubstIn = "" Then Return strCode

        LineDemount(strSubstIn, ArgsAVG, ";", "")
        DemountVars(ArgsAVG, ArgsVarName, ArgsVarPos, ArgsBalPos)
        nTags = UBound(ArgsAVG)
        ReDim arrID(nTags), arrVals(nTags), arrErrs(nTags)

        DpTags = 0
        For TotTags = 1 To nTags
            arrID(TotTags) = GetVarID(ArgsVarName(TotTags), ArgsVarPos(TotTags), 0)
            arrVals(TotTags) = Trim(Str(GetVarInpValue(ArgsVarName(TotTags), ArgsVarPos(TotTags), ArgsBalPos(TotTags))))  'Input value
            arrErrs(TotTags) = Trim(Str(GetVarError(ArgsVarName(TotTags), ArgsVarPos(TotTags), ArgsBalPos(TotTags))))
            ' DpTags counts tags whose error formats as exactly "0". One such tag is enough to
            ' send the whole set to TestedTagAverage, which receives no error array.
            If arrErrs(TotTags) = "0" Then DpTags += 1
        Next

        If DpTags = 0 Then
            ' The type is taken from the first listed variable's name.
            NomValue = ReconciledTagAverage(ArgsVarName(1), arrID, arrVals, arrErrs, Status, ArgsDpZero)
        Else
            NomValue = TestedTagAverage(ArgsVarName(1), arrID, arrVals, ArgsDpZero)
        End If
        strNomVal = Trim(Str(NomValue))

        strLeft = Left(strCode, intStart - 1)
        strRight = Mid(strCode, intEnd + 1)
        PutAVG = strLeft & "(" & strNomVal & ")" & strRight

    End Function

    ''' <summary>
    ''' Replaces an [AVGT(source:tags:unit:error:last)] marker with an average of values imported
    ''' from a data source at the balance time. Only tags that return a numeric value are averaged.
    ''' All accepted tags share the marker's error code as their reliability.
    ''' </summary>
    Public Function PutAVGT(strCode As String) As String

        Dim strSubstIn, strNomVal, strLeft, strRight, strBadCodeAVGT, strGoodCodeList, strGoodCodeList2, strDwC, strBadDesc As String
        Dim sngErrCode As Single
        Dim i, j As Integer  'In strCode / Including Data Accessor
        Dim ArgsTrend() As String = {}
        Dim intStart, intEnd, nTot, nGood, intOrdDwC, intSrc, TrendUnitLen As Integer  'In strCode
        Dim NomValue, CompValue, Status As Double
        Dim strUnit, strDwV, strID, strValueStr, strSourceID As String
        Dim arrValues() As String = {}
        Dim arrData() As String = {}
        Dim arrReliab() As String = {}
        Dim Back2Table As Boolean
        Dim dtIniTrend As DateTime
        Dim strErrDesc, strListOfValues, strListOfErrs, strListOfComps As String
        Dim arrList As ArrayList
        Dim blnImportedVal As Boolean
        Dim strSourceDescValue As String

        strSubstIn = GetSubstring(strCode, "[AVGT(", ")]", intStart, intEnd)
        If strSubstIn = "" Then Return strCode

        Dim strErrLog As String = ""
        Dim strGoodCodeTmp As String = ""

        BreakupAVGT(strSubstIn, strSourceID, strDwV, strUnit, strBadCodeAVGT, strGoodCodeTmp)

        LineDemount(strDwV, ArgsTrend, ";", "")
        ' A last field of "L" (any case) sets DoList, which is passed on to IsValueImported.
        Dim DoList As Boolean = UCase(strGoodCodeTmp) = "L"

        ' The source table is read only when it is empty, so later calls reuse it.
        If src.n = 0 Then ReadSources("", "")
        If src.ID IsNot Nothing Then
            intSrc = GetItemPosition(1, strSourceID, src.ID)
            strSourceDescValue = src.ID(intSrc)
        End If

        ' Only the first 16 characters of the balance time string are used as the time to look up.
        dtIniTrend = GetWinDateTime(Left(BDT.BalTime2, 16), False)

        Dim strVarType As String = GetVarType(strUnit, "")

        LineDemount(strDwV, ArgsTrend, ";", "")

        nGood = 0 : nTot = UBound(ArgsTrend)
        ' Element 0 is a placeholder. Accepted tags fill indexes 1 to nGood, which the ReDim
        ' Preserve below grows one at a time.
        ReDim arrValues(0), arrData(0), arrReliab(0)

        For i = 1 To nTot  'Each arg must be DwC
            strID = ArgsTrend(i)

            If src.src IsNot Nothing Then
                blnImportedVal = IsValueImported(intSrc, strID, dtIniTrend, DoList, False, "AVG", strValueStr, Nothing)
            Else
                blnImportedVal = False
            End If

            If blnImportedVal Then
                ' A value that imports but does not parse as a number is skipped and produces no
                ' message.
                If IsAppDbl(strValueStr, CompValue) Then
                    ' Converts the imported number to task units for the unit named in the marker.
                    CompValue = RecalcToTaskUnits(strVarType, strUnit, CompValue, 0)
                    nGood = nGood + 1
                    ReDim Preserve arrValues(nGood), arrData(nGood), arrReliab(nGood)
                    arrValues(nGood) = strID
                    arrData(nGood) = Str(CompValue)
                    arrReliab(nGood) = strBadCodeAVGT
                End If
            Else
                ' Only values that could not be imported are reported as outliers, under the
                ' current UDE identifier.
                strErrDesc = Msg(1611, -1)  'NoImpData
                OutlierMessage(G_UdeID, "", strID, "", strErrDesc)
                'Cannot obtain value for Diag Details
            End If
        Next

        Dim arrDpTags(,) As String = {}
        strLeft = Left(strCode, intStart - 1)
        strRight = Mid(strCode, intEnd + 1)
        strCode = ""

        ' 8E+29 is placed when no value is accepted. It is the same value IdealOutParams gives its
        ' outputs before computing them.
        strNomVal = Trim(Str(8E+29))

        If nGood > 0 Then
            ' A non-empty error code selects the reconciled average, and an empty one selects the
            ' tested average.
            If strBadCodeAVGT <> "" Then
                NomValue = ReconciledTagAverage(strVarType, arrValues, arrData, arrReliab, Status, arrDpTags)
            Else
                NomValue = TestedTagAverage(strVarType, arrValues, arrData, arrDpTags)
            End If
            strNomVal = Trim(Str(NomValue))
        Else
            OutlierMessage(G_UdeID, strSourceDescValue, "", "", Msg(235, -1))
            'AVGT no accepted data
        End If

        PutAVGT = strLeft & "(" & strNomVal & ")" & strRight

    End Function

    ''' <summary>
    ''' Replaces [XPS&lt;pressurePos:secondPos&gt;] with the XPSxN result computed from two input
    ''' variables. The pressure goes in Pa when L_ArgsToBasic is set. Unless L_VarsToBasic is set,
    ''' the result is converted from "%/100" to the balance wetness unit.
    ''' </summary>
    Function PutXPS(strCode As String) As String

        Dim strSubstIn, strXPS, strPSArg, strNomVal, strLeft, strRight As String
        Dim intStart, intEnd As Integer  'In strCode
        Dim PresPos, XPos As Integer
        Dim Pres, XPres As Double

        strSubstIn = GetSubstring(strCode, "[XPS<", ">]", intStart, intEnd)
        If strSubstIn = "" Then Return strCode

        Dim arrWords() As String = {}
        LineDemount(strSubstIn, arrWords, ":", "")

        ' Val reads only the leading digits of each field, so a field like "12abc" gives 12 and a
        ' non-numeric field gives 0.
        PresPos = Val(arrWords(1)) : XPos = Val(arrWords(2))
        Pres = GetVarValue("P", PresPos, 0, L_InputVals)  'Input value
        XPres = GetVarValue("X", XPos, 0, L_InputVals)  'Input value
        If L_ArgsToBasic Then Pres = RecalcP(BDT.U.Pres, "PA", Pres)

        Dim dblT As Double = 0
        Dim CritPoint As Boolean = False
        Dim Xn = XPSxN(Pres, XPres, dblT, CritPoint)
        If Not L_VarsToBasic Then Xn = RecalcX("%/100", BDT.U.Wetn, Xn)
        strXPS = Trim(Str(Xn))

        strLeft = Left(strCode, intStart - 1)
        strRight = Mid(strCode, intEnd + 1)
        PutXPS = strLeft & "(" & strXPS & ")" & strRight

    End Function

    ''' <summary>
    ''' Works like PutXPS but calls TPSxN. Unless L_VarsToBasic is set, the result is converted from
    ''' kelvin to the balance temperature unit.
    ''' </summary>
    Function PutTPS(strCode As String) As String

        Dim strSubstIn, strTPS, strPSArg, strNomVal, strLeft, strRight As String
        Dim intStart, intEnd As Integer  'In strCode
        Dim PresPos, TPos As Integer
        Dim Pres, TPres As Double

        strSubstIn = GetSubstring(strCode, "[TPS<", ">]", intStart, intEnd)
        If strSubstIn = "" Then Return strCode

        Dim arrWords() As String = {}
        LineDemount(strSubstIn, arrWords, ":", "")

        PresPos = Val(arrWords(1)) : TPos = Val(arrWords(2))
        Pres = GetVarValue("P", PresPos, 0, L_InputVals)  'Input value
        TPres = GetVarValue("X", TPos, 0, L_InputVals)  'Input value
        If L_ArgsToBasic Then Pres = RecalcP(BDT.U.Pres, "PA", Pres)

        Dim dblX As Double = 0
        Dim CritPoint As Boolean = False
        Dim Temp = TPSxN(Pres, TPres, dblX, CritPoint)
        If Not L_VarsToBasic Then Temp = RecalcT("K", BDT.U.Temp, Temp)
        strTPS = Trim(Str(Temp))

        strLeft = Left(strCode, intStart - 1)
        strRight = Mid(strCode, intEnd + 1)
        PutTPS = strLeft & "(" & strTPS & ")" & strRight

    End Function

    ''' <summary>
    ''' Works like PutXPS but calls HPSxN. Unless L_VarsToBasic is set, the result is converted from
    ''' the base specific-enthalpy unit to the balance unit.
    ''' </summary>
    Function PutHPS(strCode As String) As String

        Dim strSubstIn, strHPS, strPSArg, strNomVal, strLeft, strRight As String
        Dim intStart, intEnd As Integer  'In strCode
        Dim PresPos, XPos As Integer
        Dim Pres, XPres As Double

        strSubstIn = GetSubstring(strCode, "[HPS<", ">]", intStart, intEnd)
        If strSubstIn = "" Then Return strCode

        Dim arrWords() As String = {}
        LineDemount(strSubstIn, arrWords, ":", "")

        PresPos = Val(arrWords(1)) : XPos = Val(arrWords(2))
        Pres = GetVarValue("P", PresPos, 0, L_InputVals)  'Input value
        XPres = GetVarValue("X", XPos, 0, L_InputVals)  'Input value
        If L_ArgsToBasic Then Pres = RecalcP(BDT.U.Pres, "PA", Pres)

        Dim CritPoint As Boolean = False
        Dim Enth = HPSxN(Pres, XPres, CritPoint)
        If Not L_VarsToBasic Then Enth = RecalcSE(BaseUnit("SE"), BDT.U.Spen, Enth)
        strHPS = Trim(Str(Enth))

        strLeft = Left(strCode, intStart - 1)
        strRight = Mid(strCode, intEnd + 1)
        PutHPS = strLeft & "(" & strHPS & ")" & strRight

    End Function

    ''' <summary>
    ''' Returns the efficiency as a percentage, -1 when either state cannot be classified or lies in
    ''' region 3, and -1 as well when an exception occurs. The ideal outlet state uses the inlet
    ''' entropy at the outlet pressure.
    ''' </summary>
    Public Function GetIEE(H1code As String, H2code As String, T2IDcode As String, X2IDcode As String, Optional nIter As Integer = 20) As Double

        Dim T2ID, X2ID As Double
        Dim H2ID As Double = 8E+29
        Dim CError As Boolean
        Dim intReg1, intReg2 As Integer
        Dim TW1, PW1, XW1, HW1, HLW1, HVW1, SW1, SLW1, SVW1 As Double
        Dim TW2, PW2, XW2, HW2, HLW2, HVW2, SW2, SLW2, SVW2 As Double
        Dim FunPosU1, TPosU1, PPosU1, WPosU1, FunPosU2, TPosU2, PPosU2, WPosU2 As Integer

        Dim IEE As Double = -1


        Try
            'IEE(H1;H2;T2ID;X2ID)
            AnalyzeSteam(H1code, intReg1, TW1, PW1, XW1, HW1, HLW1, HVW1, SW1, SLW1, SVW1, FunPosU1, TPosU1, PPosU1, WPosU1)  'H1
            ' An inlet in regions 1, 2 or 4 is accepted and falls through.
            Select Case intReg1
                Case -1
                    Return IEE  'IEE = -1
                Case SteamRegion.Region1
                Case SteamRegion.Region2
                Case SteamRegion.Region3
                    Return IEE
                Case SteamRegion.Region4
            End Select

            AnalyzeSteam(H2code, intReg2, TW2, PW2, XW2, HW2, HLW2, HVW2, SW2, SLW2, SVW2, FunPosU2, TPosU2, PPosU2, WPosU2)  'H2
            Select Case intReg2
                Case -1
                    Return IEE  'IEE = -1
                Case SteamRegion.Region3
                    Return IEE
            End Select

            ' Gets the isentropic outlet temperature, wetness and enthalpy from the inlet entropy
            ' SW1 and the outlet pressure PW2.
            IdealOutParams(intReg2, SW1, SVW2, SLW2, PW2, T2ID, X2ID, H2ID, CError)

            If Not L_VarsToBasic Then
                ' Only positive results are converted to display units, so values of zero or below
                ' stay as they are.
                If IsGTZero(T2ID) Then T2ID = RecalcVAL(T2ID, uFactT, uRefT, False)
                If IsGTZero(X2ID) Then X2ID = RecalcVAL(X2ID, uFactX, 0, False)
            End If

            ' Each setter writes only when its code starts with its own letter ("[T<" or "[X<").
            ' Calling both setters with both codes stores the values whichever way round the two
            ' codes were given.
            SetT2ID(T2IDcode, T2ID) 'To save last Ideal value in bal table
            SetX2ID(X2IDcode, X2ID) 'To save last Ideal value in bal table
            SetT2ID(X2IDcode, T2ID) 'To save last Ideal value in bal table
            SetX2ID(T2IDcode, X2ID) 'To save last Ideal value in bal table

            If Not IsValMissing(H2ID) Then
                If IsNonZero(HW1 - H2ID) Then
                    ' For example, HW1=3200, HW2=2800 and H2ID=2700 give 400/500*100 = 80. When
                    ' HW1 equals H2ID, the result stays -1.
                    IEE = (HW1 - HW2) / (HW1 - H2ID) * 100
                End If
            End If

        Catch ex As Exception
            ErrBeep()
        Finally
        End Try
        GetIEE = IEE
    End Function

    ''' <summary>
    ''' Gives the outlet state reached at pressure P2 with entropy S1. Any output that no branch
    ''' sets keeps the 8E+29 it starts with, for example T2ID in the subcooled case and every output
    ''' for region 3. In this module a wetness of 1 marks saturated liquid and 0 marks vapour.
    ''' </summary>
    Public Sub IdealOutParams(Region2 As Integer, ByRef S1 As Double, ByRef SV2 As Double, ByRef SL2 As Double, ByRef P2 As Double, ByRef T2ID As Double, ByRef X2ID As Double, ByRef H2ID As Double, ByRef CError As Boolean)

        T2ID = 8E+29 : X2ID = 8E+29 : H2ID = 8E+29
        CError = False
        Select Case Region2
            Case SteamRegion.Region1
                T2ID = TPS1N(P2, S1)
                X2ID = 1
                H2ID = HPS1N(P2, S1)
            Case SteamRegion.Region2
                ' If S1 is at or above the saturated vapour entropy, the outlet is superheated
                ' vapour. If it lies between the liquid and vapour entropies, the outlet is a
                ' two-phase mixture. Otherwise it is liquid.
                If S1 >= SV2 Then
                    T2ID = TPS2N(P2, S1)
                    X2ID = 0
                    H2ID = HPS2N(P2, S1)
                ElseIf S1 >= SL2 Then
                    T2ID = GetST(0, -1, P2, CError, False, 0)
                    ' For example, SL2=1.0, SV2=7.0 and S1=5.5 give (5.5-7)/(1-7) = 0.25.
                    X2ID = (S1 - SV2) / (SL2 - SV2)
                    H2ID = GetEnthWater(-1, 0, P2, X2ID, 0.0, CError, 0)
                Else
                    X2ID = 1
                    H2ID = HPS1N(P2, S1)
                End If
            Case SteamRegion.Region3
            Case SteamRegion.Region4
                X2ID = (S1 - SV2) / (SL2 - SV2)
                H2ID = GetEnthWater(-1, 0.0, P2, X2ID, 0.0, CError, 0)
                T2ID = GetST(0, -1, P2, CError, False, 0)
        End Select
    End Sub

    ''' <summary>
    ''' Builds an "[F&lt;func:temp:pres:wetn&gt;]" code from the four positions and passes it to
    ''' AnalyzeSteam, discarding the positions that AnalyzeSteam returns.
    ''' </summary>
    Public Sub SteamParams(FuncPos As Integer,
                           TempPos As Integer, PresPos As Integer, WetnPos As Integer,
                           ByRef intReg As Integer,
                           ByRef T As Double, ByRef P As Double, ByRef X As Double,
                         ByRef H As Double, ByRef s As Double,
                         Optional ByRef HL As Double = 0, Optional ByRef HV As Double = 0,
                         Optional ByRef SL As Double = 0, Optional ByRef SV As Double = 0)

        Dim strInput As String
        Dim ep0, ep1, ep2, ep3 As Integer

        strInput = "[F<" & FuncPos & ":" & TempPos & ":" & PresPos & ":" & WetnPos & ">]"
        AnalyzeSteam(strInput, intReg, T, P, X, H, HL, HV, s, SL, SV, ep0, ep1, ep2, ep3)

    End Sub

    ''' <summary>
    ''' Works out the steam region, entropy and enthalpy from the temperature, pressure and wetness
    ''' variables named by position in the code. A position of 0 or below marks that quantity as not
    ''' given. intReg stays -1 when a two-phase state cannot be evaluated.
    ''' </summary>
    Public Sub AnalyzeSteam(EnthCode As String,
                            ByRef intReg As Integer,
                            ByRef T As Double, ByRef P As Double, ByRef X As Double,
                            ByRef H As Double, ByRef HL As Double, ByRef HV As Double, ByRef s As Double,
                            ByRef SL As Double, ByRef SV As Double,
                            ByRef FuncPos As Integer, ByRef TempPos As Integer, ByRef PresPos As Integer, ByRef WetnPos As Integer)
        'Assume units as in BDT.U. and return as in BDT.U.
        Dim Temp, TSat, Pres, PSat3, Wetn, EnthIET, EntroIET As Double
        Dim arrWords() As String
        Dim strSubstIn As String
        Dim blnTFlag, blnPFlag, blnXFlag As Boolean

        ' HL and HV are not reset here. They keep the caller's values unless a branch sets them.
        intReg = -1 : T = 0 : P = 0 : X = 0 : H = 0 : s = 0 : SL = 0 : SV = 0

        strSubstIn = GetSubstring(EnthCode, "<", ">", 0, 0)
        LineDemount(strSubstIn, arrWords, ":", "")
        ' Growing the array to index 4 keeps code with fewer fields indexable, and any missing
        ' position evaluates to 0.
        ReDim Preserve arrWords(4)
        FuncPos = Val(arrWords(1))
        TempPos = Val(arrWords(2))
        PresPos = Val(arrWords(3))
        WetnPos = Val(arrWords(4))

        blnTFlag = TempPos > 0
        blnPFlag = PresPos > 0
        blnXFlag = WetnPos > 0  'If all pos > 0 Then Region 4 & Wetn>0 & Wetn<1

        Temp = GetVarValue("T", TempPos, 0, False)  'Input value
        Pres = GetVarValue("P", PresPos, 0, False)  'Input value
        Wetn = GetVarValue("X", WetnPos, 0, False)  'Input value

        If L_ArgsToBasic Then
            If blnTFlag Then Temp = RecalcT(BDT.U.Temp, "K", Temp)
            If blnPFlag Then Pres = RecalcP(BDT.U.Pres, "PA", Pres)
            If blnXFlag Then Wetn = RecalcX(BDT.U.Wetn, "%/100", Wetn)
        End If

        ' When all three positions are given, wetness counts as given only if it lies strictly
        ' between 0 and 1.
        If blnTFlag And blnPFlag And blnXFlag Then blnXFlag = IsGTZero(Wetn) And IsLTZero(Wetn - 1)

        Dim CritPress As Double
        Dim CritTemp, CritVol, CritZ As Double
        Dim CerrP As Boolean = False

        CritWater(CritTemp, CritPress, CritVol, CritZ, 0.0#)

        ' Two-phase case: the missing temperature or pressure is taken from saturation. The state
        ' is rejected at or above the critical point. Mixture entropy is SL*X + SV*(1-X); for
        ' example, X=0.25, SL=1.3 and SV=7.4 give 0.325 + 5.55 = 5.875.
        If blnXFlag Then  'X Given is Region 4
            If Not blnTFlag Then  'P is given
                TSat = GetST(0, -1, Pres, CerrP, False, 0)
                CerrP = CerrP Or IsGEZero(Pres - CritPress)
                If Not CerrP Then
                    SL = GetEntroWater(-1, 0, Pres, 1.0, CerrP)
                    SV = GetEntroWater(-1, 0, Pres, 0.0, CerrP)
                    EntroIET = SL * Wetn + SV * (1 - Wetn)
                    Temp = TSat
                End If
            ElseIf Not blnPFlag Then  'T is given
                PSat3 = GetSP(0, -2, Temp, CerrP, False, 0)
                CerrP = CerrP Or IsGEZero(Temp - CritTemp)
                If Not CerrP Then
                    SL = GetEntroWater(-2, Temp, 0, 1.0, CerrP)
                    SV = GetEntroWater(-2, Temp, 0, 0.0, CerrP)
                    EntroIET = SL * Wetn + SV * (1 - Wetn)
                    Pres = PSat3
                End If
            Else
                SL = GetEntroWater(-4, Temp, Pres, 1.0, CerrP) 'SL, X=1
                SV = GetEntroWater(-5, Temp, Pres, 0.0, CerrP) 'SV, X=0
            End If

            If Not (CerrP) Then
                EntroIET = SL * Wetn + SV * (1 - Wetn)
                ' Enthalpy is mixed in the same proportions as entropy, with the liquid part from
                ' the region 1 formula and the vapour part from the region 2 formula.
                HL = HPS1N(Pres, SL)
                HV = HPS2N(Pres, SV)
                EnthIET = HL * Wetn + HV * (1 - Wetn)
                intReg = SteamRegion.Region4
            End If

        Else
            ' Below critical pressure, the region comes from comparing the actual temperature with
            ' saturation: below saturation is region 1, at or above it is region 2. Otherwise
            ' RegionASME97 classifies the state directly from temperature and pressure.
            CerrP = CerrP Or IsGEZero(Pres - CritPress)
            If Not (CerrP) Then

                TSat = GetST(0, -1, Pres, CerrP, False, 0)
                PSat3 = GetSP(0, -2, Temp, CerrP, False, 0)

                EntroIET = GetEntroWater(-3, Temp, Pres, 0.0, CerrP)
                SL = GetEntroWater(-1, 0, Pres, 1.0, CerrP)
                SV = GetEntroWater(-1, 0, Pres, 0.0, CerrP)
                HL = GetEnthWater(-1, 0, Pres, 1, 0.0, CerrP, 0)
                HV = GetEnthWater(-1, 0, Pres, 0, 0.0, CerrP, 0)
                Dim DeltaH = GetEntroWater(-2, Temp, 0, 1.0, CerrP)
                Dim DeltaV = GetEntroWater(-2, Temp, 0, 0.0, CerrP)
                If IsGTZero(TSat - Temp) Then
                    intReg = SteamRegion.Region1
                ElseIf IsLEZero(TSat - Temp) Then
                    intReg = SteamRegion.Region2
                Else
                    ErrBeep()
                    intReg = SteamRegion.Region4
                End If
            Else
                intReg = RegionASME97(Temp, Pres, 0.0)  'ASME 97
                If intReg = SteamRegion.Region1 Or intReg = SteamRegion.Region2 Then
                    EnthIET = GetEnthWater(-3, Temp, Pres, 0.0, 0.0, CerrP, 0)
                    EntroIET = GetEntroWater(-3, Temp, Pres, 0.0, CerrP)
                End If
            End If

            ' For regions 1 and 2, enthalpy is recomputed from pressure and entropy, replacing any
            ' value computed above.
            Select Case intReg
                Case SteamRegion.Region1
                    EnthIET = HPS1N(Pres, EntroIET)
                Case SteamRegion.Region2
                    EnthIET = HPS2N(Pres, EntroIET)
                Case SteamRegion.Region3
                    ' 623.15 K is the IAPWS-IF97 temperature where region 3 begins. SL and SV here
                    ' are entropies at that temperature and at the region 2-3 boundary, not
                    ' saturation values.
                    TSat = 623.15   'K
                    SL = GetEntroWater(-3, TSat, Pres, 0.0, CerrP)
                    TSat = Boundary23T(Pres)
                    SV = GetEntroWater(-3, TSat, Pres, 0.0, CerrP)
                    EnthIET = GetEnthWater(-3, Temp, Pres, 0.0, 0.0, CerrP, 0)
                Case SteamRegion.Region4
            End Select
        End If
        T = Temp
        P = Pres
        X = Wetn
        H = EnthIET
        s = EntroIET

    End Sub

    ''' <summary>
    ''' Writes the ideal temperature into both the input and output value of the balance variable
    ''' the code points to, and sets its type to ValTP.f. Nothing is written before the balance is
    ''' solved or when the code names no positive T position.
    ''' </summary>
    Public Sub SetT2ID(T2IDcode As String, dblT2id As Double)
        Dim intTTarg As Integer

        intTTarg = GetIdealTempPos(T2IDcode)
        If intTTarg > 0 Then
            If BDT.Solved Then
                BDT.T.InV(intTTarg) = dblT2id  'In Basic Units.
                BDT.T.OutV(intTTarg) = dblT2id
                BDT.T.Tp(intTTarg) = ValTP.f
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same as SetT2ID, but for the wetness variable named by an "[X&lt;n...&gt;" code.
    ''' </summary>
    Public Sub SetX2ID(X2IDcode As String, dblX2id As Double)
        Dim intXTarg As Integer

        intXTarg = GetIdealWetnPos(X2IDcode)
        If intXTarg > 0 Then
            If BDT.Solved Then
                BDT.X.InV(intXTarg) = dblX2id  'In Basic Units.
                BDT.X.OutV(intXTarg) = dblX2id
                BDT.X.Tp(intXTarg) = ValTP.f
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns the position n from a "[T&lt;n...&gt;" code, or 0 if the code is empty or names
    ''' another variable type. The prefix between "[" and "&lt;" must be exactly "T".
    ''' </summary>
    Public Function GetIdealTempPos(T2IDcode As String) As Integer
        Dim intTTarg As Integer = 0
        Dim T2f As String = UCase(Trim(T2IDcode))
        If T2f <> "" Then
            If GetSubstring(T2IDcode, "[", "<", 0, 0) = "T" Then
                Dim strPosAndName As String = GetSubstring(T2IDcode, "<", ">", 0, 0)
                If strPosAndName <> "" Then
                    ' Val stops at the first character that is not part of a number, so
                    ' "<12:Name>" gives 12.
                    intTTarg = Val(strPosAndName)
                End If
            End If
        End If
        Return intTTarg
    End Function

    ''' <summary>
    ''' Same as GetIdealTempPos, but for "[X&lt;n...&gt;" codes.
    ''' </summary>
    Public Function GetIdealWetnPos(X2IDcode As String) As Integer
        Dim intXTarg As Integer = 0
        Dim X2f As String = UCase(Trim(X2IDcode))
        If X2f <> "" Then
            If GetSubstring(X2IDcode, "[", "<", 0, 0) = "X" Then
                Dim strPosAndName As String = GetSubstring(X2IDcode, "<", ">", 0, 0)
                If strPosAndName <> "" Then
                    intXTarg = Val(strPosAndName)
                End If
            End If
        End If
        Return intXTarg
    End Function

End Module
End Namespace
