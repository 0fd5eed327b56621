Namespace Torlafen.Net
Partial Module M54_Import
    'Returns True if the value dblVal (the data value in the input table)
    'normally corresponds to a missing value code
    Public Function IsValMissing(ByVal dblVal As Double) As Boolean
        ' Zero is never a missing code, so it returns False before the comparison.
        If dblVal = 0 Then Return False
        ' The missing code is 8*10^29; the difference from it is passed to IsEQZero.
        Return IsEQZero(dblVal - 8 * 10 ^ 29)
    End Function
    'Returns True if the value dblVal (the data value in the input table)
    'normally corresponds to a nonmeasured variable
    Public Function IsValNonmeasured(ByVal dblVal As Double) As Boolean
        Dim dblLogVal As Double
        Dim dblLogValMis As Double
        Const EpsRatio As Double = 0.000001

        ' Zero must return here because Math.Log(0) gives negative infinity.
        If dblVal = 0 Then Return False
        Dim RetVal As Boolean = False

        ' This is the base-10 logarithm of the magnitude, so the sign is ignored and -9*10^29 also
        ' counts as nonmeasured.
        dblLogVal = Math.Log(Math.Abs(dblVal)) / Math.Log(10.0)
        dblLogValMis = Math.Log(Math.Abs(9 * 10 ^ 29)) / Math.Log(10.0)

        'First check that both values have the same exponent
        If Fix(dblLogVal) <> Fix(dblLogValMis) Then Return False

        ' The tolerance scales with the exponent. For example, log10(9*10^29) is about 29.95 and
        ' Fix gives 29, so the tolerance is 0.000001*10^29 = 10^23. Values within 10^23 of 9*10^29
        ' match.
        Return Math.Abs(Math.Abs(dblVal) - Math.Abs(9 * 10 ^ 29)) < EpsRatio * Math.Pow(10.0, Fix(dblLogValMis))

    End Function
    'Returns the unit of the variable of type VarTP (VarPos is the position
    'of the variable)
    Public Function GetVarUnit(VarTP As String, Optional VarPos As Integer = 0) As String
        GetVarUnit = ""
        Dim Temp As String = ""

        Select Case VarTP

            Case "S"
                ' EnS is tested before StS, so a stream with both flags set gets the heat flow
                ' unit.
                If BDT.EnS(VarPos) = 1 Then
                    GetVarUnit = GetHFlowUnit(BDT.U.Flow, BDT.U.Heat)
                ElseIf BDT.StS(VarPos) = 1 Then
                    GetVarUnit = GetStreamUnit("M", BDT.FlowBas(VarPos), False)
                Else
                    GetVarUnit = GetStreamUnit("MF", BDT.FlowBas(VarPos), False)
                End If

            Case "MF"
                GetVarUnit = GetStreamUnit("MF", BDT.FlowBas(VarPos), False)
            Case "HF"
                GetVarUnit = GetHFlowUnit(BDT.U.Flow, BDT.U.Heat)
            Case "M"
                GetVarUnit = GetStreamUnit("M", BDT.FlowBas(VarPos), False)
            Case "C"
                GetVarUnit = BDT.U.Conc
            Case "T"
                GetVarUnit = BDT.U.Temp
            Case "P"
                GetVarUnit = BDT.U.Pres
            Case "X"
                GetVarUnit = BDT.U.Wetn
            Case "EPS"
                GetVarUnit = BDT.U.Leng
            Case "V"
                Temp = GetAuxBaseUt(VarPos, "", GetVarUnit, "")
                GetVarUnit = Temp
                GetVarUnit = AuxUnitFromDesc2(BDT.A.ID(VarPos), "[1]", True)
            Case "L"
                GetVarUnit = BDT.U.Leng
            Case "A"
                GetVarUnit = BDT.U.Leng & "^2"
            Case "D"
                GetVarUnit = BDT.U.Dens
            Case "DV"
                GetVarUnit = BDT.U.Visc
            Case "Q"
                GetVarUnit = GetHFlowUnit(BDT.U.Flow, BDT.U.Heat)
            Case "HTC"
                GetVarUnit = GetHtcUnit(BDT.U.Heat, BDT.U.Flow, BDT.U.Leng, BDT.U.Temp)
            Case "NR", "RE"
                GetVarUnit = GetRExtentUnit(BDT.U.Flow)
            Case "RH"
                GetVarUnit = BDT.U.Heat
            Case "SE"
                GetVarUnit = BDT.U.Spen
            Case "CP"
                GetVarUnit = GetSHeatUnit(BDT.U.Spen, BDT.U.Temp)
            Case "QMIN"
                GetVarUnit = "1"
            Case "CHI"
                GetVarUnit = "1"
            Case "IT"
                GetVarUnit = "1"
            Case "STAT"
                GetVarUnit = "1"
            Case "FREE"
                GetVarUnit = "1"
            Case "RED"
                GetVarUnit = "1"
            Case "UO"
                GetVarUnit = "1"
            Case "VARI"
                GetVarUnit = "1"
            Case "QMIN2"
                GetVarUnit = "1"
            Case "INDEP"
                GetVarUnit = "1"
            Case "IMB"
                ' IMB, and any type not listed, returns an empty unit.
                GetVarUnit = ""
        End Select

    End Function
    'Returns the variable units for pre-processing tasks (streams and auxiliary
    'variables use the position VarPos, all other types use the unit of the task)
    Public Function GetVarListUnit(VarTP As String, VarPos As Integer) As String
        GetVarListUnit = ""

        Select Case VarTP
            Case "S"
                ' If both EnS and StS are above zero, no branch matches and the result stays
                ' empty.
                If BDT.EnS(VarPos) = 0 And BDT.StS(VarPos) = 0 Then
                    GetVarListUnit = GetStreamUnit("MF", BDT.FlowBas(VarPos), True)
                    ' When FlowBas is 3, message 2110 is appended in parentheses.
                    If BDT.FlowBas(VarPos) = 3 Then GetVarListUnit &= "(" & Msg(2110, -1) & ")"
                ElseIf BDT.EnS(VarPos) > 0 And BDT.StS(VarPos) = 0 Then
                    GetVarListUnit = GetShortUnitJ(GetStreamUnit("HF", -1, True))
                ElseIf BDT.EnS(VarPos) = 0 And BDT.StS(VarPos) > 0 Then
                    GetVarListUnit = GetStreamUnit("M", BDT.FlowBas(VarPos), True)
                    If BDT.FlowBas(VarPos) = 3 Then GetVarListUnit &= "(" & Msg(2110, -1) & ")"
                End If
            Case "V"
                GetVarListUnit = AuxUnitFromDesc2(BDT.A.ID(VarPos), "", False)
            Case Else
                ' All other types take the task unit from PAR.VarTP, not from the VarTP argument.
                GetVarListUnit = GetTaskUnit(PAR.VarTP, True)
        End Select

    End Function

    'Extracts the parts of the X-Recon reference ImpRef ("Source:Tag[Unit]MinVal[MasterTag]").
    'The source is returned in SrcID, the tag in MTag and the unit in MUnit (TaskUt if no unit
    'or "*" is given). MinVal receives the minimum value and LastVal is "L" if a letter follows it.
    'Any bracketed master tag is returned in MasterTag. If IgnoreUnit is True, the unit
    'need not be given in [ ].
    Public Sub IMP_Unpack(ImpRef As String, TaskUt As String, ByRef SrcID As String, ByRef MTag As String,
                          ByRef MUnit As String, ByRef MinVal As String, ByRef LastVal As String,
                          ByRef MasterTag As String, Optional ByVal IgnoreUnit As Boolean = False)
        Dim ImpRef2 As String = ""
        Dim Temp As String = ""
        Dim Temp2 As String = ""
        Dim MQual As String = ""
        Dim MQual2 As String = ""
        Dim Cnd As String = ""
        Dim MyTag As String = ""

        ' All outputs are cleared first, so every early exit leaves them empty.
        SrcID = ""
        MTag = ""
        MUnit = ""
        MinVal = ""
        LastVal = ""
        MasterTag = ""

        'Remove leading and trailing blanks
        ImpRef2 = Trim(ImpRef)
        If ImpRef2 = "" Then Exit Sub

        'Reference must contain a ":" and a "[" to separate source from refercence
        If InStr(ImpRef2, ":") = 0 Then Exit Sub
        ' With IgnoreUnit the "[" is optional, but the ":" is always required.
        If InStr(ImpRef2, "[") = 0 And Not IgnoreUnit Then Exit Sub

        'Separate source from reference
        LineSplitting(ImpRef2, ":", Temp, Temp2)
        ' Both the source and the tag must be non-empty.
        If Temp = "" Or Temp2 = "" Then Exit Sub
        ' The source is upper-cased, but the tag keeps its case.
        Temp = UCase(Temp)

        LineSplitting(Temp2, "[", Temp2, MQual)
        If Temp2 = "" Then Exit Sub

        'If no qualifier is specified, exit
        If MQual = "" And Not IgnoreUnit Then Exit Sub

        'Separate unit from other qualifiers
        LineSplitting(MQual, "]", MQual, MQual2)

        'If no unit is specified use the system default unit
        If MQual = "" Then MQual = TaskUt
        ' Upper-casing happens after the default is applied, so TaskUt is upper-cased too.
        MQual = UCase(MQual)

        'If reference contains no other qualifier, add a dummy "[]"
        If InStr(MQual2, "[") = 0 Then MQual2 &= "[]"

        'Include any square [ ] in MasterTag
        MyTag = GetSubstring(MQual2, "[", "]", 0, 0)
        If MyTag <> "" Then MyTag = "[" & MyTag & "]"

        'Remove square brackets from MQual2
        LineSplitting(MQual2, "[", MQual2, "")

        'Extract other parameters
        Cnd = ""
        ' One trailing letter sets LastVal to "L" and is stripped. For example, "5L" gives MinVal
        ' "5" and LastVal "L".
        If UCase(Right(MQual2, 1)) Like "[A-Z]" Then
            Cnd = "L"
            MQual2 = Left(MQual2, Len(MQual2) - 1)
        End If
        ' A minimum that IsAppDbl rejects is returned as empty.
        If Not IsAppDbl(MQual2, 0) Then MQual2 = ""

        ' A unit starting with "*" is replaced by the task unit.
        If Left(MQual, 1) = "*" Then MQual = UCase(TaskUt)

        SrcID = Temp
        MTag = Temp2
        MUnit = MQual
        MinVal = MQual2
        LastVal = Cnd
        MasterTag = ConvertReferences(MyTag, False)
    End Sub

    'Extracts the parts of an export reference ExpRef ("Tag[Unit]"): the tag in ETag and the unit in
    'EUnit (TaskUt if no unit or "*" is given). Without IgnoreUnit a reference without "[" gives nothing.
    Public Sub EXP_Unpack(ExpRef As String, TaskUt As String, ByRef ETag As String, ByRef EUnit As String,
                          Optional ByVal IgnoreUnit As Boolean = False)
        Dim Temp As String = "", MQual As String = ""
        ETag = ""
        EUnit = ""
        Dim ExpRef2 As String = Trim(ExpRef & "")
        If ExpRef2 = "" Then Exit Sub
        If InStr(ExpRef2, "[") = 0 And Not IgnoreUnit Then Exit Sub
        LineSplitting(ExpRef2, "[", Temp, MQual)
        If Temp = "" Then Exit Sub
        LineSplitting(MQual, "]", MQual, "")
        If MQual = "" Or Left(MQual, 1) = "*" Then MQual = TaskUt
        ETag = Temp
        EUnit = UCase(MQual)
    End Sub
    'Returns current value of the variable VarTP (position within BDT.VT matrix
    'is specified in Idx; component ID is specified in Idx2)
    Public Function GetVarValue(VarTP As String, Idx As Integer, Optional Idx2 As Integer = 0,
                                Optional InputVals As Boolean = False) As Double
        ' InputVals selects the input table instead of the current output value.
        If InputVals Then
            GetVarValue = GetVarInpValue(VarTP, Idx, Idx2)
        Else
            GetVarValue = GetVarOutValue(VarTP, Idx, Idx2)
        End If

    End Function

    'Returns current input value of the variable VarTP (position within BDT.VT matrix
    'is specified in Idx; component ID is specified in Idx2)
    Public Function GetVarInpValue(VarTP As String, Idx As Integer, Optional Idx2 As Integer = 0) As Double
        ' Unlisted types, and "#", return the Double default of 0.
        Select Case VarTP
            Case "S", "MF", "HF", "M"
                GetVarInpValue = BDT.Strm.InV(Idx)
            Case "C"
                ' Concentrations are looked up through BDT.MS(Idx), with Idx2 as the component.
                GetVarInpValue = BDT.C.InV(BDT.MS(Idx), Idx2)
            Case "T"
                GetVarInpValue = BDT.T.InV(Idx)
            Case "P"
                GetVarInpValue = BDT.P.InV(Idx)
            Case "X"
                GetVarInpValue = BDT.X.InV(Idx)
            Case "EPS"
                GetVarInpValue = BDT.Eps.InV(Idx)
            Case "V"
                GetVarInpValue = BDT.A.InV(Idx)
            Case "QMIN"
                ' These types have no input value and always return 0.
                GetVarInpValue = 0
            Case "E", "Q"
                GetVarInpValue = 0
            Case "HTC"
                GetVarInpValue = 0
            Case "NR", "RE"
                GetVarInpValue = 0
            Case "UE", "UDE", "UF"
                GetVarInpValue = BDT.UDE.Used(Idx)
            Case "SP"
                GetVarInpValue = BDT.T.InV(Idx)
            Case "ST"
                GetVarInpValue = BDT.P.InV(Idx)
            Case "MW"
                GetVarInpValue = BDT.Strm.InV(Idx)
            Case "@"
                GetVarInpValue = BDT.A.InV(Idx)
            Case "&"
                GetVarInpValue = BDT.T.InV(Idx)
            Case "~"
                GetVarInpValue = BDT.T.InV(Idx)
            Case "#"
                ErrBeep()

        End Select
    End Function

End Module
End Namespace
