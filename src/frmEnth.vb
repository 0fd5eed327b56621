' A dialog that builds a bracketed code string from a chosen function and its arguments, and on OK
' stores it in TE.UDE(0). Choosing the function through cmdF fills the selection state (L_FuncPos,
' L_FuncPos2, L_FuncID, L_SelFN, L_Args), and that state decides which argument boxes are enabled
' and shown in green. Each picker button passes a destination type and the current text to
' frmSelec through the shared SEL object, then reads SEL.SelID back. AcceptData checks every
' enabled field and assembles the string from that same selection state.
Option Strict Off
Option Explicit On

Namespace Torlafen.Net
Public Class frmEnth
  Dim L_SelPos As Integer
  Dim L_FuncPos As Integer
  ''' <summary>
  ''' Index from GetVarPos("F2", ...): 1 to 5 give prefix "F" with per-index blanking, above 5 give
  ''' "F2" plus the MF field, and 0 leaves "EM".
  ''' </summary>
  Dim L_FuncPos2 As Integer
  ''' <summary>
  ''' Prefix written into the code: "EM", "F" or "F2".
  ''' </summary>
  Dim L_FuncID As String
  Dim L_SelFN, L_SelID As String
  Dim L_Args As String
  Dim L_ListTP As String
  Dim L_Green, L_Pink As Color


  Private Sub frmEnth_Load(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles MyBase.Load
    L_SelPos = -1
    L_FuncPos = 0
    L_FuncPos2 = 0
    L_ListTP = TE.ID(0)
    L_Green = Color.FromArgb(255, 237, 254, 214)
    L_Pink = Color.FromArgb(255, 255, 240, 236)
    MyBase.BackColor = L_Pink
    ' Every argument picker starts disabled until a function is chosen.
    InitObjects()
    DescForm()
  End Sub

  Private Sub cmdOK_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdOK.Click
    Dim EnthCode As String
    EnthCode = ""
    ' AcceptData returns "" when a check fails, so the dialog stays open with focus on the empty
    ' field.
    AcceptData(EnthCode)
    If EnthCode = "" Then Exit Sub
    ' TE.Initialize runs first whenever IsArrayOK rejects TE.UDE, and only then is slot 0 written.
    If IsArrayOK(TE.UDE) = False Then TE.Initialize()
    TE.UDE(0) = EnthCode
    Me.DialogResult = System.Windows.Forms.DialogResult.OK
  End Sub

  Private Sub cmdHelp_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdHelp.Click
    ErrBeep()
  End Sub

  Private Sub cmdCancel_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdCancel.Click
    Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
  End Sub

  Private Sub cmdF_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdF.Click
    Dim StartPos As Integer
    Dim EndPos As Integer = 0
    ButtonClick(1)
    L_SelID = txtF.Text
    ' Reads the box after the picker closes, so a cancelled pick keeps the previous text.
    If L_SelID = "" Then Exit Sub
    L_SelPos = SEL.SelPos
    L_Args = GetSubstring(L_SelID, "(", ")", StartPos, EndPos)
    L_SelFN = L_SelID
    L_FuncPos = GetVarPos("F", L_SelID, "")
    L_FuncID = "EM"
    L_FuncPos2 = 0
    ' A name found in the "F" list keeps prefix "EM" and uses the whole selected text as its name.
    If L_FuncPos = 0 Then
      L_FuncPos2 = GetVarPos("F2", L_SelID, "")
      ' If StartPos is the 1-based position of "(", then "NAME(T,P)" gives StartPos 5 and L_SelFN
      ' "NAME".
      L_SelFN = L_SelID.Substring(0, StartPos - 1)
      Select Case L_FuncPos2
        Case 1 To 5 : L_FuncID = "F"
        Case Is > 5 : L_FuncID = "F2"
      End Select
    End If
    ' Resets all highlighting before the new function's arguments are marked.
    InitObjects()
    lblMF.Visible = (L_FuncPos2 > 5)
    txtMF.Visible = (L_FuncPos2 > 5)
    cmdMF.Visible = (L_FuncPos2 > 5)
    cmdMF.Enabled = (L_FuncPos2 > 5)
    ' InStr matches any "T" character in the argument text, not only a separate token.
    If InStr(L_Args, "T") > 0 Or L_FuncID = "EM" Then txtT.BackColor = L_Green : cmdT.BackColor = L_Green : cmdT.Enabled = True
    If InStr(L_Args, "P") > 0 Then txtP.BackColor = L_Green : cmdP.BackColor = L_Green : cmdP.Enabled = True
    ' Index 3 always enables X and shows lblRemX; AcceptData accepts an empty X for that index.
    If InStr(L_Args, "X") > 0 Or L_FuncPos2 = 3 Then txtX.BackColor = L_Green : cmdX.BackColor = L_Green : cmdX.Enabled = True
    lblRemX.Visible = (cmdX.Enabled And L_FuncPos2 = 3)
  End Sub

  Private Sub cmdMF_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdMF.Click
    ' The picker gets type "BF" for BRINE and "MF+" for every other name.
    If L_SelFN = "BRINE" Then SEL.DstTP = "BF" Else SEL.DstTP = "MF+"
    SEL.SelID = txtMF.Text
    Dim fSelec As frmSelec = New frmSelec()
    Dim DialogResult As System.Windows.Forms.DialogResult = fSelec.ShowDialog()
    fSelec.Dispose()
    If DialogResult = System.Windows.Forms.DialogResult.OK Then
      txtMF.Text = SEL.SelID
    End If
  End Sub

  Private Sub cmdT_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdT.Click
    ButtonClick(2)
  End Sub

  Private Sub cmdP_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdP.Click
    ButtonClick(3)
  End Sub

  Private Sub cmdX_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdX.Click
    ButtonClick(4)
  End Sub

  Public Sub DescForm()
    Me.Text = Msg(1886, -1) & ": "
    lblTitle.Text = Msg(1847, -1) & ": "
    lblMF.Text = Msg(132, -1)
    lblF.Text = Msg(2091, -1)
    lblT.Text = Msg(134, -1)
    lblP.Text = Msg(135, -1)
    lblX.Text = Msg(136, -1)
    lblRemX.Text = Msg(1468, -1)
    cmdOK.Text = Msg(616, -1)
    cmdCancel.Text = Msg(619, -1)
    cmdHelp.Text = Msg(643, -1)
    SetTooltipText(cmdF, Msg(634, -1), True)
    SetTooltipText(cmdMF, Msg(634, -1), True)
    SetTooltipText(cmdT, Msg(634, -1), True)
    SetTooltipText(cmdP, Msg(634, -1), True)
    SetTooltipText(cmdX, Msg(634, -1), True)
  End Sub

  ''' <summary>
  ''' Indices 1 to 4 map to the F, T, P and X boxes; other values open the picker with SEL left
  ''' unchanged and copy nothing back.
  ''' </summary>
  Public Sub ButtonClick(ByVal CmdIndex As Integer)
    Select Case CmdIndex
      Case 1 : SEL.DstTP = "EM" : SEL.SelID = txtF.Text
      Case 2 : SEL.DstTP = "T*" : SEL.SelID = txtT.Text
      Case 3 : SEL.DstTP = "P*" : SEL.SelID = txtP.Text
      Case 4 : SEL.DstTP = "X*" : SEL.SelID = txtX.Text
    End Select
    Dim fSelec As frmSelec = New frmSelec()
    Dim DialogResult As System.Windows.Forms.DialogResult = fSelec.ShowDialog()
    fSelec.Dispose()
    If DialogResult = System.Windows.Forms.DialogResult.OK Then
      Select Case CmdIndex
        Case 1 : txtF.Text = SEL.SelID
        Case 2 : txtT.Text = SEL.SelID
        Case 3 : txtP.Text = SEL.SelID
        Case 4 : txtX.Text = SEL.SelID
      End Select
    End If
  End Sub

  ''' <summary>
  ''' Checks run in the order F, MF, T, P, X, and only enabled fields are required.
  ''' </summary>
  Public Sub AcceptData(ByRef EnthCode As String)
    Dim FnStr, MfStr, Tstr, Pstr, Xstr As String
    EnthCode = ""
    FnStr = txtF.Text
    If FnStr = "" Then ErrBeep() : MsgBox(Msg(255, -1), MsgBoxStyle.Critical, lblTitle.Text) : cmdF.Focus() : Exit Sub
    MfStr = txtMF.Text
    Tstr = txtT.Text
    Pstr = txtP.Text
    Xstr = txtX.Text
    If cmdMF.Enabled Then
      If MfStr = "" Then ErrBeep() : MsgBox(Msg(59, -1), MsgBoxStyle.Critical, lblTitle.Text) : cmdMF.Focus() : Exit Sub
    End If
    If cmdT.Enabled Then
      If Tstr = "" Then ErrBeep() : MsgBox(Msg(256, -1), MsgBoxStyle.Critical, lblTitle.Text) : cmdT.Focus() : Exit Sub
    End If
    If cmdP.Enabled Then
      If Pstr = "" Then ErrBeep() : MsgBox(Msg(257, -1), MsgBoxStyle.Critical, lblTitle.Text) : cmdP.Focus() : Exit Sub
    End If
    If cmdX.Enabled Then
      If Xstr = "" And L_FuncPos2 <> 3 Then ErrBeep() : MsgBox(Msg(254, -1), MsgBoxStyle.Critical, lblTitle.Text) : cmdX.Focus() : Exit Sub
    End If
    If L_FuncPos > 0 Then
      ' With L_SelFN "ABC" and Tstr "300", the result is "[EM<ABC:300>]".
      EnthCode = "[" & L_FuncID & "<" & L_SelFN & ":" & Tstr & ">]"
    Else
      ' In the F2 form X is always blank, and indices 8 and 10 also blank P, e.g.
      ' "[F2<m:NAME:300:::>]".
      If L_FuncPos2 > 5 Then
        Xstr = ""
        Select Case L_FuncPos2
          Case 6
          Case 7
          Case 8 : Pstr = ""
          Case 9
          Case 10 : Pstr = ""
        End Select
        EnthCode = "[" & L_FuncID & "<" & MfStr & ":" & L_SelFN & ":" & Tstr & ":" & Pstr & ":" & Xstr & ">]"
      Else
        FnStr = "H2O"
        ' Index 1 drops T, index 2 drops P, indices 4 and 5 drop X, and index 3 keeps all three;
        ' with index 2, "[F<NAME:300::0.5>]".
        Select Case L_FuncPos2
          Case 1 : Tstr = ""
          Case 2 : Pstr = ""
          Case 3
          Case 4 : Xstr = ""
          Case 5 : Xstr = ""
        End Select
        EnthCode = "[" & L_FuncID & "<" & L_SelFN & ":" & Tstr & ":" & Pstr & ":" & Xstr & ">]"
      End If
    End If
  End Sub

  ''' <summary>
  ''' Sets the base state: F and MF are green, MF is hidden, and T, P and X are in the form colour
  ''' and disabled.
  ''' </summary>
  Public Sub InitObjects()
    lblTitle.BackColor = MyBase.BackColor
    lblF.BackColor = MyBase.BackColor
    txtF.BackColor = L_Green : cmdF.BackColor = L_Green
    lblMF.BackColor = MyBase.BackColor
    txtMF.BackColor = L_Green : cmdMF.BackColor = L_Green
    lblMF.Visible = False : txtMF.Visible = False : cmdMF.Visible = False : cmdMF.Enabled = False
    lblT.BackColor = MyBase.BackColor
    txtT.BackColor = MyBase.BackColor : cmdT.BackColor = MyBase.BackColor : cmdT.Enabled = False
    lblP.BackColor = MyBase.BackColor
    txtP.BackColor = MyBase.BackColor : cmdP.BackColor = MyBase.BackColor : cmdP.Enabled = False
    lblX.BackColor = MyBase.BackColor
    txtX.BackColor = MyBase.BackColor : cmdX.BackColor = MyBase.BackColor : cmdX.Enabled = False
    lblRemX.BackColor = MyBase.BackColor
    lblRemX.Visible = False
  End Sub

  ''' <summary>
  ''' Escape and F1 trigger Cancel and Help, and the key still goes on to the base handling.
  ''' </summary>
  Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean
    If keyData = Keys.Escape Then
      cmdCancel.PerformClick()
    ElseIf keyData = Keys.F1 Then
      cmdHelp.PerformClick()
    End If
    Return MyBase.ProcessDialogKey(keyData)
  End Function


End Class
End Namespace
