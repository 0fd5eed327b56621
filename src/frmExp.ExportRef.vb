Namespace Torlafen.Net
Partial Public Class frmExp

    ''' <summary>
    ''' The balance basis (BDT.BalBas) whose flows are counted.
    ''' </summary>
    Private Enum BASIS
        Mol_BVol_BEnth = 4
    End Enum

    ''' <summary>
    ''' Stores the export reference of a variable, as SetVarImpRef stores the import one.
    ''' </summary>
    Private Sub SetVarExpRef(ByVal VarTP As String, ByVal Idx As Integer, ByVal Idx2 As Integer, ByVal strRef As String)
        Select Case VarTP
            Case "S", "MF", "HF", "M"
                BDT.Strm.ExpTag(Idx) = strRef
            Case "C"
                If Idx = BDT.MS(Idx) Then BDT.C.ExpTag(Idx, Idx2) = strRef
            Case "T"
                BDT.T.ExpTag(Idx) = strRef
            Case "P"
                BDT.P.ExpTag(Idx) = strRef
            Case "X"
                BDT.X.ExpTag(Idx) = strRef
            Case "EPS"
                BDT.Eps.ExpTag(Idx) = strRef
            Case "V"
                BDT.A.ExpTag(Idx) = strRef
        End Select
    End Sub

End Class
End Namespace
