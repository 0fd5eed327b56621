Namespace Torlafen.Net
Partial Public Class frmStrm
    Inherits System.Windows.Forms.Form

    ' Codes behind the combo items of this form (clsItemMembers values are their numbers).
    ' Stream kinds of cboStrmType, in list order.
    Friend NotInheritable Class StrmTp
        Public Const Mat As Integer = 0
        Public Const Enc As Integer = 1
        Public Const Hyd As Integer = 2
        Public Const Sto As Integer = 3
    End Class

    ' Balance bases (BDT.BalBas), as BasTP numbers them.
    Friend NotInheritable Class EnuBalBas
        Public Const Mas As Integer = BasTP.Mass
        Public Const Mol As Integer = BasTP.Mole
        Public Const Ene As Integer = BasTP.Vol
        Public Const Prs As Integer = BasTP.Cnt
    End Class

    ' Flow and concentration bases (BDT.FlowBas, BDT.ConcBas), as GetConcUnitsDesc and
    ' GetStreamUnit read them; BWt and DWt are the bases on a dry basis.
    Friend NotInheritable Class EnuCBase
        Public Const Mas As Integer = BasTP.Mass
        Public Const Mol As Integer = BasTP.Mole
        Public Const Ene As Integer = BasTP.Vol
        Public Const Eng As Integer = BasTP.VolN
        Public Const Prs As Integer = BasTP.Cnt
        Public Const BWt As Integer = 10
        Public Const DWt As Integer = 11
    End Class

    ' Work modes of PAR.wMode in which the form opens: editing the stream, viewing it, editing a
    ' variant.
    Friend NotInheritable Class EnuWMode
        Public Const RDt As Integer = WrkMode.Strm
        Public Const Transfer As Integer = WrkMode.View
        Public Const TransferV As Integer = WrkMode.Vari
    End Class

    ' Kinds of stream quantity that GetStreamUnit takes.
    Friend NotInheritable Class UnitOf
        Public Const MF As String = "MF"
        Public Const HF As String = "HF"
        Public Const M As String = "M"
    End Class

    ''' <summary>
    ''' Captions of the form in the current language; the stream and its nodes come from PAR.
    ''' </summary>
    Sub DescForm()
        If Len(WRK.JustName) > 0 Then
            Me.Text = GetTaskCapt(True, True)
        Else
            Me.Text = Msg(823, -1)
        End If
        lblStrmName.Text = Msg(132, -1)
        lblStrmName1.Text = PAR.NameZ
        lblFromNode.Text = Msg(116, -1)
        lblFromNode1.Text = PAR.SN1
        lblIntoNode.Text = Msg(117, -1)
        lblIntoNode1.Text = PAR.SN2
        lblCVal.Text = Msg(188, -1)
        lblMaster.Text = ""
        chkDepend.Text = Msg(303, -1)
        lblPipe.Text = Msg(830, -1)
        lblPump.Text = Msg(840, -1)
        chkDiam.Text = Msg(1710, -1)
        lblDiam.Text = Msg(831, -1)
        lblDiam1.Text = GetTaskUnit("L", True)
        chkDens.Text = Msg(1227, -1)
        chkVisc.Text = Msg(1228, -1)
        chkModel.Text = Msg(209, -1)
        lblModel1.Text = Msg(134, -1)
        lblModel2.Text = Msg(135, -1)
        lblModel3.Text = Msg(136, -1)
        chkSteam.Text = Msg(517, -1)
        lblCSum1.Text = Msg(1050, -1)
        lblWater.Text = GetWaterCaption()
        cmdOK.ToolTipText = Msg(22, -1)
        cmdCancel.ToolTipText = Msg(23, -1)
        cmdHelp.ToolTipText = Msg(962, -1)
        cmdImports.ToolTipText = Msg(500, -1)
        cmdExports.ToolTipText = Msg(1647, -1)
        cmdInfo.ToolTipText = Msg(2194, -1)
    End Sub

    ''' <summary>
    ''' Caption over the water content box: the water variable is a fraction on the dry basis of
    ''' the selected concentration basis.
    ''' </summary>
    Function GetWaterCaption() As String
        Dim Bas As Integer = EnuCBase.BWt
        If cboCBase.SelectedItem IsNot Nothing Then Bas = CInt(CType(cboCBase.SelectedItem, clsItemMembers).Value)
        If Bas = EnuCBase.Mol OrElse Bas = EnuCBase.DWt Then Return GetConcUnitsDesc(EnuCBase.DWt)
        Return GetConcUnitsDesc(EnuCBase.BWt)
    End Function

    ''' <summary>
    ''' Places the water, steam and diameter rows under the grids of the stream kind shown: under
    ''' the pump grid for a hydraulic stream, else where the pipe section starts.
    ''' </summary>
    Sub ResizeStrapAndDiam(ByVal StrmType As Integer)
        Dim Top As Integer = grdConc.Top + grdConc.Height + 6
        If grdConc.Visible = False Then Top = grdRate.Top + grdRate.Height + 6
        If grdPump.Visible Then Top = grdPump.Top + grdPump.Height + 6
        chkWater.Top = Top
        lblWater.Top = Top
        chkSteam.Top = chkWater.Top + chkWater.Height + 2
        txtWater.Top = lblWater.Top + lblWater.Height + 2
        cmdWater.Top = txtWater.Top
        lblWater.Left = txtWater.Left
        cmdWater.Left = txtWater.Left + txtWater.Width - cmdWater.Width
        Top = Math.Max(chkSteam.Top + chkSteam.Height, txtWater.Top + txtWater.Height) + 4
        If Not (chkWater.Visible OrElse chkSteam.Visible) Then Top = chkWater.Top
        chkDiam.Top = Top
        txtDiam.Top = chkDiam.Top + chkDiam.Height + 2
        lblDiam.Top = txtDiam.Top + 3
        lblDiam1.Top = lblDiam.Top
        lblDiam1.Left = txtDiam.Left + txtDiam.Width + 1
    End Sub

    ''' <summary>
    ''' Puts each base combo right of its caption and the unit right of the combo (or of the
    ''' caption when the combo is hidden).
    ''' </summary>
    Sub MoveCombosAndUnits()
        cboMBase.Left = lblMVal.Left + lblMVal.Width + 6
        cboCBase.Left = cboMBase.Left
        cboMBase.Top = lblMVal.Top - 3
        cboCBase.Top = lblCVal.Top - 3
        lblMVal1.Top = lblMVal.Top
        lblCVal1.Top = lblCVal.Top
        If cboMBase.Visible Then
            lblMVal1.Left = cboMBase.Left + cboMBase.Width + 6
        Else
            lblMVal1.Left = lblMVal.Left + lblMVal.Width + 6
        End If
        If cboCBase.Visible Then
            lblCVal1.Left = cboCBase.Left + cboCBase.Width + 6
        Else
            lblCVal1.Left = lblCVal.Left + lblCVal.Width + 6
        End If
    End Sub

    ''' <summary>
    ''' Puts the comment check box and text under the lowest item shown above it, across the form.
    ''' </summary>
    Sub MoveComment()
        Dim Bottom As Integer = grdRate.Top + grdRate.Height
        For Each Ctl As Control In {grdConc, grdPipe, grdPump, chkWater, chkSteam, txtWater, chkDiam, txtDiam}
            If Ctl.Visible Then Bottom = Math.Max(Bottom, Ctl.Top + Ctl.Height)
        Next
        chkComment.Top = Bottom + 6
        chkComment.Left = grdRate.Left
        txtComment.Top = chkComment.Top + chkComment.Height + 2
        txtComment.Left = grdRate.Left
        txtComment.Width = Math.Max(100, fraDens.Left - txtComment.Left - 8)
    End Sub

    ''' <summary>
    ''' Checks the entries before OK: rate, composition (when the stream holds its own), pipe and
    ''' pump grids, the diameter and the water variable. The first faulty entry gets the focus.
    ''' </summary>
    Function IsStrmOK() As Boolean
        Dim StrmType As Integer = CInt(CType(cboStrmType.SelectedItem, clsItemMembers).Value)
        Dim dVal As Double
        If Not IsGridAccepted(grdRate, "S", True) Then FocusRate() : Return False
        If StrmType <> StrmTp.Enc AndAlso BDT.MS(PAR.VarIdx) = PAR.VarIdx AndAlso BDT.C.n > 1 Then
            If Not IsGridAccepted(grdConc, "C", True) Then FocusConc() : Return False
        End If
        If StrmType = StrmTp.Hyd Then
            If Not IsGridAccepted(grdPipe, "PIPE", True) Then FocusPipe() : Return False
            If Not IsGridAccepted(grdPump, "PUMP", True) Then FocusPump() : Return False
        End If
        If chkDiam.Visible AndAlso chkDiam.CheckState = CheckState.Checked Then
            If Not IsAppDbl(txtDiam.Text, dVal) OrElse IsLEZero(dVal) Then
                ShowError(Msg(5, -1) & lblDiam.Text & "' !", L_Title & ": " & PAR.NameZ)
                txtDiam.Focus()
                Return False
            End If
        End If
        If chkWater.Visible AndAlso chkWater.CheckState = CheckState.Checked Then
            If GetVarPos("X", Trim(txtWater.Text), "") < 1 Then
                ShowError(Msg(3, -1) & chkWater.Text & "' !", L_Title & ": " & PAR.NameZ)
                txtWater.Focus()
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' With a property model set for the stream, its flow and composition must be computable on
    ''' the task's bases (IsStrmPropModelOK on the values of the form).
    ''' </summary>
    Function IsModelOK() As Boolean
        If chkModel.CheckState <> CheckState.Checked Then Return True
        Dim Mess As String = ""
        Dim SavedBDT As TypeBDT = CType(CloneObj(BDT), TypeBDT)
        Dim OK As Boolean
        Try
            AcceptStrm()
            OK = IsStrmPropModelOK(PAR.VarIdx, Mess)
        Finally
            BDT = CType(CloneObj(SavedBDT), TypeBDT)
        End Try
        If Not OK Then ShowError(Mess, L_Title & ": " & PAR.NameZ)
        Return OK
    End Function

End Class
End Namespace
