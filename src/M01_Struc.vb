Namespace Torlafen.Net
Module M01_Struc

    ' Kinds of schema objects whose reconciled variables can be tested together.
    Public Const T_NODE As Integer = 1
    Public Const T_EXCH As Integer = 2

    ''' <summary>
    ''' True when one corrected measured variable of the object (the flows and compositions of the
    ''' streams at a node; the temperatures, pressures and wetnesses of an exchanger) is suspect at
    ''' the ratio SLV.SRatio that the caller has set.
    ''' </summary>
    Public Function IsVarSuspect(ByVal ObjType As Integer, ByVal ObjPos As Integer, ByVal SubPos As Integer) As Boolean
        Dim i As Integer, s As Integer, c As Integer
        Dim Vars() As String = Nothing

        If Not BDT.Solved Then Return False
        If IsLEZero(SLV.QMIN - SLV.ChiKrit) Then Return False
        Try
            Select Case ObjType
                Case T_NODE
                    If ObjPos < 1 OrElse ObjPos > BDT.Node.n Then Return False
                    For i = 1 To BDT.Node.nInS(ObjPos)
                        s = Math.Abs(BDT.Node.InS(ObjPos, i))
                        If s = 0 Then Continue For
                        If IsCorrectedSuspect("S", s, 0, BDT.Strm.Tp(s), SLV.iHmot(s)) Then Return True
                        If SLV.BilSlo = 1 AndAlso AreCompsBalanced(s) Then
                            For c = 1 To BDT.C.n
                                If IsCorrectedSuspect("C", s, c, BDT.C.Tp(s, c), SLV.iKonc(s, c)) Then Return True
                            Next c
                        End If
                    Next i
                Case T_EXCH
                    If ObjPos < 1 OrElse ObjPos > BDT.Exch.n Then Return False
                    If BDT.Exch.BAL(ObjPos) = 0 Then Return False
                    ExchVarList(ObjPos, "T", Vars, False)
                    For i = 1 To UBound(Vars)
                        If Vars(i) = "" Then Exit For
                        s = GetVarPos("T", Vars(i), "")
                        If s > 0 AndAlso IsCorrectedSuspect("T", s, 0, BDT.T.Tp(s), SLV.iTep(s)) Then Return True
                    Next i
                    ExchVarList(ObjPos, "P", Vars, False)
                    For i = 1 To UBound(Vars)
                        If Vars(i) = "" Then Exit For
                        s = GetVarPos("P", Vars(i), "")
                        If s > 0 AndAlso IsCorrectedSuspect("P", s, 0, BDT.P.Tp(s), SLV.iTlak(s)) Then Return True
                    Next i
                    ExchVarList(ObjPos, "X", Vars, False)
                    For i = 1 To UBound(Vars)
                        If Vars(i) = "" Then Exit For
                        s = GetVarPos("X", Vars(i), "")
                        If s > 0 AndAlso IsCorrectedSuspect("X", s, 0, BDT.X.Tp(s), SLV.iVlh(s)) Then Return True
                    Next i
            End Select
        Catch ex As Exception
            ErrBeep()
        End Try
        Return False
    End Function

    ' A corrected measurement (MC) that stands in the first NX - nNOV solution columns and that
    ' SuspectVar flags.
    Private Function IsCorrectedSuspect(ByVal VarTP As String, ByVal i As Integer, ByVal j As Integer,
                                        ByVal Tp As String, ByVal SlvPos As Integer) As Boolean
        If Left(Tp, 2) <> ValTP.MC Then Return False
        For k As Integer = 1 To SLV.NX - SLV.nNOV
            If SLV.iPX(k) = SlvPos Then Return SuspectVar(VarTP, i, j)
        Next k
        Return False
    End Function

End Module
End Namespace
