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

    ''' <summary>
    ''' The unit that the import reference of auxiliary variable ID carries; SrcExt gets its type
    ''' ("U" when unknown, "" when there is no such variable).
    ''' </summary>
    Private Function AuxUnitFromDesc(ByVal ID As String, ByVal Desc As String, ByRef SrcExt As String) As String
        Dim AuxPos As Integer = GetVarPos("V", ID, "")
        Dim TaskUnit As String = "", RefUnit As String = ""
        SrcExt = ""
        If AuxPos < 1 Then Return ""
        GetAuxBaseUt(AuxPos, SrcExt, TaskUnit, RefUnit)
        Return RefUnit
    End Function

    ''' <summary>
    ''' For an auxiliary variable without a unit (SelID empty or "1") the user chooses its type,
    ''' whose task unit becomes the selection; otherwise DstTP gets the type of the unit. False when
    ''' the choice is cancelled.
    ''' </summary>
    Private Function StillNoAuxUnit(ByVal ForImport As Boolean, ByVal RowIndex As Integer, ByVal Tag As String,
                                    ByRef SelID As String, ByRef DstTP As String) As Boolean
        If SelID = "" OrElse SelID = "1" Then
            Dim AuxType As String = "U", DefUnit As String = ""
            If Not IsAuxTypeSelected(AuxType, DefUnit) Then Return False
            DstTP = AuxType
            SelID = DefUnit
        Else
            DstTP = GetAuxType(SelID, GetVarPos("V", Tag, ""))
        End If
        Return True
    End Function

    ''' <summary>
    ''' The unit lists of frmSelec that have no "*" form drop the star.
    ''' </summary>
    Private Sub PruneDstTP(ByRef DstTP As String)
        Select Case DstTP
            Case "MFU*", "HFU*", "MU*", "MLU*", "VLU*", "CTU*", "AU*", "UU*"
            Case Else
                If DstTP.EndsWith("*") Then DstTP = DstTP.Substring(0, DstTP.Length - 1)
        End Select
    End Sub

End Class
End Namespace
