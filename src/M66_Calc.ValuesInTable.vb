' Formats one model value as text for a table cell, chosen by a type code strTP and an identifier
' strID. When G_UseOldPuts is set the work goes to PutValues22. Otherwise an identifier without a
' colon is read as one number, and a colon-separated identifier supplies several indices. Most
' type codes route to ModelProperty, TableProperty, GetVarValue or the temperature-difference and
' sensitivity helpers, and ErrNum and Func carry status and the property function name back in the
' branches that set them. Flow and concentration values can be scaled by correction factors, and
' some codes return an empty string when data is missing.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Namespace Torlafen.Net
Partial Module M66_Calc

#Region "Shared Variables"

#End Region

#Region "Put Values in Table"

    ''' <summary>
    ''' Results are built with Trim(Str(...)). Str puts a leading space before non-negative numbers
    ''' and always uses a period as the decimal separator, so 2.5 is stored as "2.5" whatever the
    ''' locale.
    ''' </summary>
    Function PutValues2(ByVal strTP As String, ByVal strID As String, ByRef ErrNum As Integer, Optional ByRef Func As String = "") As String

        ' The legacy path clears ErrNum and Func first, so callers get no function name from it,
        ' and PutValues22 receives only ErrNum.
        If G_UseOldPuts Then
            ErrNum = 0
            Func = ""

            PutValues2 = PutValues22(strTP, strID, ErrNum)

        Else

            Dim StrIdn As String
            Dim Pos, Idn, S, P, StRp, Sw, Cp, Rp, Ph, St, S1, P1, S2, P2 As Integer
            Dim BCon As Boolean
            Dim P1_Var, P2_Var, UnitV, Value As Double
            Dim CS, Symbol As String
            Dim ConcCor As Double
            Dim ConcCor2 As Double

            ' InStr is 1-based and returns 0 when there is no colon, which selects the
            ' single-number form. Any colon sends control to the compound branch further down.
            Pos = InStr(strID, ":")
            If Pos = 0 Then
                ' Val reads the leading number and ignores the rest, so "12" and "12x" both give
                ' 12 and an empty ID gives 0. The same conversion is used for every index below.
                Idn = Val(strID)

                ' Codes that need one index and no extra lookup are matched here. Anything else
                ' falls through to the table prefixes or to a plain variable lookup.
                Select Case strTP

                Case "SP"
                    P = Val(strID)
                    Func = "GETSP"
                    Value = ModelProperty(Func, -2, 0, P, 0, 0, 0, BCon, ErrNum)
                    PutValues2 = Trim(Str(Value))

                Case "SP2"
                    P = Val(strID)
                    Func = "GETSP2"
                    Value = ModelProperty(Func, -2, 0, P, 0, 0, 0, BCon, ErrNum)
                    PutValues2 = Trim(Str(Value))

                Case "ST"
                    St = Val(strID)
                    Func = "GETST"
                    Value = ModelProperty(Func, -1, 0, 0, St, 0, 0, BCon, ErrNum)
                    PutValues2 = Trim(Str(Value))

                Case "MW"
                    Sw = Val(strID)
                    Func = "GETMW"
                    Value = ModelProperty(Func, 0, Sw, 0, 0, 0, 0, BCon, ErrNum)
                    PutValues2 = Trim(Str(Value))

                Case "MWC"
                    ' A zero BDT.C.MW entry triggers one call to ProvideMW and a second check. If
                    ' the entry is still zero the cell is left blank rather than showing 0, and
                    ' ErrNum keeps whatever value the caller passed in.
                    If IsEQZero(BDT.C.MW(Idn)) Then ProvideMW(0)
                    If IsEQZero(BDT.C.MW(Idn)) Then
                        Return ""
                    Else
                        PutValues2 = Trim(Str(BDT.C.MW(Idn)))
                    End If

                Case "P2"
                    ' Both ends of element Idn are found through SN1 and SN2 as node pressures.
                    ' Each is passed through GetVarValue before GetMedianPres combines the two.
                    P1_Var = GetVarValue("P", BDT.Node.Pres(BDT.SN1(Idn)), 0, L_InputVals)
                    P2_Var = GetVarValue("P", BDT.Node.Pres(BDT.SN2(Idn)), 0, L_InputVals)
                    Value = GetMedianPres(P1_Var, P2_Var)
                    PutValues2 = Trim(Str(Value))

                Case Else
                    ' check if Tab Table requested
                    If Left(strTP, 1) = "@" Then
                        ' The rest of strTP after the prefix character is passed as the table
                        ' name. The prefix decides which numeric slot the ID fills: @ and # use
                        ' the second slot, while & and ~ use the first.
                        Rp = Val(strID)
                        Value = TableProperty("@", Mid(strTP, 2), 0, Rp, 0, BCon, ErrNum)
                        PutValues2 = Trim(Str(Value))
                    ElseIf Left(strTP, 1) = "&" Then
                        P = Val(strID)
                        Value = TableProperty("&", Mid(strTP, 2), P, 0, 0, BCon, ErrNum)
                        PutValues2 = Trim(Str(Value))
                    ElseIf Left(strTP, 1) = "~" Then
                        StRp = Val(strID)
                        Value = TableProperty("~", Mid(strTP, 2), StRp, 0, 0, BCon, ErrNum)
                        PutValues2 = Trim(Str(Value))
                    ElseIf Left(strTP, 1) = "#" Then
                        Cp = Val(strID)
                        Value = TableProperty("#", Mid(strTP, 2), 0, Cp, 0, BCon, ErrNum)
                        PutValues2 = Trim(Str(Value))

                    Else
                        Select Case strTP

                        ' Only the S, MF and M codes can get a flow correction, and only when
                        ' L_InputVals is set. CalcFlowCor is given UnitV and BCon, and both are
                        ' read below.
                        Case "S", "MF", "M"

                            ' flow data (if UDE data, no additional correction factor)

                            ' partial mass correction
                            UnitV = 1

                            ' check if additional corection factor exist
                            If L_InputVals Then CalcFlowCor(Idn, UnitV, BCon, L_InputVals, L_ArgsToBasic)

                        ' Other codes use no factor and clear BCon, which has not been set at this
                        ' point.
                        Case Else
                            UnitV = 1
                            BCon = False

                        End Select

                        ' When BCon is set, any factor from CalcFlowCor is discarded and the
                        ' uncorrected value is kept.
                        If BCon Then UnitV = 1

                        ' flow/concentration/composition variable requested.
                        Value = GetVarValue(strTP, Idn, 0, L_InputVals)
                        ' With both L_ArgsToBasic and L_VarsToBasic set, RecalcArgUDE replaces the
                        ' value and StockFact is not applied. Otherwise only S values are divided
                        ' by StockFact, and only when StockFact differs from 1 and the stream
                        ' symbol is not VarTp.M. For example, StockFact 2 turns 10 into 5.
                        If L_ArgsToBasic And L_VarsToBasic Then
                            Value = RecalcArgUDE(strTP, Value, True, Idn)
                        Else
                            If strTP = "S" And IsNonZero(BDT.StockFact - 1) Then
                                CS = GetStrmSymbol(Idn)
                                If CS <> VarTp.M Then Value = Value / BDT.StockFact

                            End If

                        End If

                        ' The flow factor is applied last, so a value of 10 with UnitV 1.2 is
                        ' stored as 12.
                        Value = Value * UnitV

                        ' convert variable to string to be saved in grid
                        PutValues2 = Trim(Str(Value))

                    End If

                End Select

            Else
                ' parts covers the whole identifier, including the leading number. StrIdn is the
                ' text before the first colon and Symbol is everything after it. For "3:7:9", Idn
                ' is 3, Symbol is "7:9" and parts is {"3","7","9"}.
                Dim parts As String() = strID.Split(New Char() {":"c})
                StrIdn = Left(strID, Pos - 1)
                Symbol = Mid(strID, Pos + 1)


                Idn = Val(StrIdn)
                Select Case strTP

                Case "TEQ"

                    ' Compound codes index parts from 0, so parts(0) is the same number as Idn. An
                    ' identifier with too few fields returns an empty string without touching
                    ' ErrNum or Func.
                    If parts.Length < 3 Then Return ""
                    Cp = Val(parts(0))
                    StRp = Val(parts(1))
                    Rp = Val(parts(2))
                    Func = "GETTEQ"
                    ' S and P are never assigned in this branch and stay 0 from their declaration,
                    ' so only Cp, StRp and Rp vary.
                    Value = ModelProperty(Func, S, P, Cp, StRp, Rp, 0, BCon, ErrNum)
                    PutValues2 = Trim(Str(Value))

                Case "PEQ"

                    If parts.Length < 3 Then Return ""
                    Cp = Val(parts(0))
                    StRp = Val(parts(1))
                    Rp = Val(parts(2))
                    Func = "GETPEQ"
                    Value = ModelProperty(Func, S, P, Cp, StRp, Rp, 0, BCon, ErrNum)
                    PutValues2 = Trim(Str(Value))

                Case "STB"

                    If parts.Length < 2 Then Return ""
                    P = Val(parts(0))
                    StRp = Val(parts(1))
                    Func = "GETSTB"
                    ' S, Cp and Rp stay 0 here, so only P and StRp reach ModelProperty.
                    Value = ModelProperty(Func, S, P, Cp, StRp, Rp, 0, BCon, ErrNum)
                    PutValues2 = Trim(Str(Value))

                Case "SPB"

                    If parts.Length < 2 Then Return ""
                    P = Val(parts(0))
                    Cp = Val(parts(1))
                    Func = "GETSPB"
                    ' S, StRp and Rp stay 0 here, so only P and Cp reach ModelProperty.
                    Value = ModelProperty(Func, S, P, Cp, StRp, Rp, 0, BCon, ErrNum)
                    PutValues2 = Trim(Str(Value))

                Case "D"

                    If parts.Length < 5 Then Return ""

                    P = Val(parts(0))
                    S = Val(parts(1))
                    Cp = Val(parts(2))
                    StRp = Val(parts(3))
                    Rp = Val(parts(4))
                    Func = "GETD"
                    Value = ModelProperty(Func, S, P, Cp, StRp, Rp, 0, BCon, ErrNum)
                    PutValues2 = Trim(Str(Value))

                Case "D2"

                    If parts.Length < 5 Then Return ""

                    P = Val(parts(0))
                    ' D2 differs from D in two ways: it forces S to 0, and it reads Ph from the
                    ' second field into the sixth numeric slot of ModelProperty.
                    S = 0
                    Ph = Val(parts(1))
                    Cp = Val(parts(2))
                    StRp = Val(parts(3))
                    Rp = Val(parts(4))
                    Func = "GETD2"
                    Value = ModelProperty(Func, S, P, Cp, StRp, Rp, Ph, BCon, ErrNum)
                    PutValues2 = Trim(Str(Value))

                Case "WD1"

                    If parts.Length < 2 Then Return ""

                    StRp = Val(parts(0))
                    Rp = Val(parts(1))
                    Func = "GETWD1"
                    ' Each WD code passes its own number, 1 to 5, as the first numeric argument
                    ' and fills only the two index slots it reads. The WE codes below follow the
                    ' same pattern.
                    Value = ModelProperty(Func, 1, 0, 0, StRp, Rp, 0, BCon, ErrNum)
                    PutValues2 = Trim(Str(Value))

                Case "WD2"

                    If parts.Length < 2 Then Return ""

                    Cp = Val(parts(0))
                    Rp = Val(parts(1))
                    Func = "GETWD2"
                    Value = ModelProperty(Func, 2, 0, Cp, 0, Rp, 0, BCon, ErrNum)
                    PutValues2 = Trim(Str(Value))

                Case "WD3"

                    If parts.Length < 2 Then Return ""

                    Cp = Val(parts(0))
                    StRp = Val(parts(1))
                    Func = "GETWD3"
                    Value = ModelProperty(Func, 3, 0, Cp, StRp, 0, 0, BCon, ErrNum)
                    PutValues2 = Trim(Str(Value))

                Case "WD4"

                    If parts.Length < 2 Then Return ""

                    Cp = Val(parts(0))
                    StRp = Val(parts(1))
                    Func = "GETWD4"
                    Value = ModelProperty(Func, 4, 0, Cp, StRp, 0, 0, BCon, ErrNum)
                    PutValues2 = Trim(Str(Value))

                Case "WD5"

                    If parts.Length < 2 Then Return ""

                    Cp = Val(parts(0))
                    StRp = Val(parts(1))
                    Func = "GETWD5"
                    Value = ModelProperty(Func, 5, 0, Cp, StRp, 0, 0, BCon, ErrNum)
                    PutValues2 = Trim(Str(Value))

                ' E and NWE are handled identically, and both use GETE.
                Case "E", "NWE"

                    If parts.Length < 5 Then Return ""

                    P = Val(parts(0))
                    S = Val(parts(1))
                    Cp = Val(parts(2))
                    StRp = Val(parts(3))
                    Rp = Val(parts(4))
                    Func = "GETE"
                    Value = ModelProperty(Func, S, P, Cp, StRp, Rp, 0, BCon, ErrNum)
                    PutValues2 = Trim(Str(Value))

                Case "WE1"

                    If parts.Length < 2 Then Return ""

                    StRp = Val(parts(0))
                    Rp = Val(parts(1))
                    Func = "GETWE1"
                    Value = ModelProperty(Func, 1, 0, 0, StRp, Rp, 0, BCon, ErrNum)
                    PutValues2 = Trim(Str(Value))

                Case "WE2"

                    If parts.Length < 2 Then Return ""

                    Cp = Val(parts(0))
                    Rp = Val(parts(1))
                    Func = "GETWE2"
                    Value = ModelProperty(Func, 2, 0, Cp, 0, Rp, 0, BCon, ErrNum)
                    PutValues2 = Trim(Str(Value))

                Case "WE3"

                    If parts.Length < 2 Then Return ""

                    Cp = Val(parts(0))
                    StRp = Val(parts(1))
                    Func = "GETWE3"
                    Value = ModelProperty(Func, 3, 0, Cp, StRp, 0, 0, BCon, ErrNum)
                    PutValues2 = Trim(Str(Value))

                Case "WE4"

                    If parts.Length < 2 Then Return ""

                    Cp = Val(parts(0))
                    StRp = Val(parts(1))
                    Func = "GETWE4"
                    Value = ModelProperty(Func, 4, 0, Cp, StRp, 0, 0, BCon, ErrNum)
                    PutValues2 = Trim(Str(Value))

                Case "WE5"

                    If parts.Length < 2 Then Return ""

                    Cp = Val(parts(0))
                    StRp = Val(parts(1))
                    Func = "GETWE5"
                    Value = ModelProperty(Func, 5, 0, Cp, StRp, 0, 0, BCon, ErrNum)
                    PutValues2 = Trim(Str(Value))

                Case "EM"

                    If parts.Length < 3 Then Return ""

                    S = Val(parts(0))
                    Cp = Val(parts(1))
                    StRp = Val(parts(2))
                    ' EM and F both use GETH. EM leaves Rp at 0, while F reads Rp from a fourth
                    ' field.
                    Func = "GETH"
                    Value = ModelProperty(Func, S, 0, Cp, StRp, 0, 0, BCon, ErrNum)
                    PutValues2 = Trim(Str(Value))

                Case "F"

                    If parts.Length < 4 Then Return ""

                    S = Val(parts(0))
                    Cp = Val(parts(1))
                    StRp = Val(parts(2))
                    Rp = Val(parts(3))
                    Func = "GETH"
                    Value = ModelProperty(Func, S, 0, Cp, StRp, Rp, 0, BCon, ErrNum)
                    PutValues2 = Trim(Str(Value))

                Case "F2"

                    If parts.Length < 5 Then Return ""

                    P = Val(parts(0))
                    S = Val(parts(1))
                    Cp = Val(parts(2))
                    StRp = Val(parts(3))
                    Rp = Val(parts(4))
                    Func = "GETH2"
                    Value = ModelProperty(Func, S, P, Cp, StRp, Rp, 0, BCon, ErrNum)
                    PutValues2 = Trim(Str(Value))

                Case "LMTD", "LMTD2", "AMTD"

                    If parts.Length < 4 Then Return ""

                    ' Resizing to five elements lets parts(4) be read when only four fields were
                    ' given. It also drops any fields past the fifth.
                    ReDim Preserve parts(4)

                    S = Val(parts(0))
                    S1 = Val(parts(1))
                    P1 = Val(parts(2))
                    S2 = Val(parts(3))
                    P2 = Val(parts(4))

                    ' Func reports the type code itself here rather than a GET name.
                    Func = strTP

                    ' AMTD goes to ModelAMTD, and both LMTD codes go to ModelLMTD with the same
                    ' five indices.
                    If strTP = "AMTD" Then
                        Value = ModelAMTD(S, S1, P1, S2, P2, BCon, ErrNum)
                    Else
                        Value = ModelLMTD(S, S1, P1, S2, P2, BCon, ErrNum)
                    End If

                    ' convert value to string to be saved in grid
                    PutValues2 = Trim(Str(Value))

                Case "PSEN"

                    ' parts is passed to LineDemount together with the full strID before ModelSen
                    ' reads it.
                    LineDemount(strID, parts, ":", "")

                    ' The array is then sized to seven elements, so ModelSen gets indices 0 to 6
                    ' and any fields beyond these are dropped.
                    ReDim Preserve parts(6)

                    Value = ModelSen(parts, BCon, ErrNum)

                    ' convert value to string to be saved in grid
                    PutValues2 = Trim(Str(Value))

                Case Else

                    ' In this fallback the text after the first colon is the second index. For
                    ' example, "5:2" reads variable strTP for Idn 5 and index 2.
                    Rp = Val(Symbol)

                    If strTP = "C" Then

                        ' concentration correction factor
                        ConcCor = 1
                        ConcCor2 = 0
                        ' Only C values get a concentration correction, and only when L_InputVals
                        ' is set. The defaults of 1 and 0 leave the value unchanged.
                        If L_InputVals Then CalcConcCor(Idn, Rp, ConcCor, ConcCor2, BCon, L_InputVals, L_ArgsToBasic)

                    Else
                        ConcCor = 1
                        ConcCor2 = 0
                        BCon = False

                    End If

                    ' check bounds
                    If BCon Then
                        ' A set BCon cancels the correction by restoring the neutral 1 and 0.
                        ConcCor = 1
                        ConcCor2 = 0
                    End If

                    Value = GetVarValue(strTP, Idn, Rp, L_InputVals)

                    ' Here there is no StockFact step, unlike the single-number branch.
                    ' RecalcArgUDE is the only adjustment before the correction.
                    If L_ArgsToBasic And L_VarsToBasic Then
                        Value = RecalcArgUDE(strTP, Value, True, Idn)

                    End If

                    ' This is a linear correction applied after any UDE recalc. For example, value
                    ' 2, ConcCor 1.5 and ConcCor2 0.1 give 3.1. With no correction it stays 2.
                    Value = Value * ConcCor + ConcCor2

                    ' convert value to string to be saved in grid
                    PutValues2 = Trim(Str(Value))

                End Select

            End If

        End If


    End Function

#End Region

End Module
End Namespace
