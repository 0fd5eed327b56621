' Edits one H2O efficiency equation. When no node is selected, Load takes apart the stored
' TE.UDE(0) text; otherwise it reads the current node's streams. The user then picks inlet and
' outlet variables, an efficiency and an optional ideal outlet T and X, and the result is written
' back as an [IEE(...)] equation text. Two parallel sets of five combos (stream, function, T, P,
' X) feed the cboInput_Click and cboOutput_Click dispatchers, which share the IgnoreClick flag so
' that selections made in code do not run the handlers again. The function combo decides which of
' T, P and X take part, and AcceptData, InputOK, OutputOK and DemountUDE all follow that same
' choice. OK runs DataOK, then AcceptData, then checks the name against BDT.UDE before copying
' into TE.
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D

Namespace Torlafen.Net
Public Class frmTE
#Region "DECLARATIONS"
  ''' <summary>
  ''' Drawing surface shared with DrawLine; it is set and disposed inside DrawTurbine, so DrawLine
  ''' works only between those two points.
  ''' </summary>
  Dim gr As Graphics
  ''' <summary>
  ''' Equation name as it was at load; cmdOK compares the new name against it to tell an unchanged
  ''' name from a rename or a clash with another equation.
  ''' </summary>
  Dim L_ID As String
  Dim L_Desc As String
  ''' <summary>
  ''' True when PAR.TabIdx is 2. In that mode the "[V&lt;...&gt;]-" prefix is left out, DataOK asks
  ''' before replacing an existing link, and cmdOK links the equation to the chosen auxiliary.
  ''' </summary>
  Dim L_PostProc As Boolean
  ''' <summary>
  ''' Usage texts from UsageMessage for the efficiency, ideal T and ideal X; an empty text keeps the
  ''' matching yellow info box disabled.
  ''' </summary>
  Dim L_AuxInfo As String
  Dim L_TempInfo As String
  Dim L_WetnInfo As String
  ''' <summary>
  ''' Stream names taken from Strm2D column 0, in the same order as the rows.
  ''' </summary>
  Dim L_Strm() As String
  ''' <summary>
  ''' Inlet T, P and X identifiers gathered over all inlet H2O streams; the "2" arrays below hold
  ''' the same for the outlet.
  ''' </summary>
  Dim L_Temp() As String
  Dim L_Pres() As String
  Dim L_Wetn() As String
  Dim L_Temp2() As String
  Dim L_Pres2() As String
  Dim L_Wetn2() As String
  ''' <summary>
  ''' Slot 0 is the stream, 1 the function, 2 T, 3 P and 4 X; GetDstTP and the HNode.Func columns
  ''' follow the same order.
  ''' </summary>
  Dim L_cboInput() As ComboBox
  Dim L_cboOutput() As ComboBox

#End Region

  Private Sub frmTE_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    ' These arrays must exist before any combo event reaches cboInput_Click or cboOutput_Click,
    ' which index them.
    L_cboInput = New ComboBox(4) {cboInput1, cboInput2, cboInput3, cboInput4, cboInput5}
    L_cboOutput = New ComboBox(4) {cboOutput1, cboOutput2, cboOutput3, cboOutput4, cboOutput5}
    Dim i As Integer
    ' Starts with no rows; either DemountUDE gives it two rows (inlet, outlet) or NStrms_CurrArray
    ' fills it with the node's streams.
    Dim Strm2D(,) As String = New String(-1, -1) {}
    Dim EfficID As String = Nothing
    Dim TempID As String = Nothing
    Dim WetnID As String = Nothing
    If G_XNodeID = "" Then
      DemountUDE(TE.UDE(0), Strm2D, EfficID, TempID, WetnID)
      ' The prefixes give the first letters "i" and "o" that the stream loop below uses to pick
      ' the side; after Mid$ drops that letter, the combos show "i-" or "o-" and the message text.
      Strm2D(0, 0) = "ii-" & Msg(2074)
      Strm2D(1, 0) = "oo-" & Msg(2074)
      txtEffic.Text = EfficID
      txtIdealT.Text = TempID
      txtIdealX.Text = WetnID

      ' Each lookup fills its info text, which decides below whether the yellow box is offered.
      Call UsageMessage("V", GetVectorIdx(1, EfficID, BDT.A.ID), L_AuxInfo, 0, False, False)
      Call UsageMessage("T", GetVectorIdx(1, TempID, BDT.T.ID), L_TempInfo, 0, False, False)
      Call UsageMessage("X", GetVectorIdx(1, WetnID, BDT.X.ID), L_WetnInfo, 0, False, False)

      If L_AuxInfo <> "" Then
        SetTooltipText(txtAuxTE, Msg(2277) & " ...", True)
        txtAuxTE.Enabled = True
        txtAuxTE.BackColor = Color.Yellow
      End If
      If L_TempInfo <> "" Then
        SetTooltipText(txtTempTE, Msg(2277) & " ...", True)
        txtTempTE.Enabled = True
        txtTempTE.BackColor = Color.Yellow
      End If
      If L_WetnInfo <> "" Then
        SetTooltipText(txtWetnTE, Msg(2277) & " ...", True)
        txtWetnTE.Enabled = True
        txtWetnTE.BackColor = Color.Yellow
      End If
    Else
      ' With a node selected, usage info is not looked up, so the three info boxes stay disabled.
      NStrms_CurrArray(BDT.HNode.Node(G_XNodePos), Strm2D)
      txtAuxTE.Enabled = False
      txtAuxTE.BackColor = BackColor
      txtTempTE.Enabled = False
      txtTempTE.BackColor = BackColor
      txtWetnTE.Enabled = False
      txtWetnTE.BackColor = BackColor
    End If
    Call SortAndOrderArray(0, Strm2D, 0)

    L_ID = TE.ID(0)
    L_Desc = TE.Desc(0)
    ' Tab index 2 marks post-processing mode for the whole dialog.
    L_PostProc = (PAR.TabIdx = 2)

    txtName.Text = TE.ID(0)
    txtDesc.Text = TE.Desc(0)

    ReDim L_Strm(0)
    ReDim L_Temp(0)
    ReDim L_Pres(0)
    ReDim L_Wetn(0)
    ReDim L_Temp2(0)
    ReDim L_Pres2(0)
    ReDim L_Wetn2(0)
    ' UBound on a 2-D array gives the last row, so each stream row adds one name.
    For i = 0 To UBound(Strm2D)
      EnhanceList(L_Strm, Strm2D(i, 0))
    Next i

    For i = 0 To 1
      L_cboInput(i).Items.Clear()
      L_cboOutput(i).Items.Clear()
    Next i

    ' The loop reads L_Strm and Strm2D with the same i, so it relies on L_Strm keeping the rows'
    ' order.
    For i = 0 To UBound(L_Strm)
      ' Only H2O streams are listed (a shorter model name, e.g. a heat function's, is none), and
      ' the first letter of the stream name picks the side.
      Select Case Mid$(Strm2D(i, 1), 1, 3)
        Case "H2O"
          ' Each side's T, P and X lists collect values from every stream of that side, not just
          ' from the stream later chosen.
          If L_Strm(i).Substring(0, 1) = "i" Then
            L_cboInput(0).Items.Add(Mid$(L_Strm(i), 2))
            EnhanceList(L_Temp, Strm2D(i, 2))
            EnhanceList(L_Pres, Strm2D(i, 3))
            EnhanceList(L_Wetn, Strm2D(i, 4))
          ElseIf L_Strm(i).Substring(0, 1) = "o" Then
            L_cboOutput(0).Items.Add(Mid$(L_Strm(i), 2))
            EnhanceList(L_Temp2, Strm2D(i, 2))
            EnhanceList(L_Pres2, Strm2D(i, 3))
            EnhanceList(L_Wetn2, Strm2D(i, 4))
          End If
      End Select
    Next i

    Dim Fct2D(,) As String = New String(-1, -1) {}
    ' The function names go into combo 1 of both sides in the same order; the SelectedIndex values
    ' 0 to 4 that cboInput_Click, cboOutput_Click and AcceptData test refer to this order.
    FillFuncArray4(Fct2D)
    For i = 0 To UBound(Fct2D)
      L_cboInput(1).Items.Add(Fct2D(i, 0))
      L_cboOutput(1).Items.Add(Fct2D(i, 0))
    Next i
    ' FillInput and FillOutput put a blank item at index 0, so index 0 in combos 2 to 4 means "not
    ' set".
    FillInput(2, L_Temp)
    FillOutput(2, L_Temp2)
    FillInput(3, L_Pres)
    FillOutput(3, L_Pres2)
    FillInput(4, L_Wetn)
    FillOutput(4, L_Wetn2)

    ' The placeholder is appended as the last item of combos 2 to 4; choosing it opens the picker,
    ' and the click handlers keep it last.
    Dim Unknown As String = "<" & Msg(2271) & ">"
    ' Raised so that selections made here do not run the combo handlers.
    IgnoreClick = True
    For i = 2 To L_cboInput.Length - 1
      L_cboInput(i).Items.Add(Unknown)
      L_cboOutput(i).Items.Add(Unknown)
      L_cboInput(i).SelectedIndex = 0
      L_cboOutput(i).SelectedIndex = 0

      ' Tag keeps the last confirmed index (here "0", the blank); a cancelled picker restores it.
      L_cboInput(i).Tag = Trim(Str$(L_cboInput(i).SelectedIndex))
      L_cboOutput(i).Tag = Trim(Str$(L_cboOutput(i).SelectedIndex))
    Next i
    IgnoreClick = False

    DescForm()
    DrawTurbine()

    SetTooltipText(fraIdeal, Msg(1468), True)
    SetTooltipText(fraCalcul, Msg(1468), True)
    If Not L_PostProc Then
      SetTooltipText(fraCalcul, Msg(1469), True)
    End If

    If G_XNodeID = "" Then
      ' SetCombos selects the parsed function and variables; the stream combos stay disabled
      ' because there is no node to read streams from.
      SetCombos(Strm2D)
      L_cboInput(0).Enabled = False
      L_cboOutput(0).Enabled = False
    Else
      ' With exactly one candidate stream, selecting it raises SelectedIndexChanged, which fills
      ' that side's function and variable combos from the node.
      If L_cboInput(0).Items.Count = 1 Then L_cboInput(0).SelectedIndex = 0
      If L_cboOutput(0).Items.Count = 1 Then L_cboOutput(0).SelectedIndex = 0
    End If

    Refresh()
  End Sub

  Private Sub txtAuxTE_TextChanged(sender As Object, e As EventArgs) Handles txtAuxTE.TextChanged
  End Sub

  Private Sub txtAuxTE_Click(sender As Object, e As EventArgs) Handles txtAuxTE.Click
    ' Nothing is shown until an efficiency is chosen and its usage text is non-empty.
    If txtEffic.Text = "" Then Exit Sub
    If L_AuxInfo = "" Then Exit Sub
    Dim Pos As Integer = GetVectorIdx(1, txtEffic.Text, BDT.A.ID)
    MsgBox(L_AuxInfo, vbInformation, Msg(223) & " """ & txtEffic.Text & """:")
  End Sub

  Private Sub txtAuxTE_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtAuxTE.KeyPress
    ' Each key press sounds the error beep.
    Dim KeyPressed As Integer = Asc(e.KeyChar)
    e.KeyChar = Chr(KeyPressed)
    ErrBeep()
  End Sub

  Private Sub txtTempTE_TextChanged(sender As Object, e As EventArgs) Handles txtTempTE.TextChanged
  End Sub

  Private Sub txtTempTE_Click(sender As Object, e As EventArgs) Handles txtTempTE.Click
    If txtIdealT.Text = "" Then Exit Sub
    If L_TempInfo = "" Then Exit Sub
    Dim Pos As Integer = GetVectorIdx(1, txtIdealT.Text, BDT.T.ID)
    MsgBox(L_TempInfo, vbInformation, Msg(134) & " """ & txtIdealT.Text & """:")
  End Sub

  Private Sub txtTempTE_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtTempTE.KeyPress
    Dim KeyPressed As Integer = Asc(e.KeyChar)
    e.KeyChar = Chr(KeyPressed)
    ErrBeep()
  End Sub

  Private Sub txtWetnTE_TextChanged(sender As Object, e As EventArgs) Handles txtWetnTE.TextChanged
  End Sub

  Private Sub txtWetnTE_Click(sender As Object, e As EventArgs) Handles txtWetnTE.Click
    If txtIdealX.Text = "" Then Exit Sub
    If L_WetnInfo = "" Then Exit Sub
    Dim Pos As Integer = GetVectorIdx(1, txtIdealX.Text, BDT.X.ID)
    MsgBox(L_WetnInfo, vbInformation, Msg(136) & " """ & txtIdealX.Text & """:")
  End Sub

  Private Sub txtWetnTE_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtWetnTE.KeyPress
    Dim KeyPressed As Integer = Asc(e.KeyChar)
    e.KeyChar = Chr(KeyPressed)
    ErrBeep()
  End Sub

  Private Sub txtName_TextChanged(sender As Object, e As EventArgs) Handles txtName.TextChanged
  End Sub

  Private Sub txtName_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtName.KeyPress
    ' The key is upper-cased and passed to AllowedKeys, and the code it holds afterwards is
    ' written back as the typed character.
    Dim KeyPressed As Integer = Asc(e.KeyChar.ToString.ToUpper())
    AllowedKeys("NAME", KeyPressed)
    e.KeyChar = Chr(KeyPressed)
  End Sub

  Private Sub txtDesc_TextChanged(sender As Object, e As EventArgs) Handles txtDesc.TextChanged
  End Sub

  Private Sub txtDesc_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtDesc.KeyPress
    Dim KeyPressed As Integer = Asc(e.KeyChar.ToString)
    AllowedKeys("DESC", KeyPressed)
    e.KeyChar = Chr(KeyPressed)
  End Sub

  ''' <summary>
  ''' Combos 1 and 2 react to every change of selection, including changes made in code while
  ''' IgnoreClick is False; combos 3 to 5 react only to the Click event.
  ''' </summary>
  Private Sub cboInput1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboInput1.SelectedIndexChanged
    cboInput_Click(0)
  End Sub

  Private Sub cboInput2_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboInput2.SelectedIndexChanged
    cboInput_Click(1)
  End Sub

  Private Sub cboInput3_Click(sender As Object, e As EventArgs) Handles cboInput3.Click
    cboInput_Click(2)
  End Sub

  Private Sub cboInput4_Click(sender As Object, e As EventArgs) Handles cboInput4.Click
    cboInput_Click(3)
  End Sub

  Private Sub cboInput5_Click(sender As Object, e As EventArgs) Handles cboInput5.Click
    cboInput_Click(4)
  End Sub

  Private Sub cboOutput1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboOutput1.SelectedIndexChanged
    cboOutput_Click(0)
  End Sub

  Private Sub cboOutput2_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboOutput2.SelectedIndexChanged
    cboOutput_Click(1)
  End Sub

  Private Sub cboOutput3_Click(sender As Object, e As EventArgs) Handles cboOutput3.Click
    cboOutput_Click(2)
  End Sub

  Private Sub cboOutput4_Click(sender As Object, e As EventArgs) Handles cboOutput4.Click
    cboOutput_Click(3)
  End Sub

  Private Sub cboOutput5_Click(sender As Object, e As EventArgs) Handles cboOutput5.Click
    cboOutput_Click(4)
  End Sub

  Private Sub cmdEffic_Click(sender As Object, e As EventArgs) Handles cmdEffic.Click
    ' The selection form reads its target type, preset ID and position from the shared SEL record
    ' and writes the chosen ID back to SEL.SelID.
    SEL.DstTP = "VID"
    SEL.SelID = txtEffic.Text
    SEL.SelPos = 0
    Dim NewForm As New frmSelec
    Dim DR As DialogResult = NewForm.ShowDialog()
    If DR = DialogResult.OK Then
      txtEffic.Text = SEL.SelID
      Dim Pos As Integer = GetVectorIdx(1, txtEffic.Text, BDT.A.ID)
      Call UsageMessage("V", Pos, L_AuxInfo, 0, False, False)

      SetTooltipText(txtAuxTE, Msg(2277) & " ...", True)
      txtAuxTE.Enabled = True
      txtAuxTE.BackColor = Color.Yellow
    End If
    ' Reached after OK with no usage text, and also after Cancel when no text was there before; in
    ' both cases the box returns to the frame's tooltip and is disabled.
    If L_AuxInfo = "" Then
      'Reset previous info
      SetTooltipText(txtAuxTE, GetTooltipText(fraCalcul), True)
      txtAuxTE.Enabled = False
      txtAuxTE.BackColor = BackColor
    End If
  End Sub

  Private Sub cmdEffic2_Click(sender As Object, e As EventArgs) Handles cmdEffic2.Click
    ' Same as cmdEffic_Click except for the target type passed to the selection form.
    SEL.DstTP = "V*"
    SEL.SelID = txtEffic.Text
    SEL.SelPos = 0
    Dim NewForm As New frmSelec
    Dim DR As DialogResult = NewForm.ShowDialog()
    If DR = DialogResult.OK Then
      txtEffic.Text = SEL.SelID
      Dim Pos As Integer = GetVectorIdx(1, txtEffic.Text, BDT.A.ID)
      Call UsageMessage("V", Pos, L_AuxInfo, 0, False, False)

      SetTooltipText(txtAuxTE, Msg(2277) & " ...", True)
      txtAuxTE.Enabled = True
      txtAuxTE.BackColor = Color.Yellow
    End If
    If L_AuxInfo = "" Then
      'Reset previous info
      SetTooltipText(txtAuxTE, GetTooltipText(fraCalcul), True)
      txtAuxTE.Enabled = False
      txtAuxTE.BackColor = BackColor
    End If
  End Sub

  Private Sub cmdIdealT_Click(sender As Object, e As EventArgs) Handles cmdIdealT.Click
    SEL.DstTP = "TID"
    SEL.SelID = txtIdealT.Text
    SEL.SelPos = 0
    Dim NewForm As New frmSelec
    Dim DR As DialogResult = NewForm.ShowDialog()
    If DR = DialogResult.OK Then
      txtIdealT.Text = SEL.SelID
      Dim Pos As Integer = GetVectorIdx(1, txtIdealT.Text, BDT.T.ID)
      Call UsageMessage("T", Pos, L_TempInfo, 0, False, False)

      SetTooltipText(txtTempTE, Msg(2277) & " ...", True)
      txtTempTE.Enabled = True
      txtTempTE.BackColor = Color.Yellow
    End If
    If L_TempInfo = "" Then
      'Reset previous info
      SetTooltipText(txtTempTE, GetTooltipText(fraIdeal), True)
      txtTempTE.Enabled = False
      txtTempTE.BackColor = BackColor
    End If
  End Sub

  Private Sub cmdIdealT2_Click(sender As Object, e As EventArgs) Handles cmdIdealT2.Click
    SEL.DstTP = "T*"
    SEL.SelID = txtIdealT.Text
    SEL.SelPos = 0
    Dim NewForm As New frmSelec
    Dim DR As DialogResult = NewForm.ShowDialog()
    If DR = DialogResult.OK Then
      txtIdealT.Text = SEL.SelID
      Dim Pos As Integer = GetVectorIdx(1, txtIdealT.Text, BDT.T.ID)
      Call UsageMessage("T", Pos, L_TempInfo, 0, False, False)

      SetTooltipText(txtTempTE, Msg(2277) & " ...", True)
      txtTempTE.Enabled = True
      txtTempTE.BackColor = Color.Yellow
    End If
    If L_TempInfo = "" Then
      'Reset previous info
      SetTooltipText(txtTempTE, GetTooltipText(fraIdeal), True)
      txtTempTE.Enabled = False
      txtTempTE.BackColor = BackColor
    End If
  End Sub

  Private Sub cmdIdealX_Click(sender As Object, e As EventArgs) Handles cmdIdealX.Click
    SEL.DstTP = "XID"
    SEL.SelID = txtIdealX.Text
    SEL.SelPos = 0
    Dim NewForm As New frmSelec
    Dim DR As DialogResult = NewForm.ShowDialog()
    If DR = DialogResult.OK Then
      txtIdealX.Text = SEL.SelID
      Dim Pos As Integer = GetVectorIdx(1, txtIdealX.Text, BDT.X.ID)
      Call UsageMessage("X", Pos, L_WetnInfo, 0, False, False)

      SetTooltipText(txtWetnTE, Msg(2277) & " ...", True)
      txtWetnTE.Enabled = True
      txtWetnTE.BackColor = Color.Yellow
    End If
    If L_WetnInfo = "" Then
      'Reset previous info
      SetTooltipText(txtWetnTE, GetTooltipText(fraIdeal), True)
      txtWetnTE.Enabled = False
      txtWetnTE.BackColor = BackColor
    End If
  End Sub

  Private Sub cmdIdealX2_Click(sender As Object, e As EventArgs) Handles cmdIdealX2.Click
    SEL.DstTP = "X*"
    SEL.SelID = txtIdealX.Text
    SEL.SelPos = 0
    Dim NewForm As New frmSelec
    Dim DR As DialogResult = NewForm.ShowDialog()
    If DR = DialogResult.OK Then
      txtIdealX.Text = SEL.SelID
      Dim Pos As Integer = GetVectorIdx(1, txtIdealX.Text, BDT.X.ID)
      Call UsageMessage("X", Pos, L_WetnInfo, 0, False, False)

      SetTooltipText(txtWetnTE, Msg(2277) & " ...", True)
      txtWetnTE.Enabled = True
      txtWetnTE.BackColor = Color.Yellow
    End If
    If L_WetnInfo = "" Then
      'Reset previous info
      SetTooltipText(txtWetnTE, GetTooltipText(fraIdeal), True)
      txtWetnTE.Enabled = False
      txtWetnTE.BackColor = BackColor
    End If
  End Sub

  Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
    ' Validation comes first, so AcceptData only builds text from a complete set of choices.
    If Not DataOK() Then Exit Sub
    Dim UDE(-1) As String
    AcceptData(UDE)

    TE.Ext(0) = ""
    TE.ID(0) = txtName.Text
    ' A result above 0 means an equation with this name already exists in BDT.UDE.
    TE.Pos(0) = GetVectorIdx(1, TE.ID(0), BDT.UDE.ID)

    Dim Msg1 As String = ""
    Dim Msg2 As String = ""
    Dim DifID As String = ""

    ' Only existing equations whose Used value is 0 or 3 count as clashes; 3 is also the value
    ' this method writes when it links an equation to an auxiliary.
    If TE.Pos(0) > 0 Then
      If BDT.UDE.Used(TE.Pos(0)) = 0 OrElse
         BDT.UDE.Used(TE.Pos(0)) = 3 Then
        DifID = BDT.UDE.ID(TE.Pos(0))
      End If
    End If
    ' Finding the dialog's own original name is not a clash.
    If DifID = L_ID Then DifID = ""
    If DifID <> "" Then
      Msg1 = Msg(229) & " """ & DifID & """: "
      Msg1 &= frmUDE.GetTypeDesc(DifID)
      Msg2 = Msg(233)
      MsgBox(Msg2, vbExclamation, Msg1)
      txtName.Focus()
      Exit Sub
    End If

    Msg1 = Msg(229) & " """ & TE.ID(0) & """:"
    Dim FirstPos As Integer = GetVectorIdx(1, L_ID, BDT.UDE.ID)
    ' The name belongs to an existing equation other than the one being edited, so the user must
    ' confirm before going on.
    Dim NewID As Boolean = ((TE.Pos(0) > 0) And (FirstPos > 0) And (TE.Pos(0) <> FirstPos))
    If NewID Then
      Msg2 = Msg(233) & vbCrLf
      Msg2 &= Msg(892)
    ElseIf (TE.ID(0) = L_ID & "&" & TE.Ext(0)) Or (TE.ID(0) = L_ID) Then
      If FirstPos > 0 Then
        Dim Changed As Boolean = (txtDesc.Text <> L_Desc)
        ' The stored body is converted with False before it is compared, so both sides are in the
        ' form AcceptData produces; a changed description or body asks for confirmation.
        Dim OldUDE As String = ConvertReferences(BDT.UDE.Body(FirstPos), False)
        Changed = (Changed Or (UDE(0) <> OldUDE))
        If Changed Then
          Msg2 = Msg(811)
        End If
      End If
    Else
      ' Any other name is a rename: the message shows the old and the new name.
      Msg2 = Msg(284) & " " & L_ID & vbCrLf
      Msg2 &= Msg(225) & " " & txtName.Text & vbCrLf & vbCrLf
      Msg2 &= Msg(1743)
    End If
    If Msg2 <> "" Then
      ErrBeep()
      If MsgBox(Msg2, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, Msg1) <> MsgBoxResult.Yes Then Exit Sub
    End If

    TE.Desc(0) = txtDesc.Text
    ' Converted back with True before storing, the reverse of the comparison above.
    TE.UDE(0) = ConvertReferences(UDE(0), True)

    If L_PostProc Then
      Dim Pos As Integer = GetVectorIdx(1, txtEffic.Text, BDT.A.ID)
      ' Links the efficiency auxiliary to this equation's position and marks that equation with
      ' Used = 3.
      BDT.PrepAux(Pos).UDE = TE.Pos(0)
      BDT.UDE.Used(TE.Pos(0)) = 3
    End If
    DialogResult = DialogResult.OK
  End Sub

  Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
    DialogResult = DialogResult.Cancel
  End Sub

  Private Sub cmdHelp_Click(sender As Object, e As EventArgs) Handles cmdHelp.Click
    ShowHelpByID(Me, Me.Tag.ToString())
  End Sub

  Private Sub cboInput_Click(ByVal Index As Integer)
    ' Handlers run again when this code sets SelectedIndex; the flag stops that, and every exit
    ' path must clear it again.
    If IgnoreClick Then Exit Sub
    IgnoreClick = True

    Select Case Index
      Case 0
        Dim Nd As Integer = BDT.HNode.Node(G_XNodePos)
        Dim HNodePos As Integer = G_XNodePos
        ' A result of 0 means the text names no stream of this node, and nothing is filled.
        Dim IStrmPos As Integer = GetIStrmPos(L_cboInput(0).Text, Nd)

        If IStrmPos <> 0 Then
          Dim StrmVar As String
          Dim Pos As Integer
          For i As Integer = 1 To L_cboInput.Length - 1
            StrmVar = ""
            Select Case i
              ' Func columns 0 to 3 of the stream hold the function, T, P and X indexes; the
              ' function index is made positive before the IHF.ID lookup.
              Case 1 : StrmVar = IHF.ID(Math.Abs(BDT.HNode.Func(HNodePos, IStrmPos, 0)))
              Case 2 : StrmVar = BDT.T.ID(BDT.HNode.Func(HNodePos, IStrmPos, 1))
              Case 3 : StrmVar = BDT.P.ID(BDT.HNode.Func(HNodePos, IStrmPos, 2))
              Case 4 : StrmVar = BDT.X.ID(BDT.HNode.Func(HNodePos, IStrmPos, 3))
            End Select
            ' Preset to 0 so that an empty variable selects item 0; for combos 2 to 4 that is the
            ' blank item, and a name not found (-1) leaves the selection alone.
            Pos = 0
            If StrmVar <> "" Then
              Pos = GetObjectIdx(StrmVar, L_cboInput(i))
            End If
            If Pos > -1 Then L_cboInput(i).SelectedIndex = Pos
          Next i
        End If
      Case 1
        ' The function index decides which variable is left out: index 0 disables T, index 1
        ' disables P, and any other index, including none (-1), disables X. AcceptData blanks the
        ' same slot.
        Select Case L_cboInput(1).SelectedIndex
          Case 0
            L_cboInput(2).Enabled = False
            L_cboInput(3).Enabled = True
            L_cboInput(4).Enabled = True
          Case 1
            L_cboInput(2).Enabled = True
            L_cboInput(3).Enabled = False
            L_cboInput(4).Enabled = True
          Case Else
            L_cboInput(2).Enabled = True
            L_cboInput(3).Enabled = True
            L_cboInput(4).Enabled = False
        End Select
      Case Else
        Dim StrTP As String = L_cboInput(Index).Text
        ' Only an item with text between "<" and ">", as the placeholder has, opens the picker;
        ' choosing any other item just keeps it selected.
        Dim SubStr As String = GetSubstring(StrTP, "<", ">", 0, 0)
        If SubStr = "" Then
          IgnoreClick = False
          Exit Sub
        End If
        SEL.DstTP = GetDstTP(Index)
        SEL.SelPos = 0
        Dim NewForm As New frmSelec
        Dim DR As DialogResult = NewForm.ShowDialog()

        If DR <> DialogResult.OK Then
          ' Cancel returns to the index saved in Tag.
          L_cboInput(Index).SelectedIndex = CInt(Val(L_cboInput(Index).Tag))
          IgnoreClick = False
          Exit Sub
        End If
        Dim Pos As Integer = GetObjectIdx(SEL.SelID, L_cboInput(Index))
        ' For a new ID, the placeholder's slot (always last) takes the ID and the placeholder is
        ' added again at the end. For example, with items "", "T1", "<...>", picking "T9" gives
        ' "", "T1", "T9", "<...>" with index 2 selected.
        If Pos = -1 Then
          Pos = L_cboInput(Index).Items.Count - 1
          L_cboInput(Index).Items(Pos) = SEL.SelID
          L_cboInput(Index).Items.Add(StrTP)
        End If
        L_cboInput(Index).SelectedIndex = Pos
        L_cboInput(Index).Tag = CInt(Val(L_cboInput(Index).SelectedIndex))
    End Select
    IgnoreClick = False
  End Sub

  Private Sub cboOutput_Click(ByVal Index As Integer)
    ' Mirrors cboInput_Click for the outlet. It also switches each variable combo's Enabled state
    ' while copying the node's values, and DataOK later reads those states.
    If IgnoreClick Then Exit Sub
    IgnoreClick = True

    Select Case Index
      Case 0
        Dim Nd As Integer = BDT.HNode.Node(G_XNodePos)
        Dim HNodePos As Integer = G_XNodePos
        Dim IStrmPos As Integer = GetIStrmPos(L_cboOutput(0).Text, Nd)

        If IStrmPos <> 0 Then
          Dim StrmVar As String
          Dim Pos As Integer
          For i As Integer = 1 To L_cboOutput.Length - 1
            StrmVar = ""
            Select Case i
              Case 1 : StrmVar = IHF.ID(Math.Abs(BDT.HNode.Func(HNodePos, IStrmPos, 0)))
              Case 2 : StrmVar = BDT.T.ID(BDT.HNode.Func(HNodePos, IStrmPos, 1))
              Case 3 : StrmVar = BDT.P.ID(BDT.HNode.Func(HNodePos, IStrmPos, 2))
              Case 4 : StrmVar = BDT.X.ID(BDT.HNode.Func(HNodePos, IStrmPos, 3))
            End Select
            Pos = 0
            If StrmVar <> "" Then
              Pos = GetObjectIdx(StrmVar, L_cboOutput(i))
            Else
              L_cboOutput(i).Enabled = False
            End If
            If Pos > -1 Then
              L_cboOutput(i).SelectedIndex = Pos
              L_cboOutput(i).Enabled = True
            End If
          Next i
        End If
      Case 1
        ' Indexes 2, 3 and 4 all disable X. Unlike the inlet version, no selection (-1) leaves the
        ' Enabled states unchanged.
        Select Case L_cboOutput(1).SelectedIndex
          Case 0
            L_cboOutput(2).Enabled = False
            L_cboOutput(3).Enabled = True
            L_cboOutput(4).Enabled = True
          Case 1
            L_cboOutput(2).Enabled = True
            L_cboOutput(3).Enabled = False
            L_cboOutput(4).Enabled = True
          Case 2
            L_cboOutput(2).Enabled = True
            L_cboOutput(3).Enabled = True
            L_cboOutput(4).Enabled = False
          Case 3
            L_cboOutput(2).Enabled = True
            L_cboOutput(3).Enabled = True
            L_cboOutput(4).Enabled = False
          Case 4
            L_cboOutput(2).Enabled = True
            L_cboOutput(3).Enabled = True
            L_cboOutput(4).Enabled = False
        End Select
      Case Else
        Dim StrTP As String = L_cboOutput(Index).Text
        Dim SubStr As String = GetSubstring(StrTP, "<", ">", 0, 0)
        If SubStr = "" Then
          IgnoreClick = False
          Exit Sub
        End If
        SEL.DstTP = GetDstTP(Index)
        SEL.SelPos = 0
        Dim NewForm As New frmSelec
        Dim DR As DialogResult = NewForm.ShowDialog()

        If DR <> DialogResult.OK Then
          L_cboOutput(Index).SelectedIndex = CInt(Val(L_cboOutput(Index).Tag))
          IgnoreClick = False
          Exit Sub
        End If
        Dim Pos As Integer = GetObjectIdx(SEL.SelID, L_cboOutput(Index))
        If Pos = -1 Then
          Pos = L_cboOutput(Index).Items.Count - 1
          L_cboOutput(Index).Items(Pos) = SEL.SelID
          L_cboOutput(Index).Items.Add(StrTP)
        End If
        L_cboOutput(Index).SelectedIndex = Pos
        L_cboOutput(Index).Tag = CInt(Val(L_cboOutput(Index).SelectedIndex))
    End Select
    IgnoreClick = False
  End Sub

  Public Sub DescForm()
    Me.Text = Msg(2266) & " '" & G_XNodeID & "': " & Msg(2267)
    ' An empty description takes the window caption as its default.
    If txtDesc.Text = "" Then txtDesc.Text = Me.Text
    lblEquation.Text = Msg(229)
    lblDesc.Text = Msg(124)
    fraInput.Text = UCase(Msg(517)) & ": " & Msg(443)
    fraOutput.Text = UCase(Msg(517)) & ": " & Msg(444)

    Label1.Text = Msg(132)
    Label2.Text = Msg(2091)
    Label3.Text = Msg(134)            'Temp
    Label4.Text = Msg(135)            'Pres
    Label5.Text = Msg(136)            'Wetn

    Label11.Text = Msg(132)
    Label12.Text = Msg(2091)
    Label13.Text = Msg(134)
    Label14.Text = Msg(135)
    Label15.Text = Msg(136)

    SetTooltipText(L_cboInput(0), Msg(1468), True)
    SetTooltipText(L_cboOutput(0), Msg(1468), True)

    fraCalcul.Text = Msg(2267) & ": "     'Effic
    Dim ToolMsg As String = Msg(2275) & " """
    SetTooltipText(cmdEffic, ToolMsg & Msg(2274, 0) & "*""", True)
    SetTooltipText(cmdEffic2, Msg(2271), True)
    SetTooltipText(cmdIdealT, ToolMsg & Msg(2272, 0) & "*""", True)
    SetTooltipText(cmdIdealT2, Msg(2271), True)
    SetTooltipText(cmdIdealX, ToolMsg & Msg(2273, 0) & "*""", True)
    SetTooltipText(cmdIdealX2, Msg(2271), True)

    cmdOK.Text = Msg(616)
    cmdCancel.Text = Msg(619)
    cmdHelp.Text = Msg(643)
    SetHelpID(Me, 150)
  End Sub

  ''' <summary>
  ''' Maps a combo slot to the target type given to the selection form; only slots 2 to 4 reach it
  ''' from the click handlers, and any other index gives "".
  ''' </summary>
  Public Function GetDstTP(ByVal Index As Integer) As String
    GetDstTP = ""

    Select Case Index
      Case 0 : GetDstTP = "MF"
      Case 1 : GetDstTP = "ASME"
      Case 2 : GetDstTP = "T"
      Case 3 : GetDstTP = "P"
      Case 4 : GetDstTP = "X"
    End Select
  End Function

  Public Sub FillInput(ByVal Index As Integer,
                       ByVal Vect() As String)
    Dim i As Integer

    L_cboInput(Index).Items.Clear()
    L_cboInput(Index).Items.Add("")
    ' The lists start as one-element arrays from ReDim(0), so a list whose first element is still
    ' empty counts as empty and the combo keeps only the blank item.
    If Vect(0) = "" Then Exit Sub

    For i = 0 To UBound(Vect)
      L_cboInput(Index).Items.Add(Vect(i))
    Next i
  End Sub

  Public Sub FillOutput(ByVal Index As Integer,
                        ByVal Vect() As String)
    Dim i As Integer

    L_cboOutput(Index).Items.Clear()
    L_cboOutput(Index).Items.Add("")
    If Vect(0) = "" Then Exit Sub

    For i = 0 To UBound(Vect)
      L_cboOutput(Index).Items.Add(Vect(i))
    Next i
  End Sub

  ''' <summary>
  ''' Checks run in a fixed order and stop at the first failure, putting the focus on the field
  ''' concerned; True only when all pass.
  ''' </summary>
  Public Function DataOK() As Boolean
    DataOK = False
    Dim Msg1 As String
    Dim Msg2 As String = Me.Text

    If Trim(txtName.Text) = "" Then
      Msg1 = Msg(423) & vbCrLf & Msg(424)
      ShowError(Msg1, Msg2)
      txtName.Focus()
      Exit Function
    End If

    If Not InputOK() Then Exit Function
    If Not OutputOK() Then Exit Function

    If Not L_PostProc Then
      ' Outside post-processing, an efficiency is required.
      If txtEffic.Text = "" Then
        ErrBeep()
        Msg1 = fraCalcul.Text & vbCrLf & Msg(729)
        ShowError(Msg1, Msg2)
        cmdEffic.Focus()
        Exit Function
      End If
      ' An ideal outlet T is accepted only while the outlet T combo is enabled, that is while the
      ' outlet function index is not 0. An ideal X is accepted only while the outlet X combo is
      ' enabled, which holds for indexes 0 and 1.
      If txtIdealT.Text <> "" Then
        If Not L_cboOutput(2).Enabled Then
          ErrBeep()
          Msg1 = fraCalcul.Text & vbCrLf & "Ideal outlet T can't be used now !"
          ShowError(Msg1, Msg2)
          cmdIdealT.Focus()
          Exit Function
        End If
      End If
      If txtIdealX.Text <> "" Then
        If Not L_cboOutput(4).Enabled Then
          ErrBeep()
          Msg1 = fraCalcul.Text & vbCrLf & "Ideal outlet X can't be used now !"
          ShowError(Msg1, Msg2)
          cmdIdealX.Focus()
          Exit Function
        End If
      End If
    Else
      If txtEffic.Text <> "" Then
        Dim Pos As Integer = GetVectorIdx(1, txtEffic.Text, BDT.A.ID)
        If Pos > 0 Then
          ' If this auxiliary is already linked to an equation, the user must agree to replace
          ' that link (old and new name are shown) or the check fails.
          If IsAuxPostprocessed(Pos) Then
            ErrBeep()

            Msg1 = fraCalcul.Text & vbCrLf & vbCrLf
            Msg1 = Msg1 & Msg(223) & " """ & txtEffic.Text & """  -  " &
                   Msg(1886) & " :" & vbCrLf & vbCrLf
            Msg1 = Msg1 & Msg(284) & " """ & BDT.UDE.ID(BDT.PrepAux(Pos).UDE) & """" & vbCrLf
            Msg1 = Msg1 & Msg(225) & " """ & txtName.Text & """" & " " & vbCrLf & vbCrLf
            Msg1 = Msg1 & Msg(162)
            If MsgBox(Msg1, vbQuestion + vbYesNo, Msg2) <> vbYes Then
              cmdEffic.Focus()
              Exit Function
            End If
          End If
        End If
      End If
    End If
    DataOK = True
  End Function

  Public Function InputOK() As Boolean
    InputOK = False

    Dim Msg1 As String
    Dim Msg2 As String = Me.Text
    Msg1 = fraInput.Text & vbCrLf
    Dim StrTP As String

    StrTP = L_cboInput(1).Text
    If StrTP = "" Then
      Msg1 &= Msg(255)              '" - Primary variable missing ..."
      ShowError(Msg1, Msg2)
      L_cboInput(1).Focus()
      Exit Function
    End If

    Dim IHF_Pos As Integer
    ' Only a function text matching "*(*)" (containing "(" and ending in ")") is looked up in
    ' IHF2.ID, with the sign dropped; any other text uses row 0 of IHF2.Coef.
    If StrTP Like "*(*)" Then
      IHF_Pos = Math.Abs(GetVectorIdx(1, StrTP, IHF2.ID))
    Else
      IHF_Pos = 0
    End If

    StrTP = L_cboInput(2).Text
    ' And and Or evaluate both sides, so IHF2.Coef is read even when IHF_Pos is 0. T is required
    ' either with no matching function or when coefficient column 1 is 1; P and X depend on
    ' columns 2 and 3.
    If StrTP = "" And (IHF_Pos = 0 Or CInt(IHF2.Coef(IHF_Pos, 1)) = 1) Then
      Msg1 &= Msg(256)              '" - Temperature variable missing ..."
      ShowError(Msg1, Msg2)
      L_cboInput(2).Focus()
      Exit Function
    End If

    StrTP = L_cboInput(3).Text
    If StrTP = "" And CInt(IHF2.Coef(IHF_Pos, 2)) = 1 Then
      Msg1 &= Msg(257)              '" - Pressure variable missing ..."
      ShowError(Msg1, Msg2)
      L_cboInput(3).Focus()
      Exit Function
    End If

    StrTP = L_cboInput(4).Text
    If StrTP = "" And CInt(IHF2.Coef(IHF_Pos, 3)) = 1 Then
      Msg1 &= Msg(254)              '" - Vapor quality variable missing ..."
      ShowError(Msg1, Msg2)
      L_cboInput(4).Focus()
      Exit Function
    End If

    InputOK = True
  End Function

  Public Function OutputOK() As Boolean
    OutputOK = False

    Dim Msg1 As String
    Dim Msg2 As String = Me.Text
    Msg1 = fraOutput.Text & vbCrLf
    Dim StrTP As String

    StrTP = L_cboOutput(1).Text
    If StrTP = "" Then
      Msg1 &= Msg(255)              '" - Primary variable missing ..."
      ShowError(Msg1, Msg2)
      L_cboOutput(1).Focus()
      Exit Function
    End If

    Dim IHF_Pos As Integer
    If StrTP Like "*(*)" Then
      IHF_Pos = Math.Abs(GetVectorIdx(1, StrTP, IHF2.ID))
    Else
      IHF_Pos = 0
    End If

    StrTP = L_cboOutput(2).Text
    If StrTP = "" And (IHF_Pos = 0 Or CInt(IHF2.Coef(IHF_Pos, 1)) = 1) Then
      Msg1 &= Msg(256)              '" - Temperature variable missing ..."
      ShowError(Msg1, Msg2)
      L_cboOutput(2).Focus()
      Exit Function
    End If

    StrTP = L_cboOutput(3).Text
    If StrTP = "" And CInt(IHF2.Coef(IHF_Pos, 2)) = 1 Then
      Msg1 &= Msg(257)              '" - Pressure variable missing ..."
      ShowError(Msg1, Msg2)
      L_cboOutput(3).Focus()
      Exit Function
    End If

    StrTP = L_cboOutput(4).Text
    If StrTP = "" And CInt(IHF2.Coef(IHF_Pos, 3)) = 1 Then
      Msg1 &= Msg(254)              '" - Vapor quality variable missing ..."
      ShowError(Msg1, Msg2)
      L_cboOutput(4).Focus()
      Exit Function
    End If

    OutputOK = True
  End Function

  Public Sub AcceptData(ByRef UDE() As String)
    ' Only UDE(0) receives text; it is built from the two sides and the ideal fields.
    ReDim UDE(2)
    Dim Pos As Integer
    Dim strTI As String
    Dim strTO As String
    Dim strParts As String

    Dim IHF As String = "H2O"
    Dim StrVar As String = L_cboInput(2).Text
    Dim StrPre As String = L_cboInput(3).Text
    Dim StrWet As String = L_cboInput(4).Text

    ' The inlet function index blanks the unused variable: 0 drops T and 1 drops P. Index 2 drops
    ' X unless the function sits at IHF2 position 3. Index 3 switches the model to H2OL and index
    ' 4 to H2OV, both dropping X.
    Select Case (L_cboInput(1).SelectedIndex)
      Case 0
        StrVar = ""
      Case 1
        StrPre = ""
      Case 2
        Pos = Math.Abs(GetVectorIdx(1, L_cboInput(1).Text, IHF2.ID))
        If Pos <> 3 Then
          StrWet = ""
        End If
      Case 3
        IHF = "H2OL"
        StrWet = ""
      Case 4
        IHF = "H2OV"
        StrWet = ""
    End Select

    ' Example: inlet index 0 with P "P1" and X "X1" gives "[F<H2O::P1:X1>]"; an outlet at index 1
    ' with T "T2" and X "X2" gives "[F<H2O:T2::X2>]".
    strTI = "[F<" & IHF & ":" & StrVar & ":" & StrPre & ":" & StrWet & ">]"

    IHF = "H2O"
    StrVar = L_cboOutput(2).Text
    StrPre = L_cboOutput(3).Text
    StrWet = L_cboOutput(4).Text

    Select Case (L_cboOutput(1).SelectedIndex)
      Case 0
        StrVar = ""
      Case 1
        StrPre = ""
      Case 2
        Pos = Math.Abs(GetVectorIdx(1, L_cboOutput(1).Text, IHF2.ID))
        If Pos <> 3 Then
          StrWet = ""
        End If
      Case 3
        IHF = "H2OL"
        StrWet = ""
      Case 4
        IHF = "H2OV"
        StrWet = ""
    End Select

    strTO = "[F<" & IHF & ":" & StrVar & ":" & StrPre & ":" & StrWet & ">]"

    strParts = strTI & ";" & strTO

    ' The ideal T and X parts are added only when set, always after the two F parts and in that
    ' order, as DemountUDE expects.
    If Not String.IsNullOrEmpty(txtIdealT.Text) Then
      Dim strT As String = "[T<" & txtIdealT.Text & ">]"
      strParts &= ";" & strT
    End If

    If Not String.IsNullOrEmpty(txtIdealX.Text) Then
      Dim strX As String = "[X<" & txtIdealX.Text & ">]"
      strParts &= ";" & strX
    End If

    UDE(0) = "[IEE(" & strParts & ")]"
    ' With efficiency "E1", the example above becomes
    ' "[V<E1>]-[IEE([F<H2O::P1:X1>];[F<H2O:T2::X2>])]".
    If Not L_PostProc Then UDE(0) = "[V<" & txtEffic.Text & ">]-" & UDE(0)
  End Sub

  Public Sub DrawTurbine()
    ' The Graphics object is obtained once here, shared with DrawLine through gr, and disposed at
    ' the end.
    gr = GetGraphicsObject(Me)

    Dim nOff As Integer = 236
    Dim X() As Single = {256, 256, 342, 342}
    Dim X2() As Single = {256, 342, 342, 256}
    Dim Y() As Single = {106, 172, 230, 129}
    Dim Y2() As Single = {172, 190, 129, 142}
    Dim i As Integer

    ' The offset turns the x coordinates 256 into 20 and 342 into 106.
    For i = 0 To X.GetUpperBound(0)
      X(i) -= nOff
      X2(i) -= nOff
    Next i

    ' The four thin lines outline a shape from x 20 to 106. Its left side runs from y 106 to 172,
    ' its right side from y 230 up to 129, and it is bounded by (20,142)-(106,129) above and
    ' (20,172)-(106,190) below, so it widens from 30 to 61 pixels.
    For i = 0 To X.GetUpperBound(0)
      DrawLine(X(i), Y(i), X2(i), Y2(i), DashStyle.Solid, 1, 0)
    Next i
    ' The thick segments mark the inlet at the left, from y 106 to 142, and the outlet at the
    ' right, from y 190 to 230.
    DrawLine(X(0), Y(0), X2(0), Y2(3), DashStyle.Solid, 2, 0)
    DrawLine(X(2), Y2(1), X2(2), Y(2), DashStyle.Solid, 2, 0)
    ' A red arrow starts at the midpoint of the right side, y (129 + 190) / 2 = 159.5, and runs 44
    ' pixels to x 150, with head strokes from x 144, 5 pixels above and below.
    DrawLine(X2(2), (Y(3) + Y2(1)) / 2, X2(2) + 44, (Y(3) + Y2(1)) / 2, DashStyle.Solid, 2, RGB(255, 0, 0))
    DrawLine(X2(2) + 38, (Y(3) + Y2(1)) / 2 - 5, X2(2) + 44, (Y(3) + Y2(1)) / 2, DashStyle.Solid, 2, RGB(255, 0, 0))
    DrawLine(X2(2) + 38, (Y(3) + Y2(1)) / 2 + 5, X2(2) + 44, (Y(3) + Y2(1)) / 2, DashStyle.Solid, 2, RGB(255, 0, 0))
    ' Black heads point down, ending at (20,142) for the inlet and at (106,230) for the outlet.
    DrawLine(X(0) - 5, Y2(3) - 10, X(0), Y2(3), DashStyle.Solid, 2, 0)
    DrawLine(X(0) + 5, Y2(3) - 10, X(0), Y2(3), DashStyle.Solid, 2, 0)
    DrawLine(X2(2) - 5, Y(2) - 10, X2(2), Y(2), DashStyle.Solid, 2, 0)
    DrawLine(X2(2) + 5, Y(2) - 10, X2(2), Y(2), DashStyle.Solid, 2, 0)
    gr.Dispose()
  End Sub

  Private Sub DrawLine(ByVal X1 As Single,
                       ByVal Y1 As Single,
                       ByVal X2 As Single,
                       ByVal Y2 As Single,
                       ByVal DS As DashStyle,
                       ByVal DW As Integer,
                       ByVal Color As Integer)
    ' Colors arrive as OLE integers, so RGB(255, 0, 0) draws red and 0 draws black.
    Dim DrawColor As Color = System.Drawing.ColorTranslator.FromOle(Color)
    Dim p As Pen = New Pen(DrawColor, DW)
    p.StartCap = LineCap.Round
    p.EndCap = LineCap.Round
    p.DashStyle = DS

    ' Every y is shifted down by G_MenuH.
    gr.DrawLine(p, X1, Y1 + G_MenuH, X2, Y2 + G_MenuH)
    p.Dispose()
  End Sub

  Public Sub SetCombos(ByRef Strm2D(,) As String)
    Dim i As Integer
    Dim Pos As Integer

    For i = 1 To L_cboInput.GetUpperBound(0)
      Pos = -1
      ' Row 0 sets the inlet combos and row 1 the outlet combos, using columns 1 to 4 for
      ' function, T, P and X. An empty or unknown value leaves the selection alone. Selecting in
      ' combo 2 runs cboInput_Click(1) or cboOutput_Click(1), which sets the variable combos'
      ' Enabled states.
      If Strm2D(0, i) <> "" Then
        Pos = GetObjectIdx(Strm2D(0, i), L_cboInput(i))
      End If
      If Pos > -1 Then L_cboInput(i).SelectedIndex = Pos
    Next i

    For i = 1 To L_cboOutput.GetUpperBound(0)
      Pos = -1
      If Strm2D(1, i) <> "" Then
        Pos = GetObjectIdx(Strm2D(1, i), L_cboOutput(i))
      End If
      If Pos > -1 Then L_cboOutput(i).SelectedIndex = Pos
    Next i
  End Sub

  Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean
    ' Escape and F1 click Cancel and Help, and the key still goes on to the base handling.
    Select Case (keyData)
      Case Keys.Escape
        cmdCancel.PerformClick()
      Case Keys.F1
        cmdHelp.PerformClick()
    End Select

    Return MyBase.ProcessDialogKey(keyData)
  End Function

  ''' <summary>
  ''' Takes apart an efficiency equation that AcceptData wrote,
  ''' [V&lt;eff&gt;]-[IEE([F&lt;model:T:P:X&gt;];[F&lt;model:T:P:X&gt;];[T&lt;id&gt;];[X&lt;id&gt;])]:
  ''' row 0 of Strm2D is the inlet, row 1 the outlet, columns 1 to 4 their model, T, P and X.
  ''' </summary>
  Private Sub DemountUDE(ByVal UDE As String, ByRef Strm2D(,) As String, ByRef EfficID As String, ByRef TempID As String, ByRef WetnID As String)
    ' Two fixed rows; slots left empty by a short input stay empty.
    ReDim Strm2D(1, 4)
    EfficID = "" : TempID = "" : WetnID = ""
    ' The text is upper-cased, so every ID read back from it comes out upper case.
    Dim Body As String = UCase(Trim(UDE & ""))
    If Body.StartsWith("[V<") Then EfficID = GetSubstring(Body, "[V<", ">]")
    Dim Row As Integer = 0
    ' Only the text between "[IEE(" and ")]" is split on ";", and each part's tag between "[" and
    ' "<" chooses how its arguments are read.
    For Each Part As String In GetSubstring(Body, "[IEE(", ")]").Split(";"c)
      Dim Args As String = GetSubstring(Part, "<", ">")
      Select Case GetSubstring(Part, "[", "<")
        Case "F"
          ' Only the first two F parts are read, the first as inlet and the second as outlet; any
          ' further F parts are skipped.
          If Row > 1 Then Continue For
          ' The added ":::" always leaves at least four fields: "H2O::P1:X1" gives H2O, "", P1 and
          ' X1 in columns 1 to 4.
          Dim A() As String = (Args & ":::").Split(":"c)
          For c As Integer = 0 To 3
            Strm2D(Row, c + 1) = A(c)
          Next
          Row += 1
        Case "T" : TempID = Args
        Case "X" : WetnID = Args
      End Select
    Next
  End Sub

End Class
End Namespace
