' Handles tab switching, grid row changes and dialog keys for the form. SelectTabPage stores the
' chosen tab's name in PAR.VarTP, decides from BDT counts whether the concentration grid applies,
' and refills the rate and concentration grids. RowColChange reads the current grid row and writes
' its ID, description and unit to the message bar, with PAR.VarTP deciding how the unit is found.
Namespace Torlafen.Net
Partial Public Class frmExp
    Inherits System.Windows.Forms.Form

    ' table with concentrations

    Public Sub SelectTabPage(ByVal intKey As Integer)
        ' Negative keys are ignored, leaving the tab and message bar unchanged.
        If intKey < 0 Then Exit Sub
        ExpMessBar("", 1)
        ExpMessBar(" ", 2)
        ExpMessBar(" ", 3)
        tabImp.SelectedIndex = intKey
        PAR.VarTP = tabImp.TabPages(intKey).Name
        L_RatePos_Old = -1

        Select Case PAR.VarTP
            Case "S"
                ' Concentrations apply only with more than one C entry and at least one stream
                ' beyond BDT.nEnS, so 5 streams with nEnS 5 gives False.
                L_ConcUsed = BDT.C.n > 1 And (BDT.Strm.n - BDT.nEnS) > 0
            Case "RE"
                L_ConcUsed = BDT.Reac.n > 0 And BDT.RNode.n > 0
            Case "IMB"
                L_ConcUsed = BDT.Node.n > 0
            Case Else
                L_ConcUsed = False
        End Select

        chkExclVariable(0).Visible = PAR.VarTP <> "RE"
        lblExclVariable.Visible = chkExclVariable(0).Visible

        ' Conc2D is cleared before FillRates, then sized to one row of eight columns (indices 0 to
        ' 7).
        Conc2D = Nothing
        FillRates()
        ReDim Conc2D(0, 7)
        grdImpC.Visible = L_ConcUsed
        lblQtyC.Visible = L_ConcUsed
        lblCBase.Visible = L_ConcUsed
        cboCbase.Visible = L_ConcUsed
        chkExclVariableC.Visible = L_ConcUsed
        If L_ConcUsed Then FillConcs(L_RowIdx)
        DBGrid_Desc()
        ResizeGrids()
    End Sub

    Public Sub RowColChange(Optional ByRef VarID As String = "")
        Dim VarID_s As Object = grdImp.Rows(L_RowIdx).Cells(0).Value
        ' An empty first cell returns VarID as "" and leaves the message bar untouched.
        If IsNothing(VarID_s) OrElse VarID_s.ToString = "" Then
            VarID = ""
            Exit Sub
        Else
            VarID = VarID_s.ToString
        End If
        Dim VarDesc As String = GetVarDesc(PAR.VarTP, L_RatePos, 0)
        Dim VarUnit As String = GetVarUnit(PAR.VarTP, L_RatePos)

        If PAR.VarTP = "V" Then

            Dim DefaultUnit As Object = grdImp.Rows(L_RowIdx).Cells(6).Value
            If Not IsNothing(DefaultUnit) Then

                Dim VarType As String = CurrentAuxType(VarID, "", Nothing, Nothing)
                ' For type "U", the type comes from the standard unit of the row's default unit in
                ' cell 6.
                If VarType = "U" Then ' user defined variable
                    Dim Su As String = GetStandUnit(DefaultUnit.ToString)
                    VarType = GetVarType(Su, "")
                End If
                VarUnit = BaseUnit(VarType)

                ' remove [Xx] sequence 
                If VarDesc <> "" Then _
                    VarDesc = VarDesc.Replace("[" & GetSubstring(VarDesc, "[", "]", 0, 0) & "]", "").Trim
                VarUnit = GetViewUnit(VarUnit)
            End If
        End If

        ' A unit such as kg is shown as " [kg]"; an empty unit adds nothing.
        If VarUnit <> "" Then VarUnit = " [" & VarUnit & "]"
        ExpMessBar(" " & VarID, 1)
        ExpMessBar(" " & VarDesc & VarUnit, 2)
        ExpMessBar(" ", 3)
    End Sub

    Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean
        If keyData = Keys.Escape Then
            cmdCancel.PerformClick()
        ElseIf keyData = Keys.F1 Then
            cmdHelp.PerformClick()
        End If
        ' The key still goes to the base handler after the click.
        Return MyBase.ProcessDialogKey(keyData)
    End Function

End Class
End Namespace
