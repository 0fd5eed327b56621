' Builds display text for balance variables and shuts down import data sources. GetVarDesc maps a
' variable-type code and indices to the stored description of that item in BDT. GetVarDesc2 adds
' fallbacks and a bracketed owner, and GetVarTypeDesc gives a labelled ID. ORI_Pack fills the
' OrigSet entries of each variable class from its type, input value, error and unit. CloseSources
' closes connections and caches through CloseSrcConnections and CloseSrcCaches, then resets the
' shared src state. CloseOneSrcCaches drops the cached entries for a single Excel source.
#Region "Imports"
Imports System.Math
Imports System.Data.OleDb
Imports FileDialogExtenders

Imports Torlafen.Net.FileIO
Imports Torlafen.Net.Prompts



Imports System.Data.Common
#End Region

Namespace Torlafen.Net
Partial Module M54_Import
    ''' <summary>
    ''' Returns "" for any type code not listed. For "C" the component index is Idx2, not Idx. "RN",
    ''' "NR" and "RE" first map Idx, and Idx2 where used, through BDT.RNode to a node or reaction
    ''' index.
    ''' </summary>
    Public Function GetVarDesc(VarTP As String, Optional Idx As Integer = 0, Optional Idx2 As Integer = 0) As String
        Dim Desc = ""
        Select Case VarTP
            Case "S", "MF", "HF", "M"
                Desc = BDT.Strm.Desc(Idx)
            Case "C"
                Desc = BDT.C.Desc(Idx2)
            Case "T"
                Desc = BDT.T.Desc(Idx)
            Case "P"
                Desc = BDT.P.Desc(Idx)
            Case "X"
                Desc = BDT.X.Desc(Idx)
            Case "EPS"
                Desc = BDT.Eps.Desc(Idx)
            Case "V"
                Desc = BDT.A.Desc(Idx)
            Case "E", "Q", "HTC"
                Desc = BDT.Exch.Desc(Idx)
            Case "QMIN"
                Desc = GetQminDesc(Idx)
            Case "N"
                Desc = BDT.Node.Desc(Idx)
            Case "RN"
                ' Idx indexes RNode, and its Node entry gives the index into BDT.Node.
                Desc = BDT.Node.Desc(BDT.RNode.Node(Idx))
            Case "R"
                Desc = BDT.Reac.Desc(Idx)
            Case "NR", "RE"
                Desc = BDT.Reac.Desc(BDT.RNode.Reac(Idx, Idx2))
            Case "F"
                Desc = BDT.F.Desc(Idx)
            Case "F2"
                Desc = IHF2.Desc(Idx)
            Case "F3"
                Desc = IHF3.Desc(Idx)
            Case "UE", "UDE", "UF"
                Desc = BDT.UDE.Desc(Idx)
        End Select
        GetVarDesc = Desc
    End Function
    ''' <summary>
    ''' Only "C" and "RE" get special handling; other codes fall through to GetVarDesc.
    ''' </summary>
    Public Function GetVarDesc2(VarTP As String, Idx As Integer, Optional Idx2 As Integer = 0) As String
        Select Case VarTP
            Case "C"
                Dim CDesc = BDT.C.Desc(Idx2)
                ' A blank or whitespace-only description is replaced by a message text and the
                ' component ID. For component "H2O" in stream "S1" the result is that text, "
                ' H2O", then " [", the stream message text and " S1]".
                If Trim(CDesc) = "" Then CDesc = Msg(126, -1) & " " & BDT.C.ID(Idx2)
                Dim SID = Msg(132, -1) & " " & BDT.Strm.ID(Idx)
                GetVarDesc2 = CDesc & " [" & SID & "]"
            Case "RE"
                ' Idx selects the RNode entry and Idx2 the reaction within it. The same pair
                ' drives both the ID fallback and the node ID in brackets.
                Dim RDesc = BDT.Reac.Desc(BDT.RNode.Reac(Idx, Idx2))
                If Trim(RDesc) = "" Then RDesc = Msg(105, -1) & " " & BDT.Reac.ID(BDT.RNode.Reac(Idx, Idx2))
                Dim SID = Msg(50, -1) & " " & BDT.Node.ID(BDT.RNode.Node(Idx))
                GetVarDesc2 = RDesc & " [" & SID & "]"
            Case Else
                GetVarDesc2 = GetVarDesc(VarTP, Idx, Idx2)
        End Select
    End Function
    ''' <summary>
    ''' Always returns True. The stream unit depends on flags: EnS(i)=1 takes the heat-flow unit.
    ''' Otherwise StS(i)=1 takes the "M" stream unit and anything else takes the "MF" one, both
    ''' built from FlowBas(i).
    ''' </summary>
    Public Function ORI_Pack() As Boolean
        Dim i As Integer, j As Integer, Uni As String
        For i = 1 To BDT.Strm.n
            If BDT.EnS(i) = 1 Then
                Uni = GetHFlowUnit(BDT.U.Flow, BDT.U.Heat) 'Prenasam input E veliciny na vystupy
                BDT.Strm.OrigSet(i) = GetOriginalPar(BDT.Strm.Tp(i), BDT.Strm.InV(i), BDT.Strm.MErr(i), Uni)
            ElseIf BDT.StS(i) = 1 Then 'Vol
                Uni = GetStreamUnit("M", BDT.FlowBas(i), False)
                BDT.Strm.OrigSet(i) = GetOriginalPar(BDT.Strm.Tp(i), BDT.Strm.InV(i), BDT.Strm.MErr(i), Uni)
            Else 'Mas
                Uni = GetStreamUnit("MF", BDT.FlowBas(i), False)
                BDT.Strm.OrigSet(i) = GetOriginalPar(BDT.Strm.Tp(i), BDT.Strm.InV(i), BDT.Strm.MErr(i), Uni)
            End If
            ' Component entries for stream i are filled only when AreCompsBalanced(i) is true; the
            ' others keep their previous OrigSet values.
            If AreCompsBalanced(i) Then
                For j = 1 To BDT.C.n
                    BDT.C.OrigSet(i, j) = GetOriginalPar(BDT.C.Tp(i, j), BDT.C.InV(i, j), BDT.C.MErr(i, j), BDT.U.Conc)
                Next j
            End If
        Next i
        For i = 1 To BDT.T.n : BDT.T.OrigSet(i) = GetOriginalPar(BDT.T.Tp(i), BDT.T.InV(i), BDT.T.MErr(i), BDT.U.Temp) : Next i
        For i = 1 To BDT.P.n : BDT.P.OrigSet(i) = GetOriginalPar(BDT.P.Tp(i), BDT.P.InV(i), BDT.P.MErr(i), BDT.U.Pres) : Next i
        For i = 1 To BDT.X.n : BDT.X.OrigSet(i) = GetOriginalPar(BDT.X.Tp(i), BDT.X.InV(i), BDT.X.MErr(i), BDT.U.Wetn) : Next i
        For i = 1 To BDT.Eps.n : BDT.Eps.OrigSet(i) = GetOriginalPar(BDT.Eps.Tp(i), BDT.Eps.InV(i), BDT.Eps.MErr(i), BDT.U.Leng) : Next i
        ' These variables are given the unit "1".
        For i = 1 To BDT.A.n : BDT.A.OrigSet(i) = GetOriginalPar(BDT.A.Tp(i), BDT.A.InV(i), BDT.A.MErr(i), "1") : Next i
        Return True
    End Function

#Region "Cleaunup Functions"

    ''' <summary>
    ''' Order matters: connections are closed and caches cleared first, then each slot from 0 to
    ''' src.n is released. Finally src is replaced, so afterwards it holds only what
    ''' CloneObj(SRC_Init) returns.
    ''' </summary>
    Public Sub CloseSources()
        'CloseSourceConnections!
        Dim k As Integer
        CloseSrcConnections()
        'Dispose Caches!
        CloseSrcCaches()
        ' The IsArray checks skip arrays that were never allocated.
        For k = 0 To src.n
            If IsArray(src.Ole) Then
                If Not src.Ole(k) Is Nothing Then
                    ' In a single-line If, both statements after Then are conditional, so the
                    ' failure time is set one month back only for a connection that was still
                    ' open.
                    If src.Ole(k).State = ConnectionState.Open Then src.Ole(k).Close() : src.OleFailed(k) = Now.AddMonths(-1)
                    src.Ole(k) = Nothing
                End If
            End If
            If IsArray(src.Ora) Then
                If Not src.Ora(k) Is Nothing Then
                    If src.Ora(k).State = ConnectionState.Open Then src.Ora(k).Close() : src.OraFailed(k) = Now.AddMonths(-1)
                    src.Ora(k) = Nothing
                End If
            End If
            If IsArray(src.Obj) Then
                If Not src.Obj(k) Is Nothing Then src.Obj(k) = Nothing
            End If
            If IsArray(src.ds) Then
                If Not src.ds(k) Is Nothing Then src.ds(k) = Nothing
            End If
            If IsArray(src.dsf) Then
                If Not src.dsf(k) Is Nothing Then src.dsf(k) = Nothing
            End If
            If IsArray(src.rf) Then
                If String.IsNullOrEmpty(src.rf(k)) Then src.rf(k) = ""
            End If
        Next
        ' PICnn takes the return value of DisconnectPIServer.
        If src.PICnn Then src.PICnn = DisconnectPIServer()
        src.WS = Nothing
        src = CloneObj(SRC_Init)
        ' These are set after the reset, so they override whatever SRC_Init holds.
        src.n_Old = -1
        ReDim TSRC(0)
    End Sub

    Public Sub CloseSrcCaches()
        ExcelImporter.ClearPametovyIndexCache()
    End Sub



    ''' <summary>
    ''' Does nothing unless the source list exists and SrcIdx is an Excel source.
    ''' </summary>
    Public Sub CloseOneSrcCaches(ByVal SrcIdx As Integer)
        If src.src Is Nothing OrElse src.src.Length = 0 Then Return
        If src.src(SrcIdx) <> SourceTP.Excel Then Return

        Dim fileKey As String = src.Cnn(SrcIdx)

        ' The first pass removes keys that start with the connection string plus "|". For example,
        ' Cnn "Book.xlsx" gives the prefix "book.xlsx|", compared ignoring case.
        Dim cacheKeyPrefix = fileKey.ToLowerInvariant() & "|"
        ExcelImporter.RemoveByPredicate(Function(k) k.StartsWith(cacheKeyPrefix, System.StringComparison.OrdinalIgnoreCase))

        Dim tableName = src.VTAB(SrcIdx)
        ' The second pass removes keys whose third "|"-separated field equals this source's VTAB
        ' name, ignoring case, whatever file they came from.
        ExcelImporter.RemoveByPredicate(Function(k) k.Split("|"c)(2).Equals(tableName, StringComparison.OrdinalIgnoreCase))
    End Sub
    Public Sub CloseSrcConnections()
        ' With src.n = 0 nothing is closed here, including slot 0; CloseSources still closes that
        ' slot in its own loop.
        If src.n = 0 Then Exit Sub
        Dim k As Integer

        For k = 0 To src.n
            If src.Ole IsNot Nothing AndAlso Not src.Ole(k) Is Nothing Then
                If src.Ole(k).State = ConnectionState.Open Then src.Ole(k).Close()
            End If
            If src.Ora IsNot Nothing AndAlso Not src.Ora(k) Is Nothing Then
                If src.Ora(k).State = ConnectionState.Open Then src.Ora(k).Close()
            End If
        Next k
    End Sub

#End Region

    ''' <summary>
    ''' Builds a message label followed by the quoted ID; unlisted codes give "".
    ''' </summary>
    Public Function GetVarTypeDesc(VarTP As String, Idx As Integer) As String
        Dim Desc = ""
        Select Case VarTP
            Case "S", "MF", "HF", "M" : Desc = Msg(132, -1) & " '" & BDT.Strm.ID(Idx) & "'"
            Case "T" : Desc = Msg(134, -1) & " '" & BDT.T.ID(Idx) & "'"
            Case "P" : Desc = Msg(135, -1) & " '" & BDT.P.ID(Idx) & "'"
            Case "X" : Desc = Msg(136, -1) & " '" & BDT.X.ID(Idx) & "'"
            Case "EPS" : Desc = Msg(191, -1) & " '" & BDT.Eps.ID(Idx) & "'"
            Case "V" : Desc = Msg(833, -1) & " '" & BDT.A.ID(Idx) & "'"
            Case "QMIN" : Desc = Msg(555, -1) & " 'QMIN':"
            Case "C"
                ' A different message text is used when there is exactly one component.
                If BDT.C.n = 1 Then Desc = Msg(421, -1) & BDT.C.ID(Idx) & "'" Else Desc = Msg(951, -1) & BDT.C.ID(Idx) & "'"
            Case "R", "RE" : Desc = Msg(985, -1) & BDT.Reac.ID(Idx) & "'"
            Case "F" : Desc = Msg(987, -1) & BDT.F.ID(Idx) & "'"
        End Select
        GetVarTypeDesc = Desc
    End Function

End Module
End Namespace
