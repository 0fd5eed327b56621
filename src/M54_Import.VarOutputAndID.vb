' Routes a variable-type code and one or two indices into the shared BDT tables. It can store an
' output value, store an absolute error, or read back the variable's ID. Several codes share one
' table: S, MF, HF, M and MW use Strm; SP, & and ~ use T; ST uses P; V and @ use A. An unmatched
' code leaves everything untouched in the setters, and GetVarID returns an empty string for it.
' The code "#" calls ErrBeep instead of touching any table.
Option Strict On
Option Explicit On

Namespace Torlafen.Net
Partial Module M54_Import

    ''' <summary>
    ''' Writes dblVal into the OutV slot of the table chosen by VarTP. Idx2 is read only by the
    ''' two-dimensional cases C, NR and RE.
    ''' </summary>
    Public Sub SetVarOutValue(VarTP As String, Idx As Integer, Idx2 As Integer, dblVal As Double)

        Select Case VarTP
            Case "S"
                BDT.Strm.OutV(Idx) = dblVal
            Case "MF"
                BDT.Strm.OutV(Idx) = dblVal
            Case "HF"
                BDT.Strm.OutV(Idx) = dblVal
            Case "M"
                BDT.Strm.OutV(Idx) = dblVal
            Case "C"
                ' The component value is stored only when BDT.MS(Idx) equals Idx itself; otherwise
                ' nothing is written. For example, with Idx 3 and MS(3) = 3 the write reaches
                ' C.OutV(3, Idx2), but with MS(3) = 1 it is skipped.
                If Idx = BDT.MS(Idx) Then
                    BDT.C.OutV(Idx, Idx2) = dblVal
                End If
            Case "T"
                BDT.T.OutV(Idx) = dblVal
            Case "P"
                BDT.P.OutV(Idx) = dblVal
            Case "X"
                BDT.X.OutV(Idx) = dblVal
            Case "EPS"
                BDT.Eps.OutV(Idx) = dblVal
            Case "V"
                BDT.A.OutV(Idx) = dblVal
            Case "QMIN"
            Case "E", "Q"
                ' E and Q both land in Exch.Q.
                BDT.Exch.Q(Idx) = dblVal
            Case "HTC"
                BDT.Exch.HTC(Idx) = dblVal
            Case "NR", "RE"
                ' NR and RE address a two-index table, so both Idx and Idx2 must be within its
                ' bounds.
                BDT.RNode.RExt(Idx, Idx2) = dblVal
            Case "UDE"
                BDT.UDE.Used(Idx) = BDT.UDE.Used(Idx)
            Case "SP"
                BDT.T.OutV(Idx) = dblVal
            Case "ST"
                BDT.P.OutV(Idx) = dblVal
            Case "MW"
                BDT.Strm.OutV(Idx) = dblVal
            Case "@"
                BDT.A.OutV(Idx) = dblVal
            Case "&"
                BDT.T.OutV(Idx) = dblVal
            Case "~"
                BDT.T.OutV(Idx) = dblVal
            Case "#"
                Call ErrBeep()
        End Select

    End Sub

    ''' <summary>
    ''' Same dispatch as SetVarOutValue, but most codes target an AbsErr array. E, Q, HTC, NR and RE
    ''' still write Exch.Q, Exch.HTC and RNode.RExt, so calling both setters for these codes leaves
    ''' whichever value was written last.
    ''' </summary>
    Public Sub SetVarAbsError(VarTP As String, Idx As Integer, Idx2 As Integer, dblVal As Double)

        Select Case VarTP
            Case "S"
                BDT.Strm.AbsErr(Idx) = dblVal
            Case "MF"
                BDT.Strm.AbsErr(Idx) = dblVal
            Case "HF"
                BDT.Strm.AbsErr(Idx) = dblVal
            Case "M"
                BDT.Strm.AbsErr(Idx) = dblVal
            Case "C"
                If Idx = BDT.MS(Idx) Then
                    BDT.C.AbsErr(Idx, Idx2) = dblVal
                End If
            Case "T"
                BDT.T.AbsErr(Idx) = dblVal
            Case "P"
                BDT.P.AbsErr(Idx) = dblVal
            Case "X"
                BDT.X.AbsErr(Idx) = dblVal
            Case "EPS"
                BDT.Eps.AbsErr(Idx) = dblVal
            Case "V"
                BDT.A.AbsErr(Idx) = dblVal
            Case "QMIN"
            Case "E", "Q"
                BDT.Exch.Q(Idx) = dblVal
            Case "HTC"
                BDT.Exch.HTC(Idx) = dblVal
            Case "NR", "RE"
                BDT.RNode.RExt(Idx, Idx2) = dblVal
            Case "UDE"
                BDT.UDE.Used(Idx) = BDT.UDE.Used(Idx)
            Case "SP"
                BDT.T.AbsErr(Idx) = dblVal
            Case "ST"
                BDT.P.AbsErr(Idx) = dblVal
            Case "MW"
                BDT.Strm.AbsErr(Idx) = dblVal
            Case "@"
                BDT.A.AbsErr(Idx) = dblVal
            Case "&"
                BDT.T.AbsErr(Idx) = dblVal
            Case "~"
                BDT.T.AbsErr(Idx) = dblVal
            Case "#"
                Call ErrBeep()
        End Select

    End Sub

    ''' <summary>
    ''' Returns the display ID for a variable, starting from an empty string. It covers more codes
    ''' than the setters, including node, reaction and F-table codes.
    ''' </summary>
    Public Function GetVarID(VarTP As String, Optional Idx As Integer = 0, Optional Idx2 As Integer = 0) As String

        GetVarID = ""

        Select Case VarTP
            Case "S"
                GetVarID = BDT.Strm.ID(Idx)
            Case "MF"
                GetVarID = BDT.Strm.ID(Idx)
            Case "HF"
                GetVarID = BDT.Strm.ID(Idx)
            Case "M"
                GetVarID = BDT.Strm.ID(Idx)
            Case "C"
                ' C looks its ID up by Idx2, whereas MWC further down uses Idx.
                GetVarID = BDT.C.ID(Idx2)
            Case "T"
                GetVarID = BDT.T.ID(Idx)
            Case "P"
                GetVarID = BDT.P.ID(Idx)
            Case "X"
                GetVarID = BDT.X.ID(Idx)
            Case "EPS"
                GetVarID = BDT.Eps.ID(Idx)
            Case "V"
                GetVarID = BDT.A.ID(Idx)
            Case "E", "Q", "HTC"
                GetVarID = BDT.Exch.ID(Idx)
            Case "QMIN"
                ' QMIN has no table here, so its name comes from GetQminName with a second
                ' argument of 0.
                GetVarID = GetQminName(Idx, 0)
            Case "N"
                GetVarID = BDT.Node.ID(Idx)
            Case "RN"
                ' Indirect lookup: RNode.Node maps Idx to a node index. For example, if
                ' RNode.Node(2) = 5, the result is Node.ID(5).
                GetVarID = BDT.Node.ID(BDT.RNode.Node(Idx))
            Case "R"
                GetVarID = BDT.Reac.ID(Idx)
            Case "NR", "RE"
                ' RNode.Reac maps the index pair to a reaction index, which is then used to read
                ' Reac.ID.
                GetVarID = BDT.Reac.ID(BDT.RNode.Reac(Idx, Idx2))
            Case "F"
                GetVarID = BDT.F.ID(Idx)
            Case "F2"
                ' The F2, F3 and F4 codes read from the IHF2, IHF3 and IHF4 tables rather than
                ' from BDT.
                GetVarID = IHF2.ID(Idx)
            Case "F4"
                GetVarID = IHF4.ID(Idx)
            Case "F3"
                GetVarID = IHF3.ID(Idx)
            Case "UE", "UDE", "UF"
                GetVarID = BDT.UDE.ID(Idx)
            Case "SP"
                GetVarID = BDT.T.ID(Idx)
            Case "ST"
                GetVarID = BDT.P.ID(Idx)
            Case "MW"
                GetVarID = BDT.Strm.ID(Idx)
            Case "MWC"
                GetVarID = BDT.C.ID(Idx)
            Case "@"
                GetVarID = BDT.A.ID(Idx)
            Case "&"
                GetVarID = BDT.T.ID(Idx)
            Case "~"
                GetVarID = BDT.T.ID(Idx)
            Case "#"
                ' After the beep, the function returns the empty string set at its start.
                Call ErrBeep()
        End Select

    End Function

End Module
End Namespace
