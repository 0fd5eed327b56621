' Maps short variable-type codes such as "S", "C" or "RN" onto the matching ID, type, count and
' error tables in BDT, IHF2, IHF3 and src. Each routine is a Select Case on the code. Codes that
' share a table, such as "S", "MF", "HF" and "M" on streams, read and write the same entries.
' Names pass through SetVarID and GetVarID, while the other routines cover per-variable types,
' counts and errors.
Imports Torlafen.Net.structDB
Imports Torlafen.Net.structEL
Imports Torlafen.Net.structEP
Imports Torlafen.Net.structIN
Imports Torlafen.Net.structIO
Imports Torlafen.Net.structStruct
Imports Torlafen.Net.structThermodynamic

Namespace Torlafen.Net
Partial Module M54_Import
    ''' <summary>
    ''' Writes VarID into the ID array chosen by VarTP, and an unlisted code changes nothing.
    ''' Component IDs are indexed by Idx2, not Idx. "RN", "NR" and "RE" first turn Idx (and Idx2)
    ''' into a node or reaction index through the BDT.RNode tables.
    ''' </summary>
    Public Function SetVarID(ByVal VarTP As String, ByVal Idx As Integer, ByVal Idx2 As Integer, ByVal VarID As String) As String
        Dim strName As String
        strName = ""
        Select Case VarTP
            Case "S", "MF", "HF", "M" : BDT.Strm.ID(Idx) = VarID
            Case "C" : BDT.C.ID(Idx2) = VarID
            Case "T" : BDT.T.ID(Idx) = VarID
            Case "P" : BDT.P.ID(Idx) = VarID
            Case "X" : BDT.X.ID(Idx) = VarID
            Case "EPS" : BDT.Eps.ID(Idx) = VarID
            Case "V" : BDT.A.ID(Idx) = VarID
            Case "E", "Q", "HTC" : BDT.Exch.ID(Idx) = VarID
            Case "N" : BDT.Node.ID(Idx) = VarID
            Case "RN" : BDT.Node.ID(BDT.RNode.Node(Idx)) = VarID
            Case "R" : BDT.Reac.ID(Idx) = VarID
            Case "NR", "RE" : BDT.Reac.ID(BDT.RNode.Reac(Idx, Idx2)) = VarID
            Case "F" : BDT.F.ID(Idx) = VarID
            Case "F2" : IHF2.ID(Idx) = VarID
            Case "F3" : IHF3.ID(Idx) = VarID
            Case "UE", "UDE", "UF" : BDT.UDE.ID(Idx) = VarID
            Case "SRC" : src.ID(Idx) = VarID
        End Select

    End Function

    ''' <summary>
    ''' Uses the same lookup as GetVarID with the same arguments, so a variable's name and its ID
    ''' are one value.
    ''' </summary>
    Public Function GetVarName(ByVal VarTP As String, ByVal Idx As Integer, Optional ByVal Idx2 As Integer = 0) As String
        Return GetVarID(VarTP, Idx, Idx2)
    End Function
    ''' <summary>
    ''' Stores the name as the ID through SetVarID.
    ''' </summary>
    Public Sub SetVarName(ByVal VarTP As String, ByVal Idx As Integer, ByVal Idx2 As Integer, ByVal VarID As String)
        SetVarID(VarTP, Idx, Idx2, VarID)
    End Sub
    ''' <summary>
    ''' Returns an empty string for "QMIN" and for unlisted codes. Component types sit in a
    ''' two-dimensional table whose row is BDT.MS(Idx) and whose column is Idx2. Exchanger, reaction
    ''' and UDE codes give ValTP.n whatever the index.
    ''' </summary>
    Public Function GetValType(ByVal VarTP As String, ByVal Idx As Integer, Optional ByVal Idx2 As Integer = 0) As String
        Dim strVal As String
        strVal = ""
        Select Case VarTP
            Case "S", "MF", "HF", "M" : strVal = BDT.Strm.Tp(Idx)
            Case "C" : strVal = BDT.C.Tp(BDT.MS(Idx), Idx2)
            Case "T" : strVal = BDT.T.Tp(Idx)
            Case "P" : strVal = BDT.P.Tp(Idx)
            Case "X" : strVal = BDT.X.Tp(Idx)
            Case "EPS" : strVal = BDT.Eps.Tp(Idx)
            Case "V" : strVal = BDT.A.Tp(Idx)
            Case "QMIN" : strVal = ""
            Case "E", "Q" : strVal = ValTP.n
            Case "HTC" : strVal = ValTP.n
            Case "NR", "RE" : strVal = ValTP.n
            Case "UE", "UDE", "UF" : strVal = ValTP.n
        End Select
        Return strVal
    End Function
    ''' <summary>
    ''' Sets the count of the table behind VarTP, so setting "MF" also changes the count seen by
    ''' "S", "HF" and "M". An unlisted code only calls ErrBeep.
    ''' </summary>
    Public Sub SetVarCount(ByVal VarTP As String, ByVal intCount As Integer)
        Select Case VarTP
            Case "S", "MF", "HF", "M" : BDT.Strm.n = intCount
            Case "C" : BDT.C.n = intCount
            Case "T" : BDT.T.n = intCount
            Case "P" : BDT.P.n = intCount
            Case "X" : BDT.X.n = intCount
            Case "EPS" : BDT.Eps.n = intCount
            Case "V" : BDT.A.n = intCount
            Case "E", "Q", "HTC" : BDT.Exch.n = intCount
            Case "R", "NR", "RE" : BDT.Reac.n = intCount
            Case "N" : BDT.Node.n = intCount
            Case "RN" : BDT.RNode.n = intCount
            Case "F" : BDT.F.n = intCount
            Case "F2" : IHF2.n = intCount
            Case "F3" : IHF3.n = intCount
            Case "UE", "UDE", "UF" : BDT.UDE.n = intCount
            Case Else : ErrBeep()
        End Select
    End Sub
    ''' <summary>
    ''' Returns the stored MErr value, with component errors read from row BDT.MS(Idx) as in
    ''' GetValType. Codes without an MErr table, and any unlisted code, give 0.
    ''' </summary>
    Public Function GetVarError(ByVal VarTP As String, ByVal Idx As Integer, Optional ByVal Idx2 As Integer = 0) As Double
        Select Case VarTP
            Case "S", "MF", "HF", "M" : GetVarError = BDT.Strm.MErr(Idx)
            Case "C" : GetVarError = BDT.C.MErr(BDT.MS(Idx), Idx2)
            Case "T" : GetVarError = BDT.T.MErr(Idx)
            Case "P" : GetVarError = BDT.P.MErr(Idx)
            Case "X" : GetVarError = BDT.X.MErr(Idx)
            Case "EPS" : GetVarError = BDT.Eps.MErr(Idx)
            Case "V" : GetVarError = BDT.A.MErr(Idx)
            Case "E", "Q" : GetVarError = 0.0#
            Case "HTC" : GetVarError = 0.0#
            Case "NR", "RE", "QMIN" : GetVarError = 0.0#
            Case "UDE" : GetVarError = 0.0#
        End Select
    End Function
End Module
End Namespace
