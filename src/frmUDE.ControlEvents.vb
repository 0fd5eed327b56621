' Runs the dialog in which the equations of one tab are listed, written and tested. The keypad,
' variable and builder buttons add text to the code box through Code_Append, while the list and
' the text boxes keep BDT.UDE in step with the working area. Load saves a deep clone of BDT in
' BDT_Old and keeps TSK.TaskChanged, so that any ending other than OK can put both back in
' FormClosing. SEL.ForUDF is set from whether PAR.TabIdx is 3, and handlers that open other
' selections clear it and then set it again. IgnoreClick stops SelectedIndexChanged while code
' moves the selection, and L_EqPos = 0 stops the TextChanged handlers from writing into BDT while
' the boxes are being filled.
Imports Torlafen.Net.M02_Declar
Imports Torlafen.Net.M03_Declar2
Imports Torlafen.Net.M05_Common
Imports Torlafen.Net.M07_Common3
Imports Torlafen.Net.M11_DESC2
Imports Torlafen.Net.M24_Base
Imports Torlafen.Net.M33_Tests
Imports Torlafen.Net.M66_Calc
Imports Torlafen.Net.M82_Libra
Imports Torlafen.Net.M84_Libra2
Imports Torlafen.Net.M96_CharSet
Namespace Torlafen.Net
Partial Public Class frmUDE
    Inherits System.Windows.Forms.Form

#Region "Form Event Procedures"
    ''' <summary>
    ''' The order matters here. The snapshot is taken before the list is filled and a row is
    ''' selected. L_Activated stays False until the layout is done, so Resize events raised during
    ''' setup do nothing.
    ''' </summary>
    Private Sub frmUDE_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim NUDE As Integer

        CursorWait2Current()
        ' SEL.ForUDF is true only when the dialog serves tab 3. Handlers that pick components or
        ' open other dialogs clear it for a while and then set it again from the same test.
        SEL.ForUDF = (PAR.TabIdx = 3)

        ' The changed flag and a deep clone of BDT are kept so that FormClosing can roll
        ' everything back when the dialog ends without OK.
        TaskChangedOld = TSK.TaskChanged
        FrmChanged = False
        L_Activated = False
        BDT_Old = CloneObj(BDT)
        L_EqPos = 0
        txtName.Text = ""
        txtDesc.Text = ""
        txtCode.Text = ""
        lblUsed.Text = ""
        txtName.Tag = ""
        txtDesc.Tag = ""
        txtCode.Tag = ""
        ' lblUsed.Tag holds the Used value that Undo writes back. It stays 0 until a stored
        ' equation is shown.
        lblUsed.Tag = 0
        ' The lengths come from GetMaxLength for kind UE for the name and kind D for the
        ' description.
        txtName.MaxLength = GetMaxLength("UE")
        txtDesc.MaxLength = GetMaxLength("D")
        IgnoreClick = False
        Call FillListUDE(lstEquation, PAR.TabIdx)
        Call FillListUDE2(lstEquation2, PAR.TabIdx)
        L_EqPos = 0
        ' lstEquation.Tag mirrors L_EqPos as a string. Str puts a leading space before a number
        ' that is not negative, so 0 gives " 0".
        lstEquation.Tag = Str(L_EqPos)
        ' Selecting row 0 raises SelectedIndexChanged. Because IgnoreClick is False, that handler
        ' shows the first equation through ShowEquation and sets L_EqPos.
        If lstEquation.Items.Count > 0 Then
            lstEquation.SelectedIndex = 0
        Else
            ' With an empty list nothing is selected, so L_EqPos stays 0 and the blank boxes stand
            ' for a new equation.
            txtName.Text = ""
            txtDesc.Text = ""
            txtCode.Text = ""
            lblUsed.Text = ""
            BDT = CloneObj(BDT_Old)
        End If
        Call CloseStraps()
        Call SetControls()
        ' The font is applied before DescForm and the first layout pass, so sizes are worked out
        ' with the final font.
        SetFontObj(Me, CFG.Charset, CFG.FName, 0)
        Call DescForm()
        L_Activated = True
        ' This is called directly because the Resize events raised so far found L_Activated False
        ' and left the layout untouched.
        frmUDE_Resize(Nothing, Nothing)
        NUDE = lstEquation.Items.Count
        ' The form grows 15 pixels for each equation beyond 11, but never above the main window's
        ' height less 45. With 20 equations it grows by (20 - 12 + 1) * 15 = 135 pixels.
        If NUDE > 12 Then
            Dim Hn As Integer = Me.Height + (NUDE - 12 + 1) * 15
            Dim Ho As Integer = My.Forms.frmGUI.Height - 45
            Me.Height = GetMin(Hn, Ho)
        End If
        ' The form is centred only after its height is final, so the centring uses the grown size.
        Me.CenterToParent()
        CursorDefault2Current()
    End Sub

    ''' <summary>
    ''' Keeps the form at least 823 by 440 pixels and places the controls relative to each other.
    ''' The button column sits right of the list, the name and code boxes sit right of the buttons,
    ''' and the code box stretches up to the result panel.
    ''' </summary>
    Private Sub frmUDE_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        If Not (L_Activated) Then Exit Sub
        If Me.WindowState = System.Windows.Forms.FormWindowState.Minimized Then Exit Sub

        ' With On Error Resume Next, a failing assignment does not stop the rest of the layout.
        ' Normal error handling comes back at the end of the handler.
        On Error Resume Next
        ' Setting Width or Height here raises Resize again. The nested call finds the minimum
        ' already met and does the same layout.
        If (Me.Width < 823) Then Me.Width = 823
        If (Me.Height < 440) Then Me.Height = 440
        lblRHS2.Top = pctRight.Top + (pctRight.Height / 2)
        ' The list width is a fixed fraction of lblWorking's width. For a 600-pixel label, 0.1908
        ' * 600 = 114.48, which becomes 114 when assigned to the Integer Width.
        lstEquation.Width = lblWorking.Width * 0.1908 'Back to original size
        ' The list fills the form below its top, leaving twice G_TitlH free at the bottom.
        lstEquation.Height = Me.Height - lstEquation.Top - (2 * G_TitlH)
        cmdAdd.Left = lstEquation.Left + lstEquation.Width + 8
        cmdDelete.Left = cmdAdd.Left
        cmdInfo.Left = cmdAdd.Left
        cmdUp.Left = cmdAdd.Left
        cmdDown.Left = cmdAdd.Left
        cmdClip.Left = cmdAdd.Left
        ' cmdClip sits directly under cmdDown, one pixel apart.
        cmdClip.Top = cmdDown.Top + cmdDown.Height + 1
        lblEquation.Left = cmdAdd.Left + cmdAdd.Width + 9
        txtName.Left = lblEquation.Left
        lblCode.Left = lblEquation.Left
        txtCode.Left = lblEquation.Left
        txtName.Width = lstEquation.Width
        ' The description starts where the name box ends. Its width is then set so that its right
        ' edge lines up with txtCode's right edge.
        lblDesc.Left = txtName.Left + txtName.Width
        txtDesc.Left = lblDesc.Left
        ' pctRight is as wide as the three calculation buttons side by side and starts at
        ' cmdCheck. txtCode ends 8 pixels to its left.
        pctRight.Width = cmdCheck.Width + cmdCalc.Width + cmdCalcC.Width
        pctRight.Left = cmdCheck.Left
        txtCode.Width = pctRight.Left - txtCode.Left - 8
        txtDesc.Width = txtCode.Left + txtCode.Width - txtDesc.Left
        ' lblRHS2 is centred in pctRight. With pctRight 300 wide at Left 500 and the label 60
        ' wide, Left = (300 - 60) / 2 + 500 = 620.
        lblRHS2.Left = ((pctRight.Width - lblRHS2.Width) / 2) + pctRight.Left
        lblRHS2.Top = ((pctRight.Height - lblRHS2.Height) / 2) + pctRight.Top
        ' cmdInfo is aligned with the bottom edge of the list.
        cmdInfo.Top = lstEquation.Top + lstEquation.Height - cmdInfo.Height
        chkInUse.Left = lblEquation.Left
        ' On every tab except 1, lblUsed moves to chkInUse's row, right-aligned with cmdCalcC.
        If PAR.TabIdx <> 1 Then
            lblUsed.Top = chkInUse.Top
            lblUsed.Left = cmdCalcC.Left + cmdCalcC.Width - lblUsed.Width
        End If
        On Error GoTo 0

    End Sub

    ''' <summary>
    ''' Runs on every close, including the one that follows cmdOK setting DialogResult. With OK the
    ''' edits stay. Otherwise the user is asked (not on tab 3), and on Yes, BDT and the changed flag
    ''' go back to their state at Load.
    ''' </summary>
    Private Sub frmUDE_FormClosed(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Dim AskCancel As String
        Dim Answer As MsgBoxResult

        If Me.DialogResult <> Windows.Forms.DialogResult.OK Then
            If PAR.TabIdx <> 3 Then
                ' IsBDTChanged compares the current BDT with the Load snapshot. On tab 3 there is
                ' neither comparison nor prompt, and the rollback below runs at once.
                TSK.TaskChanged = IsBDTChanged(BDT_Old, "", Nothing)
                If TSK.TaskChanged Then
                    AskCancel = Msg(894, -1) + vbCrLf + Msg(938, -1)
                    Answer = MsgBox(AskCancel, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, GetTaskCapt(False, True))
                    If Answer <> MsgBoxResult.Yes Then
                        ' Declining the prompt keeps the dialog open with the edits made in this
                        ' session; the snapshot is not restored.
                        Me.DialogResult = Windows.Forms.DialogResult.None
                        e.Cancel = True
                        Exit Sub
                    End If
                End If
            End If
            ' Rollback: SEL.ForUDF is cleared, BDT is restored from the snapshot, CloseStraps runs
            ' as it does for OK, and the changed flag returns to its value at Load.
            SEL.ForUDF = False
            BDT = CloneObj(BDT_Old)
            Call CloseStraps()
            TSK.TaskChanged = TaskChangedOld
            ' DialogResult is forced to Cancel, so the caller sees Cancel whether the close came
            ' from the Cancel button or the close box.
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End If
    End Sub
#End Region

    ' ******************************************************************************************
    '   OPERATIONS
    '
    Private Sub cmdLN_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLN.Click
        ' Each keypad button hands a fixed text to Code_Append. A function button gives its name
        ' with empty parentheses, e.g. LN(), for the argument to be written between them.
        Call Code_Append("LN()")

    End Sub

    Private Sub cmdLOG_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLOG.Click
        Call Code_Append("LOG()")

    End Sub

    Private Sub cmdSQRT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSQRT.Click
        Call Code_Append("SQR()")

    End Sub

    Private Sub cmdEXP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEXP.Click
        Call Code_Append("EXP()")

    End Sub

    Private Sub cmd10X_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd10X.Click
        ' 10^() is a power of ten whose exponent goes between the parentheses.
        Call Code_Append("10^()")

    End Sub

    Private Sub cmdX2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdX2.Click
        ' ^2 has no placeholder, so it squares whatever comes before it in the code.
        Call Code_Append("^2")

    End Sub

    Private Sub cmdABS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdABS.Click
        Call Code_Append("ABS()")

    End Sub

    Private Sub cmdSNG_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSNG.Click
        Call Code_Append("SGN()")

    End Sub

    Private Sub cmd7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd7.Click
        Call Code_Append("7")

    End Sub

    Private Sub cmd8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd8.Click
        Call Code_Append("8")

    End Sub

    Private Sub cmd9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd9.Click
        Call Code_Append("9")

    End Sub

    Private Sub cmd4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd4.Click
        Call Code_Append("4")

    End Sub

    Private Sub cmd5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd5.Click
        Call Code_Append("5")

    End Sub

    Private Sub cmd6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd6.Click
        Call Code_Append("6")

    End Sub

    Private Sub cmd1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd1.Click
        Call Code_Append("1")

    End Sub

    Private Sub cmd2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd2.Click
        Call Code_Append("2")

    End Sub

    Private Sub cmd3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd3.Click
        Call Code_Append("3")

    End Sub

    Private Sub cmd0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd0.Click
        Call Code_Append("0")

    End Sub

    Private Sub cmdDot_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDot.Click
        Call Code_Append(".")

    End Sub

    Private Sub cmdLeft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLeft.Click
        Call Code_Append("(")

    End Sub

    Private Sub cmdRight_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRight.Click
        Call Code_Append(")")

    End Sub

    Private Sub cmdPlus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPlus.Click
        Call Code_Append("+")

    End Sub

    Private Sub cmdMinus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMinus.Click
        Call Code_Append("-")

    End Sub

    Private Sub cmdMultiply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMultiply.Click
        Call Code_Append("*")

    End Sub

    Private Sub cmdDivide_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDivide.Click
        Call Code_Append("/")

    End Sub

    Private Sub cmdPower_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPower.Click
        Call Code_Append("^")

    End Sub

    Private Sub cmdLeft2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLeft2.Click
        Call Code_Append("{")

    End Sub

    Private Sub cmdRight2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRight2.Click
        Call Code_Append("}")

    End Sub

    Private Sub cmdAND_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAND.Click
        ' Logical and comparison operators go in with dots around them, e.g. a .LT. b .AND. c .GE.
        ' d.
        Call Code_Append(".AND.")

    End Sub

    Private Sub cmdOR_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOR.Click
        Call Code_Append(".OR.")

    End Sub

    Private Sub cmdLT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLT.Click
        Call Code_Append(".LT.")

    End Sub

    Private Sub cmdGT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGT.Click
        Call Code_Append(".GT.")

    End Sub

    Private Sub cmdLE_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLE.Click
        Call Code_Append(".LE.")

    End Sub

    Private Sub cmdGE_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGE.Click
        Call Code_Append(".GE.")

    End Sub

    Private Sub cmdNE_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNE.Click
        Call Code_Append(".NE.")

    End Sub

    Private Sub cmdEQ_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEQ.Click
        Call Code_Append(".EQ.")

    End Sub

    '******************************************************************************************
    '   VARIABLES SYMBOLS
    '
    Private Sub cmdMF_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMF.Click
        Dim Code As String = ""
        Dim IDChars As String = "MF+M"
        Dim Pos As Integer = 0

        ' QtySelected fills Code with a reference for one of the kinds listed in IDChars, here
        ' MF+M. When it returns False, nothing is appended.
        If Not (QtySelected(IDChars, Code, Pos)) Then Exit Sub
        Call Code_Append(Code)

    End Sub

    Private Sub cmdMF2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMF2.Click
        Dim Code As String = ""
        Dim IDChars As String = "MF+"
        Dim Pos As Integer = 0

        If Not (QtySelected(IDChars, Code, Pos)) Then Exit Sub
        ' The chosen reference goes through GetNonNegativeCondition before it is inserted, so this
        ' button adds that wrapped text rather than the bare reference.
        Code = GetNonNegativeCondition(Code)
        Call Code_Append(Code)

    End Sub

    Private Sub cmdC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdC.Click
        Dim UDE As String = ""
        Dim Code1 As String = ""
        Dim Code2 As String = ""
        Dim IDChars As String
        Dim Pos As Integer

        ' SEL.ForUDF is cleared only for the choice of the component (kind C). It is set again
        ' from the tab before the stream is chosen, on either path.
        SEL.ForUDF = False
        IDChars = "C"
        Pos = 0
        If Not (QtySelected(IDChars, Code1, Pos)) Then
            SEL.ForUDF = (PAR.TabIdx = 3)
            Exit Sub
        End If

        SEL.ForUDF = (PAR.TabIdx = 3)
        IDChars = "MF+"
        Pos = 0
        If Not (QtySelected(IDChars, Code2, Pos)) Then Exit Sub

        ' MergeCodes joins the stream and component references under the C mark into one
        ' reference.
        UDE = MergeCodes("C", Code2, Code1)
        Call Code_Append(UDE)

    End Sub

    Private Sub cmdC2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdC2.Click
        Dim UDE As String = ""
        Dim Code1 As String = ""
        Dim Code2 As String = ""
        Dim IDChars As String
        Dim Pos As Integer

        IDChars = "C"
        Pos = 0
        ' Unlike cmdC, this leaves SEL.ForUDF alone for both choices. CLimitSet builds the
        ' inserted text from the stream and the component, and when it returns False the code
        ' stays unchanged.
        If Not (QtySelected(IDChars, Code1, Pos)) Then Exit Sub

        IDChars = "MF+"
        Pos = 0
        If Not (QtySelected(IDChars, Code2, Pos)) Then Exit Sub

        If Not (CLimitSet(Code2, Code1, UDE)) Then Exit Sub

        Call Code_Append(UDE)

    End Sub

    Private Sub cmdMWC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMWC.Click
        Dim UDE As String = ""
        Dim Code1 As String = ""
        Dim Code2 As String = ""
        Dim IDChars As String
        Dim IDStr As String
        Dim Pos As Integer

        Code2 = ""
        IDStr = "MWC"
        SEL.ForUDF = False
        IDChars = "C"
        Pos = 0
        If Not (QtySelected(IDChars, Code1, Pos)) Then
            SEL.ForUDF = (PAR.TabIdx = 3)
            Exit Sub
        End If
        SEL.ForUDF = (PAR.TabIdx = 3)
        ' The inserted text is [MWC<x>], where x is whatever lies between the first < and > of the
        ' chosen component reference.
        Code2 = GetSubstring(Code1, "<", ">", 0, 0)
        UDE = "[" & IDStr & "<" & Code2 & ">]"
        Call Code_Append(UDE)

    End Sub

    Private Sub cmdHF_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHF.Click
        Dim Code As String = ""
        Dim IDChars As String = "HF"
        Dim Pos As Integer = 0

        ' Each single-kind button below inserts the reference returned for its kind unchanged.
        ' Cancelling the choice inserts nothing.
        If Not (QtySelected(IDChars, Code, Pos)) Then Exit Sub
        Call Code_Append(Code)

    End Sub

    Private Sub cmdT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdT.Click
        Dim Code As String = ""
        Dim IDChars As String = "T"
        Dim Pos As Integer = 0

        If Not (QtySelected(IDChars, Code, Pos)) Then Exit Sub
        Call Code_Append(Code)

    End Sub

    Private Sub cmdP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdP.Click
        Dim Code As String = ""
        Dim IDChars As String = "P"
        Dim Pos As Integer = 0

        If Not (QtySelected(IDChars, Code, Pos)) Then Exit Sub
        Call Code_Append(Code)

    End Sub

    Private Sub cmdX_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdX.Click
        Dim Code As String = ""
        Dim IDChars As String = "X"
        Dim Pos As Integer = 0

        If Not (QtySelected(IDChars, Code, Pos)) Then Exit Sub
        Call Code_Append(Code)

    End Sub

    Private Sub cmdEps_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEps.Click
        Dim Code As String = ""
        Dim IDChars As String = "EPS"
        Dim Pos As Integer = 0

        If Not (QtySelected(IDChars, Code, Pos)) Then Exit Sub
        Call Code_Append(Code)

    End Sub

    Private Sub cmdV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdV.Click
        Dim Code As String = ""
        Dim IDChars As String = "V"
        Dim Pos As Integer = 0

        If Not (QtySelected(IDChars, Code, Pos)) Then Exit Sub
        Call Code_Append(Code)

    End Sub

    Private Sub cmdUE_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUE.Click
        Dim Code As String = ""
        Dim IDChars As String = "UE"
        Dim Pos As Integer = 0

        If Not (QtySelected(IDChars, Code, Pos)) Then Exit Sub
        Call Code_Append(Code)

    End Sub

    '******************************************************************************************
    '   VARIABLES EQUATIONS
    '
    Private Sub cmdF_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdF.Click
        Dim frmE As frmEnth

        ' SEL is cloned before frmEnth opens and put back afterwards, so the choices made inside
        ' that dialog don't stay in this one. Slot 0 of TE carries the kind EM in and the finished
        ' text out. An empty result appends nothing.
        SEL_Old = CloneObj(SEL)
        TE.Initialize()
        TE.ID(0) = "EM"
        SEL.ForUDF = False
        frmE = New frmEnth
        If (frmE.ShowDialog = Windows.Forms.DialogResult.OK) Then
            If (TE.UDE(0) <> "") Then Call Code_Append(TE.UDE(0))
        End If
        SEL = CloneObj(SEL_Old)
        SEL.ForUDF = (PAR.TabIdx = 3)

    End Sub

    Private Sub cmdD_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdD.Click
        Dim frmD As frmDens

        SEL_Old = CloneObj(SEL)
        TE.Initialize()
        TE.ID(0) = "PM"
        SEL.ForUDF = False
        frmD = New frmDens
        ' This is the same exchange as for frmEnth, with kind PM and frmDens.
        If (frmD.ShowDialog = Windows.Forms.DialogResult.OK) Then
            If (TE.UDE(0) <> "") Then Call Code_Append(TE.UDE(0))
        End If
        SEL.ForUDF = (PAR.TabIdx = 3)
        SEL = CloneObj(SEL_Old)

    End Sub

    Private Sub cmdMW_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMW.Click
        Dim UDE As String = ""
        Dim Code As String = ""
        Dim IDChars As String
        Dim IDStr As String
        Dim Pos As Integer

        Code = ""
        IDStr = "MW"
        SEL.ForUDF = False
        IDChars = "MF+"
        Pos = 0
        If Not (QtySelected(IDChars, Code, Pos)) Then
            SEL.ForUDF = (PAR.TabIdx = 3)
            Exit Sub
        End If
        SEL.ForUDF = (PAR.TabIdx = 3)
        ' As for MWC, the inserted text is [MW<x>], where x is the text inside the first <> of the
        ' chosen stream reference.
        Code = GetSubstring(Code, "<", ">", 0, 0)
        UDE = "[" & IDStr & "<" & Code & ">]"
        Call Code_Append(UDE)

    End Sub

    Private Sub cmdS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdS.Click
        Dim frmE As frmEntro

        SEL_Old = CloneObj(SEL)
        TE.Initialize()
        ' This is the same exchange as for frmEnth, with kind F4 and frmEntro.
        TE.ID(0) = "F4"
        SEL.ForUDF = False
        frmE = New frmEntro
        If (frmE.ShowDialog = Windows.Forms.DialogResult.OK) Then
            If (TE.UDE(0) <> "") Then Call Code_Append(TE.UDE(0))
        End If
        SEL.ForUDF = (PAR.TabIdx = 3)
        SEL = CloneObj(SEL_Old)

    End Sub

    Private Sub cmdQ_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdQ.Click
        Dim Code As String = ""
        Dim IDChars As String = "Q"
        Dim Pos As Integer = 0

        If Not (QtySelected(IDChars, Code, Pos)) Then Exit Sub
        Call Code_Append(Code)

    End Sub

    Private Sub cmdHTC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHTC.Click
        Dim frmH3 As frmHTC3
        Dim ExchAux2 As Integer
        Dim ExchID2 As String
        Dim ExchTP2 As String
        Dim EqPos As Integer
        Dim PrevID As String
        Dim n As Integer
        Dim Pos0 As Integer
        Dim CharPos As Integer
        Dim Pos_New As Integer
        Dim Answer As DialogResult
        Dim Code As String = txtCode.Text

        ' If the code in the working area is already an exchanger equation, IsEquationForExch
        ' returns its exchanger, type and auxiliary value, and the editor opens on it. Otherwise
        ' an exchanger is chosen, with type HTC and auxiliary value 0.
        If Not (IsEquationForExch(Code, ExchID2, ExchTP2, ExchAux2)) Then
            If Not (QtySelected("HTC", ExchID2, Pos0)) Then
                Exit Sub
            Else
                ' The choice comes back as a reference, [HTC<E1>]; the exchanger is its ID.
                ExchID2 = GetSubstring(ExchID2, "<", ">")
                ExchAux2 = 0
                ExchTP2 = "HTC"
            End If
        End If
        ' The exchanger reaches frmHTC3 through the G_Exch globals. G_ExchPos is its 1-based index
        ' in BDT.Exch.ID, and 0 means it was not found.
        G_ExchID = ExchID2
        G_ExchTP = ExchTP2
        G_ExchAux = ExchAux2
        G_ExchPos = GetVectorIdx(1, ExchID2, BDT.Exch.ID)
        ' Slot 1 of TE carries the current name, description and code into the builder.
        TE.Initialize()
        TE.ID(1) = txtName.Text
        TE.Desc(1) = txtDesc.Text
        TE.UDE(1) = txtCode.Text
        ' Everything from & onward is cut off the ID. For "HT1&X", IsCharInside gives CharPos 4
        ' and Left(..., 3) leaves "HT1".
        If IsCharInside(TE.ID(1), "&", CharPos) Then TE.ID(1) = Strings.Left(TE.ID(1), CharPos - 1)
        frmH3 = New frmHTC3
        Answer = frmH3.ShowDialog
        ' Any result but OK throws away what the builder wrote into TE.
        If Answer <> Windows.Forms.DialogResult.OK Then
            TE.Initialize()
        Else
            PrevID = txtName.Text
            Pos0 = GetVectorIdx(1, PrevID, BDT.UDE.ID)
            ' When TE.Pos(1) is 0: if the previous name is not in BDT.UDE, a new equation with
            ' Used 1 is added; otherwise it is renamed to the new ID and overwritten. Any other
            ' Pos overwrites the equation found by its ID.
            Select Case TE.Pos(1)
                Case 0
                    If Pos0 = 0 Then
                        AddEquation(TE.ID(1), TE.Desc(1), TE.UDE(1), 1, EqPos)
                    Else
                        RenameEquation(PrevID, TE.ID(1))
                        UpdateEquation(TE.ID(1), TE.Desc(1), TE.UDE(1), 1, EqPos)
                    End If
                Case Else
                    UpdateEquation(TE.ID(1), TE.Desc(1), TE.UDE(1), 1, EqPos)
            End Select

            ' After the list is refilled, the new row is selected with IgnoreClick set, so
            ' ShowEquation does not run. The boxes are filled while L_EqPos is 0, so TextChanged
            ' doesn't write them back, and L_EqPos is set only afterwards.
            txtName.Tag = TE.ID(1)
            Call FillListUDE(lstEquation, PAR.TabIdx)
            Pos_New = GetListboxIdx(TE.ID(1), lstEquation)
            lstEquation.Tag = Str(EqPos)
            IgnoreClickOld = IgnoreClick
            IgnoreClick = True
            lstEquation.SelectedIndex = Pos_New
            L_EqPos = 0
            txtName.Text = Trim(TE.ID(1))
            ' ConvertReferences with False turns the stored body into the text shown in the code
            ' box. The handlers that store the code use True for the way back.
            txtCode.Text = ConvertReferences(TE.UDE(1), False)
            txtDesc.Text = Trim(TE.Desc(1))
            L_EqPos = EqPos
            IgnoreClick = False
            TE.Initialize()
        End If

    End Sub

    Private Sub cmdDry_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDry.Click
        CreateConcUDE("WMS")
    End Sub

    Private Sub cmdMol_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMol.Click
        CreateConcUDE("MCMS")
    End Sub

    Private Sub cmdHTC2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHTC2.Click
        Dim frmH2 As frmHTC2
        Dim Answer As DialogResult
        Dim PrevID As String
        Dim StrmID As String
        Dim Pos0 As Integer
        Dim EqPos As Integer
        Dim CharPos As Integer
        Dim Pos_New As Integer

        ' The current equation must pass IsCurrUDEOK before a stream is chosen. Its list row then
        ' takes the name as typed.
        If Not (IsCurrUDEOK()) Then M84_Libra2.ErrBeep() : Exit Sub

        If lstEquation.SelectedIndex > -1 Then
            IgnoreClickOld = IgnoreClick
            IgnoreClick = True
            lstEquation.Items(lstEquation.SelectedIndex) = txtName.Text
            IgnoreClick = IgnoreClickOld
        End If
        StrmID = ""
        If Not (IsHFluxSelected(StrmID)) Then Exit Sub
        ' The chosen stream reaches frmHTC2 through G_StrmID and its index G_StrmPos. From here
        ' the steps follow cmdHTC, using slot 1 of TE.
        G_StrmID = StrmID
        G_StrmPos = GetVectorIdx(1, StrmID, BDT.Strm.ID)
        TE.Initialize()
        TE.ID(1) = txtName.Text
        TE.Desc(1) = txtDesc.Text
        TE.UDE(1) = txtCode.Text
        ' Same "&" truncation as for HTC. Substring(0, CharPos - 1) keeps the same characters as
        ' Left.
        If IsCharInside(TE.ID(1), "&", CharPos) Then TE.ID(1) = TE.ID(1).Substring(0, CharPos - 1)
        frmH2 = New frmHTC2
        Answer = frmH2.ShowDialog
        If Answer <> Windows.Forms.DialogResult.OK Then
            TE.Initialize()
        Else
            PrevID = txtName.Text
            Pos0 = GetVectorIdx(1, PrevID, BDT.UDE.ID)
            EqPos = 0
            Select Case TE.Pos(1)
                Case 0
                    If Pos0 = 0 Then
                        AddEquation(TE.ID(1), TE.Desc(1), TE.UDE(1), 1, EqPos)
                    Else
                        RenameEquation(PrevID, TE.ID(1))
                        UpdateEquation(TE.ID(1), TE.Desc(1), TE.UDE(1), 1, EqPos)
                    End If
                Case Else
                    UpdateEquation(TE.ID(1), TE.Desc(1), TE.UDE(1), 1, EqPos)
            End Select

            txtName.Tag = TE.ID(1)
            Call FillListUDE(lstEquation, PAR.TabIdx)
            Pos_New = GetListboxIdx(TE.ID(1), lstEquation)
            lstEquation.Tag = Str(EqPos)
            IgnoreClickOld = IgnoreClick
            IgnoreClick = True
            lstEquation.SelectedIndex = Pos_New
            L_EqPos = 0
            txtName.Text = TE.ID(1).Trim
            txtCode.Text = ConvertReferences(TE.UDE(1).Trim, False)
            txtDesc.Text = TE.Desc(1).Trim
            L_EqPos = EqPos
            IgnoreClick = False
            TE.Initialize()
        End If

    End Sub


    ' ******************************************************************************************
    '   LIST OF EQUATIONS AND WORKING AREA
    '
    ' The working area edits BDT directly: L_EqPos is the equation shown (0 while the boxes are
    ' filled from code, or for a new equation not yet in the task). A new equation joins the task
    ' once it has a name and a code (AcceptCurrent). The boxes' Tags keep what Undo puts back;
    ' FormClosed rolls the whole task back unless the dialog ends with OK.
    '
    Private Sub lstEquation_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstEquation.SelectedIndexChanged
        ' While IgnoreClick is set, code can change the selection without reloading the working
        ' area.
        If IgnoreClick Then Exit Sub
        If lstEquation.SelectedIndex < 0 Then Exit Sub
        ' The row text is looked up in BDT.UDE.ID. A 0 result leaves the boxes' text as it is but
        ' still resets the Undo tags to it.
        ShowEquation(GetVectorIdx(1, lstEquation.SelectedItem.ToString, BDT.UDE.ID))
    End Sub

    ''' <summary>
    ''' L_EqPos is held at 0 while the boxes are filled, so their TextChanged handlers do not write
    ''' the shown values back into BDT. With EqPos 0 the boxes keep their text, and only the Undo
    ''' tags, the result label and the button states are reset.
    ''' </summary>
    Private Sub ShowEquation(ByVal EqPos As Integer)
        L_EqPos = 0
        If EqPos > 0 Then
            txtName.Text = BDT.UDE.ID(EqPos)
            txtDesc.Text = BDT.UDE.Desc(EqPos)
            txtCode.Text = ConvertReferences(BDT.UDE.Body(EqPos), False)
            ' Setting Checked raises CheckedChanged, which returns early because L_EqPos is still
            ' 0. Only Used 1 ticks the box.
            chkInUse.Checked = (BDT.UDE.Used(EqPos) = 1)
            lblUsed.Text = GetTypeDesc(BDT.UDE.ID(EqPos))
            lblUsed.Tag = BDT.UDE.Used(EqPos)
        End If
        txtName.Tag = txtName.Text
        txtDesc.Tag = txtDesc.Text
        txtCode.Tag = txtCode.Text
        lblRHS2.Text = "= 0"
        ' Only from here on do edits in the working area go into BDT.UDE at EqPos.
        L_EqPos = EqPos
        lstEquation.Tag = Str(EqPos)
        cmdUndo.Enabled = False
        SetControls()
    End Sub

    ''' <summary>
    ''' The Used value of an equation of this tab: 0 preprocessing, 1 or 2 model equation in or out
    ''' of use, 3 postprocessing.
    ''' </summary>
    Private Function UsedOfTab() As Integer
        Select Case PAR.TabIdx
            Case 0 : Return 0
            Case 1 : Return If(chkInUse.Checked, 1, 2)
            Case Else : Return 3
        End Select
    End Function

    ''' <summary>
    ''' Takes a new equation of the working area into the task once it has a name and a code.
    ''' </summary>
    Private Sub AcceptCurrent()
        ' Only a new equation (L_EqPos 0) that passes IsCurrUDEOK and whose trimmed name is not
        ' yet taken is added. Its code is stored in the form ConvertReferences gives with True.
        If L_EqPos > 0 OrElse Not IsCurrUDEOK() Then Exit Sub
        If GetVectorIdx(1, Trim(txtName.Text), BDT.UDE.ID) > 0 Then Exit Sub
        Dim EqPos As Integer
        AddEquation(txtName.Text, txtDesc.Text, ConvertReferences(txtCode.Text, True), UsedOfTab(), EqPos)
        ' An EqPos still 0 after AddEquation leaves the working area as a new equation that is not
        ' stored.
        If EqPos = 0 Then Exit Sub
        FillListUDE(lstEquation, PAR.TabIdx)
        IgnoreClickOld = IgnoreClick
        IgnoreClick = True
        ' The list is refilled and the new row selected without triggering ShowEquation, so the
        ' boxes and their Undo tags stay as typed.
        lstEquation.SelectedIndex = GetListboxIdx(BDT.UDE.ID(EqPos), lstEquation)
        IgnoreClick = IgnoreClickOld
        ' From now on, the boxes' TextChanged handlers update the new entry in BDT.
        L_EqPos = EqPos
        lstEquation.Tag = Str(EqPos)
        lblUsed.Text = GetTypeDesc(BDT.UDE.ID(EqPos))
        SetControls()
    End Sub

    ''' <summary>
    ''' The equation of the working area may be kept: it has a name used by no other equation and
    ''' a code whose brackets are complete and whose references name variables of the task. An
    ''' empty new equation is no edit.
    ''' </summary>
    Private Function IsEquationAccepted() As Boolean
        ' The checks run in order: IsCurrUDEOK, a free name, CheckStructure, then a round trip of
        ' references. The first failure shows its message, focuses the box at fault where there is
        ' one, and returns False.
        If L_EqPos = 0 AndAlso Trim(txtName.Text & txtCode.Text) = "" Then Return True
        Dim Capt As String = Msg(229, -1) & " " & Trim(txtName.Text) & ":"
        If Not IsCurrUDEOK() Then
            ShowError(Msg(423, -1) & vbCrLf & Msg(424, -1), Capt)
            Return False
        End If
        ' A match at L_EqPos is the equation itself, so an unchanged name passes. Editing equation
        ' 3 named UE1 is fine when UE1 is at 3, but refused when UE1 is at 5.
        Dim Pos As Integer = GetVectorIdx(1, Trim(txtName.Text), BDT.UDE.ID)
        If Pos > 0 AndAlso Pos <> L_EqPos Then
            ShowError(Msg(233, -1), Capt)
            txtName.Focus()
            Return False
        End If
        Dim Mess As String = CheckStructure(txtCode.Text)
        ' A reference to a variable the task does not have turns into position 0 and does not come
        ' back by the same name.
        Dim Code As String = ReplaceCode(UCase(OdstranBileZnaky(txtCode.Text)), ",", ".")
        If Mess = "" AndAlso ConvertReferences(ConvertReferences(Code, True), False) <> Code Then Mess = Msg(1279, -1)
        If Mess <> "" Then
            ShowError(Msg(423, -1) & vbCrLf & Mess, Capt)
            txtCode.Focus()
            Return False
        End If
        Return True
    End Function

    Private Sub txtName_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtName.KeyPress
        ' AllowedKeys takes KeyAscii by reference and may change it. Whatever it leaves there
        ' replaces the typed character.
        Dim KeyAscii As Integer = Asc(e.KeyChar)
        AllowedKeys("NAME", KeyAscii)
        e.KeyChar = Chr(KeyAscii)
    End Sub

    Private Sub txtName_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtName.KeyUp
        ' A name that another equation has already is marked at once; OK refuses it.
        Dim Pos As Integer = GetVectorIdx(1, Trim(txtName.Text), BDT.UDE.ID)
        ' The name is compared after trimming, as it is when stored.
        txtName.ForeColor = If(Pos > 0 AndAlso Pos <> L_EqPos, Color.Red, SystemColors.WindowText)
    End Sub

    Private Sub txtName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtName.TextChanged
        ' While L_EqPos is 0, the name is not written to BDT. Otherwise the trimmed name goes
        ' straight into the task and into the list row, with IgnoreClick set so that changing the
        ' row does not reload the boxes.
        If L_EqPos < 1 Then Exit Sub
        BDT.UDE.ID(L_EqPos) = Trim(txtName.Text)
        If lstEquation.SelectedIndex > -1 Then
            IgnoreClickOld = IgnoreClick
            IgnoreClick = True
            lstEquation.Items(lstEquation.SelectedIndex) = BDT.UDE.ID(L_EqPos)
            IgnoreClick = IgnoreClickOld
        End If
        cmdUndo.Enabled = True
    End Sub

    Private Sub txtDesc_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtDesc.KeyPress
        Dim KeyAscii As Integer = Asc(e.KeyChar)
        AllowedKeys("DESC", KeyAscii)
        e.KeyChar = Chr(KeyAscii)
    End Sub

    Private Sub txtDesc_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDesc.TextChanged
        If L_EqPos < 1 Then Exit Sub
        ' Unlike the name, the description is stored untrimmed.
        BDT.UDE.Desc(L_EqPos) = txtDesc.Text
        cmdUndo.Enabled = True
    End Sub

    Private Sub txtCode_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtCode.KeyDown
        ' The key and its Shift state are kept for KeyUp, which tells Enter from Shift+Enter by
        ' them.
        L_KeyCode = e.KeyCode
        L_Shift = If(e.Shift, 1, 0)
    End Sub

    Private Sub txtCode_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCode.KeyPress
        Dim KeyAscii As Integer = Asc(e.KeyChar)
        ' The code box uses the same key filter as the description.
        AllowedKeys("DESC", KeyAscii)
        e.KeyChar = Chr(KeyAscii)
    End Sub

    Private Sub txtCode_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtCode.KeyUp
        ' Enter checks the equation; a new one joins the task as soon as it has a name and a code.
        If L_KeyCode = Keys.Return AndAlso L_Shift = 0 Then
            ' Shift+Enter does not check; it goes to AcceptCurrent like any other key. L_KeyCode
            ' is then cleared, so a later KeyUp with no KeyDown of its own is never taken for
            ' Enter.
            cmdCheck.PerformClick()
        Else
            AcceptCurrent()
        End If
        L_KeyCode = 0
    End Sub

    Private Sub txtCode_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCode.TextChanged
        If L_EqPos < 1 Then Exit Sub
        ' Each change stores the code in its stored form. The shown result goes back to "= 0",
        ' because the old value belonged to the old code.
        BDT.UDE.Body(L_EqPos) = ConvertReferences(txtCode.Text, True)
        lblRHS2.Text = "= 0"
        cmdUndo.Enabled = True
    End Sub

    Private Sub chkInUse_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkInUse.CheckedChanged
        ' Used is written from the check box only on tab 1, where it is 1 or 2.
        If L_EqPos < 1 OrElse PAR.TabIdx <> 1 Then Exit Sub
        BDT.UDE.Used(L_EqPos) = UsedOfTab()
    End Sub

    Private Sub chkInUse_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkInUse.Click
        ' The click only enables Undo; CheckedChanged does the writing.
        If L_EqPos > 0 Then cmdUndo.Enabled = True
    End Sub

    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        ' The equation being written is kept first; the working area then takes a new one under a
        ' free name UE1, UE2 ...
        If Not IsEquationAccepted() Then Exit Sub
        AcceptCurrent()
        ' The equation just accepted stays in the task even when IsLimitReached stops the new one.
        If IsLimitReached("UE") Then Exit Sub
        ' The lowest free number is used. With UE1 and UE3 taken, i = 1 is taken, i = 2 is free,
        ' so the new name is UE2.
        Dim i As Integer = 1
        Do While GetVectorIdx(1, "UE" & i, BDT.UDE.ID) > 0
            i += 1
        Loop
        IgnoreClickOld = IgnoreClick
        IgnoreClick = True
        ' The selection is cleared with IgnoreClick set and L_EqPos at 0, so the boxes can be
        ' reset without touching the stored equation. ShowEquation(0) then records the blank state
        ' for Undo.
        lstEquation.SelectedIndex = -1
        IgnoreClick = IgnoreClickOld
        L_EqPos = 0
        txtName.Text = "UE" & i
        txtDesc.Text = ""
        txtCode.Text = ""
        chkInUse.Checked = True
        lblUsed.Text = ""
        ShowEquation(0)
        txtCode.Focus()
    End Sub

    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        ' Only a stored equation can be deleted. When IsUserEquationFree finds it in use,
        ' VariableInUse reports that and nothing is deleted.
        If L_EqPos < 1 Then Exit Sub
        Dim RatePos, ConcPos As Integer, Tp As String = "", Tp2 As String = ""
        If Not IsUserEquationFree(L_EqPos, RatePos, ConcPos, Tp, Tp2) Then
            VariableInUse("UE", BDT.UDE.ID(L_EqPos), Tp)
            Exit Sub
        End If
        If MsgBox(Msg(1106, -1) & BDT.UDE.ID(L_EqPos) & "' ?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, Me.Text) <> MsgBoxResult.Yes Then Exit Sub
        ' The row index is kept so the selection can stay in place. Deleting row 4 of rows 0 to 4
        ' leaves 4 rows, and Min(4, 3) selects row 3. With no selection (-1), row 0 is chosen.
        Dim Idx As Integer = lstEquation.SelectedIndex
        DelEquation(L_EqPos)
        ' L_EqPos is cleared before the list is refilled, so no handler writes into the removed
        ' slot.
        L_EqPos = 0
        FillListUDE(lstEquation, PAR.TabIdx)
        If lstEquation.Items.Count = 0 Then
            txtName.Text = "" : txtDesc.Text = "" : txtCode.Text = "" : lblUsed.Text = ""
            ShowEquation(0)
        Else
            lstEquation.SelectedIndex = Math.Min(Math.Max(Idx, 0), lstEquation.Items.Count - 1)
        End If
    End Sub

    Private Sub cmdUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUp.Click
        ' Up and Down move the selection, not the equation. SelectedIndexChanged then shows the
        ' new row.
        If lstEquation.SelectedIndex > 0 Then lstEquation.SelectedIndex -= 1
    End Sub

    Private Sub cmdDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDown.Click
        If lstEquation.SelectedIndex < lstEquation.Items.Count - 1 Then lstEquation.SelectedIndex += 1
    End Sub

    Private Sub cmdInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdInfo.Click
        If L_EqPos < 1 Then ErrBeep() : Exit Sub
        WhereVarUsed("UE", L_EqPos)
    End Sub

    Private Sub cmdClip_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClip.Click
        ' Clipboard.SetText does not accept an empty string. Code of blanks only gets a beep as
        ' well.
        If Trim(txtCode.Text) = "" Then ErrBeep() : Exit Sub
        Clipboard.SetText(txtCode.Text)
    End Sub

    Private Sub cmdUndo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUndo.Click
        ' Puts back the equation as it was when it was chosen in the list.
        txtName.Text = txtName.Tag.ToString
        ' Assigning the tags to the boxes raises their TextChanged handlers. For a stored equation
        ' these write the old name, description and code back into BDT.
        txtDesc.Text = txtDesc.Tag.ToString
        txtCode.Text = txtCode.Tag.ToString
        ' For a stored equation, Used is restored from lblUsed.Tag and ShowEquation reloads the
        ' boxes and tags from BDT. For a new equation, only the boxes are reset.
        If L_EqPos > 0 Then
            BDT.UDE.Used(L_EqPos) = CInt(lblUsed.Tag)
            ShowEquation(L_EqPos)
        End If
        cmdUndo.Enabled = False
    End Sub

    Private Sub cmdCheck_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCheck.Click
        ' The brackets and references are checked, then the equation is evaluated on the input
        ' values; its value is shown beside the code.
        If Not IsEquationAccepted() Then Exit Sub
        AcceptCurrent()
        ' Check also takes a new equation into the task before the values are computed from the
        ' inputs, with ErrorOnly True.
        ShowValue(lblTest.Text, True, True)
    End Sub

    Private Sub cmdCalc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCalc.Click
        If Not IsEquationAccepted() Then Exit Sub
        ' Calc evaluates on the input values like Check, but does not add a new equation to the
        ' task and passes ErrorOnly False.
        ShowValue(lblRHS.Text, True, False)
    End Sub

    Private Sub cmdCalcC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCalcC.Click
        ' The reconciled values exist only in a solved task.
        If Not BDT.Solved Then ErrBeep() : Exit Sub
        If Not IsEquationAccepted() Then Exit Sub
        ShowValue(lblRHS.Text, False, False)
    End Sub

    Private Sub ShowValue(ByVal Title As String, ByVal FromInputs As Boolean, ByVal ErrorOnly As Boolean)
        Dim Value As String = "", ErrNum As Integer
        ' CalculateUDE gets the trimmed name, the code as shown, whether this is tab 1, and the
        ' source of values. A nonzero ErrNum or a blank Value shows "= ?". Value " 12.5 " with
        ' ErrNum 0 shows "= 12.5".
        CalculateUDE(Title, Trim(txtName.Text), txtCode.Text, (PAR.TabIdx = 1), FromInputs, Value, ErrorOnly, ErrNum)
        lblRHS2.Text = If(ErrNum = 0 AndAlso Trim(Value) <> "", "= " & Trim(Value), "= ?")
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' A failed check keeps the dialog open. Otherwise a new equation is taken in, and the task
        ' is compared with the Load snapshot. Any difference marks the form changed and the task
        ' no longer solved.
        If Not IsEquationAccepted() Then Exit Sub
        AcceptCurrent()
        SEL.ForUDF = False
        CloseStraps()
        TSK.TaskChanged = IsBDTChanged(BDT_Old, "", Nothing)
        If TSK.TaskChanged Then
            FrmChanged = True
            BDT.Solved = False
        End If
        ' Setting DialogResult closes the dialog. FormClosing then sees OK and keeps the edits.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' The rollback for Cancel happens in FormClosing.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHelp.Click
        ShowHelpByID(Me, Me.Tag.ToString)
    End Sub

    Private Sub cmdExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExcel.Click
        ' The equations of this tab, one column each: ID, description, code.
        Dim n As Integer = lstEquation.Items.Count
        If n = 0 Then ErrBeep() : Exit Sub
        ' Arr holds 3 values per list row: for row j, Arr(0, j) is the ID, Arr(1, j) the
        ' description and Arr(2, j) the code as shown. With 4 equations the array is Arr(2, 3).
        Dim Arr(2, n - 1) As String
        For j As Integer = 0 To n - 1
            ' Each row is looked up by its text, so the columns follow the list order, not the
            ' order in BDT.UDE.
            Dim Pos As Integer = GetVectorIdx(1, lstEquation.Items(j).ToString, BDT.UDE.ID)
            Arr(0, j) = BDT.UDE.ID(Pos)
            Arr(1, j) = BDT.UDE.Desc(Pos)
            Arr(2, j) = ConvertReferences(BDT.UDE.Body(Pos), False)
        Next
        ' The titles and formats begin with an empty entry. The three data columns use @, Excel's
        ' text format, so IDs and codes are not read as numbers or formulas.
        Dim sTit() As String = {"", lblEquation.Text, lblDesc.Text, lblCode.Text}
        Dim sSeq() As String = {"", "@", "@", "@"}
        PrepareExcelPath("PRINT")
        SaveExcelSheets(Me, {Me.Text}, {Msg(229, 0)}, {sTit}, {sSeq}, {Arr}, 7)
    End Sub

    ' ******************************************************************************************
    '   FUNCTIONS, TABLES AND BUILDERS
    '
    Private Sub cmdSP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSP.Click
        ' Saturated steam pressure at a temperature: [SP<T>].
        Dim Code As String = "", Pos As Integer
        If Not QtySelected("T", Code, Pos) Then Exit Sub
        ' Only the temperature's ID goes into the new reference, taken from between < and >.
        Code_Append("[SP<" & GetSubstring(Code, "<", ">") & ">]")
    End Sub

    Private Sub cmdST_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdST.Click
        ' Saturated steam temperature at a pressure: [ST<P>].
        Dim Code As String = "", Pos As Integer
        If Not QtySelected("P", Code, Pos) Then Exit Sub
        Code_Append("[ST<" & GetSubstring(Code, "<", ">") & ">]")
    End Sub

    Private Sub cmdRE_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRE.Click
        ' Extent of a reaction of a reactor node: [NR<node:reaction>].
        Dim Node As String = "", Pos As Integer
        If Not QtySelected("RN", Node, Pos) Then Exit Sub
        ' SEL.SelPos carries the reactor node's position into frmSelec, which returns the chosen
        ' reaction in SEL.SelID. An empty SelID is treated like Cancel.
        SEL.DstTP = "NR"
        SEL.SelID = ""
        SEL.SelPos = GetRNodePos(GetSubstring(Node, "<", ">"))
        Dim F As New frmSelec
        If F.ShowDialog() <> Windows.Forms.DialogResult.OK OrElse SEL.SelID = "" Then Exit Sub
        ' MergeCodes joins the node reference and the reaction under the NR mark.
        Code_Append(MergeCodes("NR", Node, "<" & SEL.SelID & ">"))
    End Sub

    Private Sub cmdLMTD_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLMTD.Click
        ' Logarithmic mean temperature difference of the hot inlet and outlet and the cold inlet
        ' and outlet temperatures: [LMTD<TH1:TH2:TC1:TC2>].
        Dim IDs(3) As String, Code As String = "", Pos As Integer
        Dim TPs() As String = {"TH1", "TH2", "TC1", "TC2"}
        ' The four temperatures are chosen in the order TH1, TH2, TC1, TC2, and cancelling any of
        ' them inserts nothing. With IDs T1 to T4 the text is [LMTD<T1:T2:T3:T4>].
        For i As Integer = 0 To 3
            If Not QtySelected(TPs(i), Code, Pos) Then Exit Sub
            IDs(i) = GetSubstring(Code, "<", ">")
        Next
        Code_Append("[LMTD<" & String.Join(":", IDs) & ">]")
    End Sub

    Private Sub cmdPS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPS.Click
        ' Sensitivity of a computed variable to a measured one in the solved task:
        ' [PSEN<type:ID:ID2:type:ID:ID2>].
        If Not BDT.Solved Then ErrBeep() : Exit Sub
        Dim Parts(5) As String
        ' There are two passes. With k = 0 the computed variable (kind PS) fills Parts 0 to 2, and
        ' with k = 1 the measured one (PSM) fills Parts 3 to 5.
        For k As Integer = 0 To 1
            SEL.DstTP = If(k = 0, "PS", "PSM")
            SEL.SelID = ""
            Dim F As New frmSelec
            If F.ShowDialog() <> Windows.Forms.DialogResult.OK OrElse SEL.SelID = "" Then Exit Sub
            Dim VarTP As String = "", VarID As String = ""
            If k = 0 Then
                ' A computed variable comes as its item description, e.g. "C   H2O<S3>".
                LineSplitting(UCase(SEL.SelID), " ", VarTP, VarID)
                ' For C and NR, a VarID of H2O<S3> becomes S3:H2O: the text inside <> first, then
                ' the trimmed text before <.
                If VarTP = "C" OrElse VarTP = "NR" Then VarID = GetSubstring(VarID, "<", ">") & ":" & Trim(Strings.Left(VarID, InStr(VarID & "<", "<") - 1))
            Else
                ' frmSelec gives a measured variable's kind in SEL.DstTP, and "S3:H2O" for C and NR.
                VarTP = SEL.DstTP
                VarID = SEL.SelID
            End If
            ' A stream's flow (MF, HF, M) is an S in PSEN, for its evaluation and its checks.
            If IsVarStream(VarTP) Then VarTP = "S"
            ' The ":" appended first means the split always gives at least two pieces. T1 gives T1
            ' and an empty second ID, and S3:H2O gives S3 and H2O.
            Dim IDs() As String = (VarID & ":").Split(":"c)
            Parts(3 * k) = VarTP
            Parts(3 * k + 1) = IDs(0)
            Parts(3 * k + 2) = IDs(1)
        Next
        ' The six parts are joined by colons. H2O in S3 against a measured T1 of kind T gives
        ' [PSEN<C:S3:H2O:T:T1:>].
        Code_Append("[PSEN<" & String.Join(":", Parts) & ">]")
    End Sub

    Private Sub cmdBest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBest.Click
        ' Average of several measurements of one kind: [AVG([T<T1>];[T<T2>]...)]; the choice of
        ' variables ends with Cancel.
        SEL.DstTP = "TASKVAR"
        SEL.SelID = ""
        Dim F As New frmSelec
        If F.ShowDialog() <> Windows.Forms.DialogResult.OK OrElse SEL.SelID = "" Then Exit Sub
        Dim VarTP As String = SEL.SelID, Codes As New List(Of String), Code As String = "", Pos As Integer
        ' QtySelected is asked again for the same kind until it returns False, and references
        ' chosen twice are kept once. Fewer than two references give only a beep.
        Do While QtySelected(VarTP, Code, Pos)
            If Not Codes.Contains(Code) Then Codes.Add(Code)
        Loop
        If Codes.Count < 2 Then ErrBeep() : Exit Sub
        Code_Append("[AVG(" & String.Join(";", Codes) & ")]")
    End Sub

    Private Sub cmdBest2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBest2.Click
        ' One quantity read by several meters (tags) of a data source, averaged over the balance
        ' period: [AVGT([source]:[tag1;tag2...]:[unit])].
        SEL.DstTP = "DS"
        SEL.SelID = ""
        Dim F As New frmSelec
        If F.ShowDialog() <> Windows.Forms.DialogResult.OK OrElse SEL.SelID = "" Then Exit Sub
        ' The source ID is kept before SEL.SelID is reused for the tags.
        Dim SrcID As String = SEL.SelID, Tags As New List(Of String), SrcIdx As Integer = GetSourceIdx(SEL.SelID)
        ' The tag picker lists G_ImpTag: the chosen source's tags, loaded as the import settings do.
        LoadTagList(SrcIdx)
        G_ImpTag = CloneObj(ImpTag(SrcIdx))
        Do
            SEL.DstTP = "TL"
            SEL.SelID = ""
            F = New frmSelec
            If F.ShowDialog() <> Windows.Forms.DialogResult.OK OrElse SEL.SelID = "" Then Exit Do
            ' A tag chosen twice is kept once. The loop ends at the first cancelled or empty
            ' choice.
            If Not Tags.Contains(SEL.SelID) Then Tags.Add(SEL.SelID)
        Loop
        ' G_ImpTag is reset from ImpVal_Init whether or not any tags were chosen.
        G_ImpTag = CloneObj(ImpVal_Init)
        If Tags.Count = 0 Then ErrBeep() : Exit Sub
        SEL.DstTP = "TASKVAR"
        SEL.SelID = ""
        F = New frmSelec
        If F.ShowDialog() <> Windows.Forms.DialogResult.OK OrElse SEL.SelID = "" Then Exit Sub
        ' The unit comes from GetTaskUnit for the kind chosen last. Source S1, tags A and B and
        ' unit kPa give [AVGT([S1]:[A;B]:[kPa])].
        Code_Append("[AVGT([" & SrcID & "]:[" & String.Join(";", Tags) & "]:[" & GetTaskUnit(SEL.SelID, False) & "])]")
    End Sub

    ''' <summary>
    ''' A value read from a table of DATA\STRAPS.ACCDB: the tables of the kind (0 tanks, 1
    ''' densities, 2 viscosities, 3 auxiliary) are shown for editing, then a table and its argument
    ''' are chosen and [Mark table&lt;argument&gt;] is inserted.
    ''' </summary>
    Private Sub TableValue(ByVal TabIdx As Integer, ByVal TableTP As String, ByVal Mark As String, ByVal ArgTP As String)
        ' PAR.TabIdx is borrowed to pick the kind of tables frmStrap shows. PAR is cloned and put
        ' back around it so this dialog keeps its own tab.
        Dim PAR_Saved As TypePAR = CloneObj(PAR)
        PAR.TabIdx = TabIdx
        Dim FS As New frmStrap
        FS.ShowDialog()
        PAR = CloneObj(PAR_Saved)
        ' CloseStraps follows the table editor, as it does at Load and OK.
        CloseStraps()
        SEL.DstTP = TableTP
        SEL.SelID = ""
        Dim F As New frmSelec
        If F.ShowDialog() <> Windows.Forms.DialogResult.OK OrElse SEL.SelID = "" Then Exit Sub
        Dim TableID As String = SEL.SelID
        ' For auxiliary tables, GetStrapVarType takes the argument kind from the table itself. An
        ' empty kind inserts nothing, just as a cancelled choice does.
        If ArgTP = "" Then ArgTP = GetStrapVarType(TableID, "AUX", True)
        Dim Code As String = "", Pos As Integer
        If ArgTP = "" OrElse Not QtySelected(ArgTP, Code, Pos) Then Exit Sub
        ' Table D1 with argument T5 and mark & gives [&D1<T5>].
        Code_Append("[" & Mark & TableID & "<" & GetSubstring(Code, "<", ">") & ">]")
    End Sub

    Private Sub cmdStrp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStrp.Click
        TableValue(0, "STRP", "@", "V")
    End Sub

    Private Sub cmdMD_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMD.Click
        TableValue(1, "DENS", "&", "T")
    End Sub

    Private Sub cmdMDV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMDV.Click
        TableValue(2, "VISC", "~", "T")
    End Sub

    Private Sub cmdAT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAT.Click
        TableValue(3, "AUX", "#", "")
    End Sub

    ''' <summary>
    ''' A heat node chosen for the turbine builders (G_XNodePos, G_XNodeID).
    ''' </summary>
    Private Function IsHeatNodeSelected() As Boolean
        Dim Code As String = "", Pos As Integer
        If Not QtySelected("HN", Code, Pos) Then Return False
        G_XNodeID = GetSubstring(Code, "<", ">")
        ' The node's index in BDT.Node.ID is looked up in BDT.HNode.Node. A result of 0 makes the
        ' function return False.
        G_XNodePos = GetVectorIdx(1, GetVectorIdx(1, G_XNodeID, BDT.Node.ID), BDT.HNode.Node)
        Return G_XNodePos > 0
    End Function

    ''' <summary>
    ''' A turbine equation built in frmTE or frmStod (TE slot 0) is taken into the task and shown.
    ''' </summary>
    Private Sub TakeBuiltEquation(ByVal Builder As Form)
        TE.Initialize()
        TE.ID(0) = txtName.Text
        TE.Desc(0) = txtDesc.Text
        TE.UDE(0) = txtCode.Text
        ' There are three cases after OK. An ID already in the task is updated with its own Used.
        ' A new ID while a stored equation is shown renames that equation and updates it.
        ' Otherwise a new equation is added with the tab's Used.
        If Builder.ShowDialog() = Windows.Forms.DialogResult.OK AndAlso TE.ID(0) <> "" Then
            Dim EqPos As Integer = GetVectorIdx(1, TE.ID(0), BDT.UDE.ID)
            If EqPos > 0 Then
                UpdateEquation(TE.ID(0), TE.Desc(0), TE.UDE(0), BDT.UDE.Used(EqPos), EqPos)
            ElseIf L_EqPos > 0 Then
                RenameEquation(BDT.UDE.ID(L_EqPos), TE.ID(0))
                UpdateEquation(TE.ID(0), TE.Desc(0), TE.UDE(0), BDT.UDE.Used(L_EqPos), EqPos)
            Else
                AddEquation(TE.ID(0), TE.Desc(0), TE.UDE(0), UsedOfTab(), EqPos)
            End If
            FillListUDE(lstEquation, PAR.TabIdx)
            IgnoreClickOld = IgnoreClick
            IgnoreClick = True
            ' The row is selected with IgnoreClick set. ShowEquation then loads the result once
            ' and resets the Undo tags.
            lstEquation.SelectedIndex = GetListboxIdx(TE.ID(0), lstEquation)
            IgnoreClick = IgnoreClickOld
            ShowEquation(EqPos)
        End If
        ' TE is initialized whether or not the builder ended with OK.
        TE.Initialize()
    End Sub

    Private Sub cmdTE_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTE.Click
        ' An isentropic efficiency equation ([IEE(...)]) shown in the working area is edited as it
        ' is; otherwise it is built for the streams of a chosen heat node.
        G_XNodeID = ""
        If InStr(UCase(txtCode.Text), "[IEE(") = 0 AndAlso Not IsHeatNodeSelected() Then Exit Sub
        TakeBuiltEquation(New frmTE)
    End Sub

    Private Sub cmdStod_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStod.Click
        ' Unlike cmdTE, this always needs a heat node chosen first.
        If Not IsHeatNodeSelected() Then Exit Sub
        TakeBuiltEquation(New frmStod)
    End Sub

End Class
End Namespace
