' Derives water and steam properties from recorded values, and turns report cell codes into fetch
' settings. GetRecValuesASME fetches two measured inputs per row through GetRecValues and converts
' them to Kelvin, Pascal or a fraction. It feeds each row to a property routine chosen by the
' prefix of the cell's From text and returns one string per row. DefQueryParams derives aggregate,
' date range and flag settings ByRef from a cell's code. GetRecValuesForTag and GetRecValuesForVar
' take such settings, fetch a two-dimensional array for one tag or variable, or two combined
' through MultiplyArrays, and pass it to GetRecValues2.
Imports VB = Microsoft.VisualBasic
Imports System
Imports System.Data.OleDb
Imports System.Math
Imports System.Runtime.InteropServices
Imports System.Reflection

Namespace Torlafen.Net
Partial Module M92_Report

  ''' <summary>
  ''' Returns one string per row: a property value, a phase name for "PH", or an empty string when
  ''' an input is missing or a routine sets ErrorFlag. ModelPos chooses the input pair: -1 is
  ''' pressure and quality, -2 is temperature and quality, and -3 to -5 are temperature and
  ''' pressure. ModelPos is also passed on to the water property routines. cellRFR is altered during
  ''' the fetches and set back from cellRFR0 before the rows are computed.
  ''' </summary>
  Public Function GetRecValuesASME(ByRef cellRFR As TypeRFR, ModelPos As Integer) As String()
    Dim NR As Integer
    Dim Nrows1 As Integer
    Dim Nrows2 As Integer
    Dim ArrTmp1() As String
    Dim ArrTmp2() As String
    Dim ArrTmpT() As String
    Dim ArrTmpP() As String
    Dim ArrTmpX() As String
    Dim ArrTmpH() As String
    Dim ArrValT() As String
    Dim ArrValP() As String
    Dim ArrValX() As String
    Dim strFN As String
    Dim strFromPCode As String
    Dim strTagCode As String
    Dim strFromTXcode As String
    Dim strToTXcode As String
    Dim Value As Double
    Dim ErrorFlag As Boolean
    Dim NCol As Integer
    Dim TypeCode As String
    Dim NQUT As Integer
    Dim NWet As Integer
    Dim ArrValH() As String
    Dim Enth As Double
    Dim DT As Double
    Dim DP As Double
    Dim dblT As Double
    Dim dblP As Double
    Dim dblQUT As Double
    Dim dbLWet As Double
    Dim dblVapar As Double
    Dim dblDens As Double
    Dim intMedia As Integer
    Dim dblHCap As Double
    Dim dblvisc As Double
    Dim NHHC As Integer
    Dim dblCalor As Double
    Dim dblSP As Double
    Dim dblST As Double
    Dim strStat As String
    Dim NT0 As Integer
    Dim NP0 As Integer
    Dim cellRFRQUT As M92_Report.TypeRFR
    Dim cellRFR0 As M92_Report.TypeRFR
    Dim BegDate As Date
    Dim k As Integer
    Dim buf As String
    Dim NHParm As Integer
    Dim strTT As String
    Dim strHParm As String
    Dim AgrFun As String
    Dim NT As Integer
    Dim NP As Integer
    Dim NX As Integer
    Dim DayCount As Integer
    Dim blnLastVal As Boolean
    Dim blnDaySum As Boolean
    Dim blnHourly As Boolean

    strFN = ""
    strHParm = ""
    strTT = ""
    ReDim ArrValH(-1)
    ReDim ArrTmpT(-1)
    ReDim ArrValT(-1)
    ReDim ArrTmpP(-1)
    ReDim ArrValP(-1)
    ReDim ArrTmpX(-1)
    ReDim ArrValX(-1)
    ' Saved before the Txt and Into prefixes are stripped, so the reset below restores the text
    ' with its prefixes.
    cellRFR0 = cellRFR
    strFN = cellRFR.FN
    ' The second fetch for each input uses this rewritten code, while the raw value fetch uses the
    ' cell's own FN.
    strFN = ReplaceCode(strFN, "A", "L")
    strFN = ReplaceCode(strFN, "X", "L")
    strFN = ReplaceCode(strFN, "N", "L")
    strHParm = "H"
    NX = InStr(cellRFR.From, "|")
    'The list in .From should start with the appropriate Parameter.
    'This may have been ammed with "SP","ST","DP","DT","VA","VE",...
    'The RFR code which should generate a pointer is thus for example:
    'LS and the CP, DH entries in .From
    'Else super/subcooling as per DP/DT or VA/VE are passed to functions GetDensWater(...) and GetEnthWater(...)
    'The function should just return the result.
    If NX > 0 Then strHParm = Left(cellRFR.From, NX - 1)
    ' Only the text after the first pipe in Txt and Into is passed on to GetRecValues; for
    ' example, Txt "CP|T1" becomes "T1".
    NX = InStr(cellRFR.Txt, "|")
    If NX > 0 Then cellRFR.Txt = Mid(cellRFR.Txt, NX + 1)
    NX = InStr(cellRFR.Into, "|")
    If NX > 0 Then cellRFR.Into = Mid(cellRFR.Into, NX + 1)
    ' NT0 and NP0 hold the upper bounds of the first and second raw value arrays, and stay -1 when
    ' a fetch returns no array.
    NT0 = -1
    NP0 = -1
    strTT = "QUT"
    ' Each branch makes two GetRecValues calls per input: one with the cell's own FN and an empty
    ' second argument for the raw values, and one with the rewritten FN and "QUT" for the paired
    ' entries. The first input reads from Txt and the second from Into.
    Select Case ModelPos
      Case -1
        cellRFR.FN = cellRFR0.FN
        cellRFR.From = "P"
        cellRFR.Txt = cellRFR.Txt
        ArrTmpP = GetRecValues(cellRFR, "") 'Overall pressure
        If IsArray(ArrTmpP) Then NT0 = UBound(ArrTmpP)
        cellRFR.FN = strFN
        ArrValP = GetRecValues(cellRFR, strTT)
        cellRFR.FN = cellRFR0.FN
        cellRFR.From = "X"
        cellRFR.Txt = cellRFR.Into
        ArrTmpX = GetRecValues(cellRFR, "") 'Steam Mass Fraction
        If IsArray(ArrTmpX) Then NP0 = UBound(ArrTmpX)
        cellRFR.FN = strFN
        ArrValX = GetRecValues(cellRFR, strTT)
      Case -2
        cellRFR.FN = cellRFR0.FN
        cellRFR.From = "T"
        cellRFR.Txt = cellRFR.Txt
        ArrTmpT = GetRecValues(cellRFR, "") 'Overall Temperature
        If IsArray(ArrTmpT) Then NT0 = UBound(ArrTmpT)
        cellRFR.FN = strFN
        ArrValT = GetRecValues(cellRFR, strTT)
        cellRFR.FN = cellRFR0.FN
        cellRFR.From = "X"
        cellRFR.Txt = cellRFR.Into
        ArrTmpX = GetRecValues(cellRFR, "") 'Steam Mass Fraction
        If IsArray(ArrTmpX) Then NP0 = UBound(ArrTmpX)
        cellRFR.FN = strFN
        ArrValX = GetRecValues(cellRFR, strTT)
      Case -5, -4, -3
        'Model with one node in reality it is two node and we will use -2/-4/-5?
        cellRFR.FN = cellRFR0.FN
        cellRFR.From = "T"
        cellRFR.Txt = cellRFR.Txt
        ArrTmpT = GetRecValues(cellRFR, "") 'Overall Temperature
        If IsArray(ArrTmpT) Then NT0 = UBound(ArrTmpT)
        cellRFR.FN = strFN
        ArrValT = GetRecValues(cellRFR, strTT)
        cellRFR.FN = cellRFR0.FN
        cellRFR.From = "P"
        cellRFR.Txt = cellRFR.Into
        ArrTmpP = GetRecValues(cellRFR, "") 'Overall pressure
        If IsArray(ArrTmpP) Then NP0 = UBound(ArrTmpP)
        cellRFR.FN = strFN
        ArrValP = GetRecValues(cellRFR, strTT)
    End Select
    ' Resets the caller's cellRFR, so the From, FN, Txt and Into changes made above are not left
    ' behind through ByRef.
    cellRFR = cellRFR0
    'Compute results
    'Temperature
    If IsArray(ArrTmpT) Then
      ' Converts temperatures in place. A raw value that parses and has a paired entry is replaced
      ' by GetKelvin's result using that entry; a value that does not parse becomes 8.0E+29.
      NCol = UBound(ArrTmpT)
      ReDim Preserve ArrValT(NCol)
      For i = 0 To NCol
        ' ReDim Preserve pads ArrValT with Nothing, and VB treats Nothing as equal to "", so a
        ' column without a matching entry keeps its raw text unconverted, or 8.0E+29 when that
        ' text does not parse.
        If ArrValT(i) <> "" Then
          If IsAppDbl(ArrTmpT(i), Value) Then
            ArrTmpT(i) = GetKelvin(ArrValT(i), Value, 0, 1)
          Else
            ArrTmpT(i) = 8.0E+29
          End If
        ElseIf Not IsAppDbl(ArrTmpT(i), Value) Then
          ArrTmpT(i) = 8.0E+29
        End If
      Next i
    End If
    'Pressure
    If IsArray(ArrTmpP) Then
      ' Same in-place conversion for pressure, through GetPascal.
      NCol = UBound(ArrTmpP)
      ReDim Preserve ArrValP(NCol)
      For i = 0 To NCol
        If ArrValP(i) <> "" Then
          If IsAppDbl(ArrTmpP(i), Value) Then
            ArrTmpP(i) = GetPascal(ArrValP(i), Value, 0, 1)
          Else
            ArrTmpP(i) = 8.0E+29
          End If
        ElseIf Not IsAppDbl(ArrTmpP(i), Value) Then
          ArrTmpP(i) = 8.0E+29
        End If
      Next
    End If
    'Quality
    If IsArray(ArrTmpX) Then
      ' Same conversion for quality, through GetFraction, which takes one trailing argument
      ' instead of two.
      NCol = UBound(ArrTmpX)
      ReDim Preserve ArrValX(NCol)
      For i = 0 To NCol
        If ArrValX(i) <> "" Then
          If IsAppDbl(ArrTmpX(i), Value) Then
            ArrTmpX(i) = GetFraction(ArrValX(i), Value, 1)
          Else
            ArrTmpX(i) = 8.0E+29
          End If
        ElseIf Not IsAppDbl(ArrTmpX(i), Value) Then
          ArrTmpX(i) = 8.0E+29
        End If
      Next
    End If
    ' GetMinInt of the two upper bounds is used as the last row index.
    NCol = GetMinInt(NT0, NP0)
    ' A negative bound, such as the -1 left by a fetch that returned no array, leaves the function
    ' with Nothing as its result.
    If NCol < 0 Then Exit Function
    ReDim ArrValH(NCol)
    For NR = 0 To NCol
      ' Only the two inputs of the chosen model are read from the arrays, and a missing value in
      ' either one leaves the row's result empty.
      Select Case ModelPos
        Case -1
          dblP = ArrTmpP(NR)
          dblQUT = ArrTmpX(NR)
          ErrorFlag = IsValMissing(dblP) Or IsValMissing(dblQUT)
        Case -2
          dblT = ArrTmpT(NR)
          dblQUT = ArrTmpX(NR)
          ErrorFlag = IsValMissing(dblT) Or IsValMissing(dblQUT)
        Case -5, -4, -3
          dblT = ArrTmpT(NR)
          dblP = ArrTmpP(NR)
          ErrorFlag = IsValMissing(dblT) Or IsValMissing(dblP)
      End Select
      ' Every row starts empty, so a skipped row, a failing routine or an unlisted strHParm yields
      ' "".
      ArrValH(NR) = ""
      If Not ErrorFlag Then
        Select Case strHParm
          Case "H" 'Enthalpy
            ' H and DH share GetEnthWater; DH returns DT, which is passed to the same call,
            ' instead of the enthalpy.
            Enth = GetEnthWater(ModelPos, dblT, dblP, dblQUT, DT, ErrorFlag, 0)
            If Not ErrorFlag Then ArrValH(NR) = CStr(Enth)
          Case "DH"
            Enth = GetEnthWater(ModelPos, dblT, dblP, dblQUT, DT, ErrorFlag, 0)
            If Not ErrorFlag Then ArrValH(NR) = CStr(DT)
          Case "CP" 'Heat Capacity
            dblHCap = GetHCapacWater(ModelPos, dblT, dblP, dblQUT, ErrorFlag)
            If Not ErrorFlag Then ArrValH(NR) = CStr(dblHCap)
          Case "S" 'Entropy
            dblCalor = GetEntroWater(ModelPos, dblT, dblP, dblQUT, ErrorFlag)
            'This is too critical for the integrity of the report, run with errors
            'Output has to be checked for presence of ERR text
            If Not ErrorFlag Then ArrValH(NR) = CStr(dblCalor)
          Case "D" 'Density
            dblDens = GetDensWater(ModelPos, dblT, dblP, dblQUT, DP, ErrorFlag)
            If Not ErrorFlag Then ArrValH(NR) = CStr(dblDens)
          Case "X"
            ' D and X share GetDensWater; X returns DP, which is passed to that call, instead of
            ' the density.
            dblDens = GetDensWater(ModelPos, dblT, dblP, dblQUT, DP, ErrorFlag)
            If Not ErrorFlag Then ArrValH(NR) = CStr(DP)
          Case "DV" ' Dynamic viscosity
            dblvisc = GetViscWater(ModelPos, dblT, dblP, dblQUT, DP, dblDens, ErrorFlag)
            If Not ErrorFlag Then ArrValH(NR) = CStr(dblvisc)
          Case "KV" ' Kinematic viscosity
            ' Kinematic viscosity is the dynamic viscosity divided by dblDens after the call; for
            ' example, 0.001 over 1000 gives 1E-06. Rows where dblDens is not above zero stay
            ' empty.
            dblvisc = GetViscWater(ModelPos, dblT, dblP, dblQUT, DP, dblDens, ErrorFlag)
            If Not ErrorFlag Then
              If IsGTZero(dblDens) Then ArrValH(NR) = CStr(dblvisc / dblDens)
            End If
          Case "SP"
            ' SP is computed from temperature alone and ST from pressure alone, with fixed
            ' arguments rather than ModelPos.
            dblSP = GetSP(0, -2, dblT, ErrorFlag, False, 0)
            If Not ErrorFlag Then ArrValH(NR) = CStr(dblSP)
          Case "ST"
            dblST = GetST(0, -1, dblP, ErrorFlag, False, 0)
            If Not ErrorFlag Then ArrValH(NR) = CStr(dblST)
          Case "PH"
            'Get Phase in eqautions with two unknown variables results in missing values (MVAL)
            dblDens = GetDensWater(ModelPos, dblT, dblP, dblQUT, DP, ErrorFlag)
            If Not ErrorFlag Then
              ' Phase comes from DP: missing gives Unknown, at or below 0 gives Steam, at or above
              ' 1 gives Water, and anything between gives Mixed, so DP 0.3 gives Mixed. Water
              ' becomes Ice when dblT lies strictly between 41.17 and 273.15, for example 260.
              If IsValMissing(DP) Then
                TypeCode = "Unknown"
              ElseIf IsLEZero(DP) Then
                TypeCode = "Steam"
              ElseIf IsGEZero(DP - 1) Then
                TypeCode = "Water"
                If 41.17 < dblT And dblT < 273.15 Then TypeCode = "Ice"
              Else
                TypeCode = "Mixed"
              End If
              ArrValH(NR) = TypeCode
            End If
        End Select
      End If
    Next NR
    GetRecValuesASME = ArrValH
  End Function

  ''' <summary>
  ''' Fills the ByRef settings from the cell's code in FN, resetting every output first, so incoming
  ''' values are ignored. Codes are matched with Like, where ? is one character and * any run, and
  ''' the first matching branch of each chain wins. For example, "RML24" drops "24" and sets
  ''' blnHourly, then matches "R?L*" for a last-value snapshot with no aggregate, keeping BegDate at
  ''' G_PeriodEnd and DayCount at 1.
  ''' </summary>
  Sub DefQueryParams(ByRef cellRFR As TypeRFR, ByRef AgrFun As String, ByRef blnLastVal As Boolean, ByRef BegDate As Date, ByRef DayCount As Integer, ByRef blnDaySum As Boolean, ByRef blnHourly As Boolean)
    Dim ValCol As String
    Dim strRFCode As String
    Dim strFnc As String
    Dim NUnits As Integer
    Dim NChars As Integer
    Dim k As Integer

    AgrFun = "AVG"
    blnLastVal = False
    BegDate = G_PeriodEnd
    DayCount = 1
    blnDaySum = False
    blnHourly = False
    strRFCode = UCase(Trim(cellRFR.FN))
    ' Type "R" takes the value column from Txt and any other type from tag; only its pipe matters,
    ' in the last step.
    If cellRFR.Type = "R" Then ValCol = cellRFR.Txt Else ValCol = cellRFR.tag
    'First check for hourly
    If Right(strRFCode, 2) = "24" Then
      ' The trailing "24" is removed before pattern matching, so the tests below see "RPX" rather
      ' than "RPX24".
      strRFCode = Left(strRFCode, Len(strRFCode) - 2)
      blnHourly = True
    End If
    ' Aggregate chain: RS, or L in the third position (fifth after a two-character prefix), gives
    ' a snapshot with no aggregate. X gives MAX, N gives MIN, and anything else gives AVG. RS is
    ' tested first, so "RSX" is a snapshot rather than MAX.
    If strRFCode Like "RS*" Then
      'Weekly, Monthly or Daily Snapshot
      AgrFun = ""
      blnLastVal = True
    ElseIf strRFCode Like "R?L*" Then
      'Weekly, Monthly or Daily Snapshot
      AgrFun = ""
      blnLastVal = True
    ElseIf strRFCode Like "??R?L*" Then
      'Weekly, Monthly or Daily Snapshot
      AgrFun = ""
      blnLastVal = True
    ElseIf strRFCode Like "R?X*" Then
      AgrFun = "MAX"
    ElseIf strRFCode Like "??R?X*" Then
      AgrFun = "MAX"
    ElseIf strRFCode Like "R?N*" Then
      AgrFun = "MIN"
    ElseIf strRFCode Like "??R?N*" Then
      AgrFun = "MIN"
    Else
      AgrFun = "AVG"
    End If
    ' Date chain: RP, ??RP and ??RD span the period from G_PeriodStart for G_PeriodLen days. RSO
    ' starts the day before the period start, and RSC1 the day before the period end. RSC1 must
    ' precede RSC, which would also match it and leave BegDate at G_PeriodEnd.
    If strRFCode Like "RP*" Then
      BegDate = G_PeriodStart
      DayCount = G_PeriodLen
    ElseIf strRFCode Like "??RP*" Then
      BegDate = G_PeriodStart
      DayCount = G_PeriodLen
    ElseIf strRFCode Like "??RD*" Then
      BegDate = G_PeriodStart
      DayCount = G_PeriodLen
    ElseIf strRFCode Like "RSO*" Then
      BegDate = DateAdd(DateInterval.Day, -1, G_PeriodStart)
    ElseIf strRFCode Like "RSC1*" Then
      BegDate = DateAdd(DateInterval.Day, -1, G_PeriodEnd)
    ElseIf strRFCode Like "RSC*" Then
      BegDate = G_PeriodEnd
    End If
    ' S in the third position, or the fifth after a two-character prefix, sets daily sums
    ' independently of the aggregate chain, so "RMS" keeps AVG and also sets blnDaySum.
    If strRFCode Like "R?S*" Then
      blnDaySum = True
    ElseIf strRFCode Like "??R?S*" Then
      blnDaySum = True
    End If
    ' Tested last, so it overrides the code: a pipe in the value column forces hourly averages
    ' without a snapshot. BegDate, DayCount and blnDaySum keep what the code set.
    If InStr(ValCol, "|") > 0 Then
      AgrFun = "AVG"
      blnLastVal = False
      blnHourly = True
    End If
  End Sub

  ''' <summary>
  ''' A tag with two non-empty parts around a pipe fetches both parts and combines them with
  ''' MultiplyArrays, using the split operator and limit. blnSuccess set True by a fetch means
  ''' data came back; the function returns Nothing when it ends False.
  ''' </summary>
  Function GetRecValuesForTag(strTag As String, AgrFun As String, ValCol As String, BegDate As Date, DayCount As Integer, blnLastVal As Boolean, blnDaySum As Boolean, blnHourly As Boolean) As String()
    Dim StrmArr1(-1, -1) As String
    Dim StrmArr2(-1, -1) As String
    Dim StrmArr3(-1, -1) As String
    Dim StrmArr4(-1) As String
    Dim blnSuccess As Boolean
    Dim strName1 As String = ""
    Dim strName2 As String = ""
    Dim strOpsgn As String = ""
    Dim dblLimit2 As Double

    ' SplitText yields two names, an operator and a limit from strTag; when either name comes back
    ' empty, the whole tag text is fetched as one tag below.
    SplitText("|", strTag, strName1, strName2, strOpsgn, dblLimit2)
    If strName1 <> "" And strName2 <> "" Then
      StrmArr2 = GetRecValueArrayForTag(strName1, BegDate, DayCount, blnLastVal, AgrFun, ValCol, blnDaySum, blnHourly, blnSuccess)
      ' The second part is fetched only after the first succeeds, and blnSuccess is reused, so its
      ' final state is that of the last fetch.
      If blnSuccess Then
        StrmArr3 = GetRecValueArrayForTag(strName2, BegDate, DayCount, blnLastVal, AgrFun, ValCol, blnDaySum, blnHourly, blnSuccess)
        If blnSuccess Then StrmArr1 = MultiplyArrays(StrmArr2, StrmArr3, strOpsgn, dblLimit2)
      End If
    Else
      StrmArr1 = GetRecValueArrayForTag(strTag, BegDate, DayCount, blnLastVal, AgrFun, ValCol, blnDaySum, blnHourly, blnSuccess)
    End If
    If Not blnSuccess Then Exit Function
    ' GetRecValues2 turns the fetched two-dimensional array into the one-dimensional result, using
    ' the same date range and hourly flag.
    StrmArr4 = GetRecValues2(BegDate, DayCount, blnHourly, StrmArr1)
    GetRecValuesForTag = StrmArr4
  End Function

  ''' <summary>
  ''' Resolves a variable, or a pipe-joined pair, to positions with GetVarPos and fetches values
  ''' through GetRecValueArrayForVar. A pair is combined with MultiplyArrays, and the result goes
  ''' through GetRecValues2. VarTP and CompID may also carry pipe-separated parts, one per variable.
  ''' </summary>
  Function GetRecValuesForVar(VarID As String, VarTP As String, CompID As String, AgrFun As String, ValCol As String, BegDate As Date, DayCount As Integer, blnLastVal As Boolean, blnDaySum As Boolean, blnHourly As Boolean) As String()
    Dim NrVar As Integer
    Dim StrmArr1(-1, -1) As String
    Dim StrmArr2(-1, -1) As String
    Dim StrmArr3(-1, -1) As String
    Dim StrmArr4(-1) As String
    Dim blnSuccess As Boolean
    Dim strVar1_id As String = ""
    Dim strVar2_id As String = ""
    Dim strComp1_id As String = ""
    Dim strComp2_id As String = ""
    Dim strCompTP1 As String = ""
    Dim strCompTP2 As String = ""
    Dim strDataRow1 As String = ""
    Dim strDataRow2 As String = ""
    Dim strOpsgn As String = ""
    Dim dblLimit2 As Double
    Dim NC As Integer
    Dim NCO As Integer
    Dim NV As Integer
    Dim NVO As Integer
    Dim ValCol1 As String = ""
    Dim ValCol2 As String = ""
    Dim ValColO As String = ""
    Dim VarTPO As String = ""
    Dim VarTPOO As String = ""
    Dim dataRowO As String = ""
    Dim dataRow1 As String = ""
    Dim dataRow2 As String = ""

    NrVar = 0
    ValColO = ValCol
    ValCol1 = ValCol
    ValCol2 = ValCol
    VarTPO = VarTP
    ' Only the split of VarID supplies the operator and limit; the splits of VarTP and CompID give
    ' just a type and a component per variable.
    SplitText("|", VarID, strVar1_id, strVar2_id, strOpsgn, dblLimit2)
    '20180706
    SplitText("|", VarTP, strCompTP1, strCompTP2, "", 0)
    SplitText("|", CompID, strComp1_id, strComp2_id, "", 0)
    If strVar1_id <> "" And strVar2_id <> "" Then
      ' When both split parts of VarTP, or of CompID, come back empty, the whole text serves both
      ' variables; for example, VarTP "S" with VarID "A|B" gives type "S" to each.
      If strCompTP1 = "" And strCompTP2 = "" Then
        strCompTP1 = VarTP
        strCompTP2 = VarTP
      End If
      If strComp1_id = "" And strComp2_id = "" Then
        strComp1_id = CompID
        strComp2_id = CompID
      End If
      ' Types N, NR and RE look up the variable as "N" and the component as "R" and read the RVAL
      ' column. Other types look up the variable under their own type. Given a component with a
      ' positive position, the type is switched to the variable's stream symbol. NC stays 0 when
      ' no component is given.
      If strCompTP1 = "N" OrElse strCompTP1 = "NR" OrElse strCompTP1 = "RE" Then
        NV = GetVarPos("N", strVar1_id, "")
        NC = GetVarPos("R", strComp1_id, "")
        ValCol1 = "RVAL"
        dataRow1 = "RE"
      Else
        NV = GetVarPos(strCompTP1, strVar1_id, "")
        If strComp1_id <> "" Then
          NC = GetVarPos("C", "", strComp1_id)
          If NC > 0 Then
            strCompTP1 = GetStrmSymbol(NV)
          End If
          dataRow1 = "C"
        End If
      End If
      If strCompTP2 = "N" OrElse strCompTP2 = "NR" OrElse strCompTP2 = "RE" Then
        NVO = GetVarPos("N", strVar2_id, "")
        NCO = GetVarPos("R", strComp2_id, "")
        ValCol2 = "RVAL"
        dataRow2 = "RE"
      Else
        NVO = GetVarPos(strCompTP2, strVar2_id, "")
        If strComp2_id <> "" Then
          NCO = GetVarPos("C", "", strComp2_id)
          If NCO > 0 Then
            strCompTP2 = GetStrmSymbol(NVO)
          End If
          dataRow2 = "C"
        End If
      End If
    Else 'No compound parameter
      ' A single variable follows the same lookup rules, using the undivided VarID, VarTP and
      ' CompID; the possibly replaced VarTP is what the fetch below receives.
      Select Case VarTP
        Case "N", "NR", "RE"
          NV = GetVarPos("N", VarID, "")
          NC = GetVarPos("R", CompID, "")
          ValColO = "RVAL"
          VarTPO = "RE"
        Case Else
          NV = GetVarPos(VarTP, VarID, "")
          If CompID <> "" Then
            NC = GetVarPos("C", "", CompID)
            If NC > 0 Then
              VarTP = GetStrmSymbol(NV)
            End If
            VarTPO = "C"
          End If
      End Select
    End If
    If strVar1_id <> "" And strVar2_id <> "" Then
      ' Each side is fetched with its own position, component, value column and type, and the
      ' second only after the first succeeds.
      StrmArr2 = GetRecValueArrayForVar(NV, NC, BegDate, DayCount, AgrFun, ValCol1, strCompTP1, blnLastVal, blnDaySum, blnHourly, blnSuccess)
      If blnSuccess Then
        StrmArr3 = GetRecValueArrayForVar(NVO, NCO, BegDate, DayCount, AgrFun, ValCol2, strCompTP2, blnLastVal, blnDaySum, blnHourly, blnSuccess)
        If blnSuccess Then StrmArr1 = MultiplyArrays(StrmArr2, StrmArr3, strOpsgn, dblLimit2)
      End If
    Else
      StrmArr1 = GetRecValueArrayForVar(NV, NC, BegDate, DayCount, AgrFun, ValColO, VarTP, blnLastVal, blnDaySum, blnHourly, blnSuccess)
    End If
    ' Returns Nothing unless the last fetch set blnSuccess True.
    If Not blnSuccess Then Exit Function
    StrmArr4 = GetRecValues2(BegDate, DayCount, blnHourly, StrmArr1)
    GetRecValuesForVar = StrmArr4
  End Function

End Module
End Namespace
