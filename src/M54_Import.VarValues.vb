' Reads or writes one solver variable in the shared BDT data, chosen by a type code and an index.
' GetVarOutValue and GetVarAbsError return a variable's output value or absolute error.
' SetVarValue writes a value and, through its InputVals flag, picks either the input slot
' (SetVarInpValue) or the output slot (SetVarOutValue). Each routine is a Select over the same set
' of codes, and several codes share one array: "SP", "&" and "~" all use T. A code with no
' matching case reads as 0 and writes nothing.
Namespace Torlafen.Net
Partial Module M54_Import

    ''' <summary>
    ''' Only "C" sends Idx through BDT.MS, using the result as the first index and Idx2 as the
    ''' second. "NR"/"RE" pass Idx2 straight to RExt. "QMIN" ignores both indices, and the other
    ''' codes ignore Idx2.
    ''' </summary>
    Public Function GetVarOutValue(ByVal VarTP As String, ByVal Idx As Int32, Optional ByVal Idx2 As Int32 = 0) As Double

        ' This default is what an unknown code returns, and "#" returns it after beeping.
        GetVarOutValue = 0

        Select Case VarTP

            Case "S", "MF", "HF", "M" : GetVarOutValue = BDT.Strm.OutV(Idx)

            Case "C" : GetVarOutValue = BDT.C.OutV(BDT.MS(Idx), Idx2)
            Case "T" : GetVarOutValue = BDT.T.OutV(Idx)
            Case "P" : GetVarOutValue = BDT.P.OutV(Idx)
            Case "X" : GetVarOutValue = BDT.X.OutV(Idx)
            Case "EPS" : GetVarOutValue = BDT.Eps.OutV(Idx)
            Case "V" : GetVarOutValue = BDT.A.OutV(Idx)
            Case "QMIN" : GetVarOutValue = M64_Solver2.GetMinQ()

            Case "E", "Q" : GetVarOutValue = BDT.Exch.Q(Idx)
            Case "HTC" : GetVarOutValue = BDT.Exch.HTC(Idx)

            Case "NR", "RE" : GetVarOutValue = BDT.RNode.RExt(Idx, Idx2)

            Case "UE", "UDE", "UF" : GetVarOutValue = BDT.UDE.Used(Idx)

            Case "SP" : GetVarOutValue = BDT.T.OutV(Idx)
            Case "ST" : GetVarOutValue = BDT.P.OutV(Idx)
            Case "MW" : GetVarOutValue = BDT.Strm.OutV(Idx)

            Case "@" : GetVarOutValue = BDT.A.OutV(Idx)
            Case "&" : GetVarOutValue = BDT.T.OutV(Idx)
            Case "~" : GetVarOutValue = BDT.T.OutV(Idx)

            Case "#" : ErrBeep()

        End Select


    End Function

    ''' <summary>
    ''' Uses the same codes as GetVarOutValue. Codes without an AbsErr array (QMIN, E/Q, HTC, NR/RE
    ''' and the UDE group) report an error of 0.
    ''' </summary>
    Public Function GetVarAbsError(ByVal VarTP As String, ByVal Idx As Int32, Optional ByVal Idx2 As Int32 = 0) As Double

        GetVarAbsError = 0

        Select Case VarTP

            Case "S", "MF", "HF", "M" : GetVarAbsError = BDT.Strm.AbsErr(Idx)

            Case "C" : GetVarAbsError = BDT.C.AbsErr(BDT.MS(Idx), Idx2)
            Case "T" : GetVarAbsError = BDT.T.AbsErr(Idx)
            Case "P" : GetVarAbsError = BDT.P.AbsErr(Idx)
            Case "X" : GetVarAbsError = BDT.X.AbsErr(Idx)
            Case "EPS" : GetVarAbsError = BDT.Eps.AbsErr(Idx)
            Case "V" : GetVarAbsError = BDT.A.AbsErr(Idx)
            Case "QMIN" : GetVarAbsError = 0

            Case "E", "Q" : GetVarAbsError = 0
            Case "HTC" : GetVarAbsError = 0

            Case "NR", "RE" : GetVarAbsError = 0

            Case "UE", "UDE", "UF" : GetVarAbsError = 0

            Case "SP" : GetVarAbsError = BDT.T.AbsErr(Idx)
            Case "ST" : GetVarAbsError = BDT.P.AbsErr(Idx)
            Case "MW" : GetVarAbsError = BDT.Strm.AbsErr(Idx)

            Case "@" : GetVarAbsError = BDT.A.AbsErr(Idx)
            Case "&" : GetVarAbsError = BDT.T.AbsErr(Idx)
            Case "~" : GetVarAbsError = BDT.T.AbsErr(Idx)

            Case "#" : ErrBeep()

        End Select

    End Function


    ''' <summary>
    ''' InputVals defaults to False, so a plain call writes the output slot.
    ''' </summary>
    Public Sub SetVarValue(ByVal VarTP As String, ByVal Idx As Int32, ByVal Idx2 As Int32, ByVal dblVal As Double,
                                Optional ByVal InputVals As Boolean = False)

        If InputVals = True Then
            SetVarInpValue(VarTP, Idx, Idx2, dblVal)
        Else
            SetVarOutValue(VarTP, Idx, Idx2, dblVal)
        End If

    End Sub
    Public Sub SetVarInpValue(ByVal VarTP As String, ByVal Idx As Int32, ByVal Idx2 As Int32, ByVal dblVal As Double)

        Select Case VarTP

            Case "S", "MF", "HF", "M" : BDT.Strm.InV(Idx) = dblVal

            ' Writes only when BDT.MS maps Idx to itself. For example, if MS(3) = 1, setting "C"
            ' at index 3 leaves C unchanged.
            Case "C" : If Idx = BDT.MS(Idx) Then BDT.C.InV(Idx, Idx2) = dblVal
            Case "T" : BDT.T.InV(Idx) = dblVal
            Case "P" : BDT.P.InV(Idx) = dblVal
            Case "X" : BDT.X.InV(Idx) = dblVal
            Case "EPS" : BDT.Eps.InV(Idx) = dblVal
            Case "V" : BDT.A.InV(Idx) = dblVal
            ' These cases exist only so the codes are recognised. They store nothing, so these
            ' variables cannot be set as inputs.
            Case "QMIN"


            Case "E", "Q"
            Case "HTC"
            Case "NR", "RE" '=NO
            ' Only "UDE" is written here, while "UE" and "UF" match no case. CInt rounds half to
            ' even, so 2.5 stores 2.
            Case "UDE" : BDT.UDE.Used(Idx) = CInt(dblVal)
                'UDE può essere scritta dall'applicativo

            Case "SP" : BDT.T.InV(Idx) = dblVal
            Case "ST" : BDT.P.InV(Idx) = dblVal
            Case "MW" : BDT.Strm.InV(Idx) = dblVal

            Case "@" : BDT.A.InV(Idx) = dblVal
            Case "&" : BDT.T.InV(Idx) = dblVal
            Case "~" : BDT.T.InV(Idx) = dblVal

            ' "#" beeps and stores nothing.
            Case "#" : ErrBeep()

        End Select


    End Sub


End Module
End Namespace
