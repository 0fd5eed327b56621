Namespace Torlafen.Net
Partial Module M38_Units

    ''' <summary>
    ''' The type of auxiliary variable VarID from the unit of its import reference ("U" when none is
    ''' known); AuxUnit gets the task unit of that type, and the lists the type and unit.
    ''' </summary>
    Public Function CurrentAuxType(ByVal VarID As String, ByRef AuxUnit As String, ByRef TypeList() As String, ByRef UnitList() As String) As String
        Dim AuxPos As Integer = GetVarPos("V", VarID, "")
        Dim AuxType As String = "U", RefUnit As String = ""
        AuxUnit = ""
        If AuxPos > 0 Then GetAuxBaseUt(AuxPos, AuxType, AuxUnit, RefUnit)
        TypeList = {AuxType}
        UnitList = {AuxUnit}
        Return AuxType
    End Function

    ''' <summary>
    ''' For an auxiliary variable without a unit (SelID empty or "1") the user chooses its type,
    ''' whose task unit becomes the selection; otherwise DstTP gets the type of the unit. False when
    ''' the choice is cancelled.
    ''' </summary>
    Public Function StillNoAuxUnit(ByVal ForImport As Boolean, ByVal RowIndex As Integer, ByVal Tag As String,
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
    Public Sub PruneDstTP(ByRef DstTP As String)
        Select Case DstTP
            Case "MFU*", "HFU*", "MU*", "MLU*", "VLU*", "CTU*", "AU*", "UU*"
            Case Else
                If DstTP.EndsWith("*") Then DstTP = DstTP.Substring(0, DstTP.Length - 1)
        End Select
    End Sub

End Module
End Namespace
