' Builds a formula string from stream, function and value choices for the current node, and stores
' it, with a name and description, into TE when OK is pressed. Load fills five input and five
' output combo boxes from the node's stream rows and a function list, then appends a bracketed
' placeholder to the three value combos. Choosing that placeholder opens frmSelec to pick an ID,
' which is then inserted into the list. The shared IgnoreClick flag stops the combo handlers from
' re-entering while code changes selections, and each value combo's Tag keeps its last accepted
' index so a cancelled pick can be undone. On OK, DataOK validates, AcceptData composes the
' expression, and cmdOK_Click checks for name clashes, renames and edits before saving.
#Region "Imported Namespaces"
Imports System.Drawing.Drawing2D
#End Region

Namespace Torlafen.Net
Public Class frmStod

    ''' <summary>
    ''' The VB6 colour constant black, as the drawing code names it.
    ''' </summary>
    Private Const vbBlack As Integer = 0

#Region "Objects"
    ''' <summary>
    ''' Assigned in DrawTurbine and disposed at its end, so DrawLine may only be called while
    ''' DrawTurbine is running.
    ''' </summary>
    Private gr As Graphics
#End Region

#Region "Variables"
    ''' <summary>
    ''' The ID as it was when the form opened; cmdOK_Click compares the edited name against it to
    ''' tell "unchanged", "renamed" and "clashing" apart.
    ''' </summary>
    Private L_ID As String
    Private L_Desc As String
    ''' <summary>
    ''' One entry per stream row: the first character is "i" or "o" and marks the direction, the
    ''' rest is the name shown in the stream combos.
    ''' </summary>
    Private L_Strm() As String
    ''' <summary>
    ''' Column 2, 3 and 4 values of H2O input streams; the matching "2" arrays hold the same columns
    ''' for output streams.
    ''' </summary>
    Private L_Temp() As String
    Private L_Pres() As String
    Private L_Wetn() As String
    Private L_Temp2() As String
    Private L_Pres2() As String
    Private L_Wetn2() As String
    ''' <summary>
    ''' Index 0 holds streams, 1 functions, and 2 to 4 the values that GetDstTP maps to "T", "P" and
    ''' "X".
    ''' </summary>
    Private L_cboInput() As ComboBox
    Private L_cboOutput() As ComboBox
#End Region

    Private Sub frmStod_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i As Integer
        Dim X(,) As String

        L_cboInput = New ComboBox() {cboInput1, cboInput2, cboInput3, _
            cboInput4, cboInput5}

        L_cboOutput = New ComboBox() {cboOutput1, cboOutput2, cboOutput3, _
            cboOutput4, cboOutput5}

        ' X is reset to empty before it is filled with the current node's stream rows and sorted.
        ReDim X(-1, -1)
        NStrms_CurrArray(BDT.HNode.Node(G_XNodePos), X)
        SortAndOrderArray(0, X, 0)

        L_ID = TE.ID(0)
        L_Desc = TE.Desc(0)

        txtName.Text = TE.ID(0)
        txtDesc.Text = TE.Desc(0)

        ' Each list starts as a single empty element; FillInput and FillOutput treat an empty
        ' first element as "no values".
        ReDim L_Strm(0)
        ReDim L_Temp(0)
        ReDim L_Pres(0)
        ReDim L_Wetn(0)
        ReDim L_Temp2(0)
        ReDim L_Pres2(0)
        ReDim L_Wetn2(0)

        ' The loop below reads L_Strm(i) alongside X(i, ...), so it needs exactly one L_Strm entry
        ' per X row, in the same order.
        For i = 0 To UBound(X, 1)
            EnhanceList(L_Strm, X(i, 0))
        Next i

        ' Only the stream and function combos are cleared here; FillInput and FillOutput clear
        ' combos 2 to 4 themselves.
        For i = 0 To 1
            L_cboInput(i).Items.Clear()
            L_cboOutput(i).Items.Clear()
        Next i

        For i = 0 To UBound(X, 1)
            ' Rows whose second column does not start with "H2O", and streams whose prefix is
            ' neither "i" nor "o", add nothing to the combos or value lists.
            Select Case Mid(X(i, 1), 1, 3)
                Case "H2O"
                    Select Case L_Strm(i).Substring(0, 1)
                        Case "i"
                            L_cboInput(0).Items.Add(Mid(L_Strm(i), 2))
                            EnhanceList(L_Temp, X(i, 2))
                            EnhanceList(L_Pres, X(i, 3))
                            EnhanceList(L_Wetn, X(i, 4))
                        Case "o"
                            L_cboOutput(0).Items.Add(Mid(L_Strm(i), 2))
                            EnhanceList(L_Temp2, X(i, 2))
                            EnhanceList(L_Pres2, X(i, 3))
                            EnhanceList(L_Wetn2, X(i, 4))
                    End Select
            End Select
        Next i

        ' X is reused for the function list; the first column of each row goes into both function
        ' combos.
        ReDim X(-1, -1)
        FillFuncArray4(X)

        For i = 0 To UBound(X, 1)
            L_cboInput(1).Items.Add(X(i, 0))
            L_cboOutput(1).Items.Add(X(i, 0))
        Next i

        FillInput(2, L_Temp)
        FillOutput(2, L_Temp2)

        FillInput(3, L_Pres)
        FillOutput(3, L_Pres2)

        FillInput(4, L_Wetn)
        FillOutput(4, L_Wetn2)

        ' The angle brackets matter: the combo handlers use GetSubstring on "<" and ">" to
        ' recognise this entry and open the selection dialog.
        Dim Uknown$ = "<" & Msg(2271, -1) & ">"

        ' Guards the SelectedIndex changes below from running the combo handlers. Index 0 is the
        ' blank entry FillInput added, because the placeholder is appended after the values.
        IgnoreClick = True
        For i = 2 To L_cboInput.Length - 1
            L_cboInput(i).Items.Add(Uknown)
            L_cboOutput(i).Items.Add(Uknown)

            L_cboInput(i).SelectedIndex = 0
            L_cboOutput(i).SelectedIndex = 0

            ' Str puts a leading space before non-negative numbers, hence Trim; the handlers read
            ' the Tag back with Val when a pick is cancelled.
            L_cboInput(i).Tag = Trim(Str(L_cboInput(i).SelectedIndex))
            L_cboOutput(i).Tag = Trim(Str(L_cboOutput(i).SelectedIndex))
        Next i
        IgnoreClick = False

        ' With PAR.TabIdx = 2 the expression uses no efficiency, so the efficiency frame is hidden
        ' and DataOK skips its check.
        fraCalcul.Visible = (PAR.TabIdx <> 2)

        ' DescForm runs after txtDesc has been loaded, so it only supplies a default description
        ' when the stored one is empty.
        DescForm()
        DrawTurbine()
    End Sub

    Private Sub txtName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtName.TextChanged

    End Sub

    Private Sub txtName_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtName.KeyPress
        ' Name keys are upper-cased before AllowedKeys sees them; the typed character becomes
        ' whatever kc holds after the call.
        Dim kc As Integer = Asc(e.KeyChar.ToString.ToUpper)
        AllowedKeys("NAME", kc)
        e.KeyChar = Chr(kc)
    End Sub

    Private Sub txtDesc_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDesc.TextChanged

    End Sub

    Private Sub txtDesc_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtDesc.KeyPress
        ' Unlike the name field, description keys keep their case.
        Dim kc As Integer = Asc(e.KeyChar.ToString)
        AllowedKeys("DESC", kc)
        e.KeyChar = Chr(kc)
    End Sub

    ''' <summary>
    ''' The stream and function combos respond to SelectedIndexChanged, the value combos to Click;
    ''' each passes its zero-based position in L_cboInput or L_cboOutput.
    ''' </summary>
    Private Sub cboInput1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboInput1.SelectedIndexChanged
        cboInput_Click(0)
    End Sub

    Private Sub cboInput2_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboInput2.SelectedIndexChanged
        cboInput_Click(1)
    End Sub

    Private Sub cboInput3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboInput3.Click
        cboInput_Click(2)
    End Sub

    Private Sub cboInput4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboInput4.Click
        cboInput_Click(3)
    End Sub

    Private Sub cboInput5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboInput5.Click
        cboInput_Click(4)
    End Sub

    Private Sub cboOutput1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboOutput1.SelectedIndexChanged
        cboOutput_Click(0)
    End Sub

    Private Sub cboOutput2_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboOutput2.SelectedIndexChanged
        cboOutput_Click(1)
    End Sub

    Private Sub cboOutput3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboOutput3.Click
        cboOutput_Click(2)
    End Sub

    Private Sub cboOutput4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboOutput4.Click
        cboOutput_Click(3)
    End Sub

    Private Sub cboOutput5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboOutput5.Click
        cboOutput_Click(4)
    End Sub

    Private Sub cmdEffic_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEffic.Click
        ' Opens the selection dialog seeded with the current efficiency ID; SEL.SelID is copied
        ' back only when the dialog returns OK. cmdEffic2 does the same with type "V".
        SEL.DstTP = "VID2"
        SEL.SelID = txtEffic.Text
        SEL.SelPos = 0
        Dim f As New frmSelec()
        Dim res As DialogResult
        res = f.ShowDialog()
        If res = Windows.Forms.DialogResult.OK Then
            txtEffic.Text = SEL.SelID
        End If
    End Sub

    Private Sub cmdEffic2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEffic2.Click
        SEL.DstTP = "V"
        SEL.SelID = txtEffic.Text
        SEL.SelPos = 0
        Dim f As New frmSelec()
        Dim res As DialogResult
        res = f.ShowDialog()
        If res = Windows.Forms.DialogResult.OK Then
            txtEffic.Text = SEL.SelID
        End If
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim ErrMsg1 As String, ErrMsg2 As String
        Dim UsedID As String
        Dim IDPos1 As Integer
        Dim OrigPos As Integer

        If DataOK() = False Then Exit Sub

        ' AcceptData resizes UDE to two elements and fills UDE(0) with the expression.
        Dim UDE(-1) As String
        AcceptData(UDE)

        TE.Ext(0) = ""
        TE.ID(0) = txtName.Text
        ' The checks below treat a position above zero as "name already exists".
        TE.Pos(0) = GetVectorIdx(1, TE.ID(0), BDT.UDE.ID)

        IDPos1 = TE.Pos(0)

        ErrMsg1 = ""
        ErrMsg2 = ""
        UsedID = ""
        ' An existing entry counts as a clash only when its Used flag is 0 or 3.
        If IDPos1 > 0 And (BDT.UDE.Used(IDPos1) = 0 Or BDT.UDE.Used(IDPos1) = 3) Then
            UsedID = BDT.UDE.ID(IDPos1)
        End If

        ' Keeping the form's own original name is never a clash.
        If UsedID = L_ID Then UsedID = ""

        If UsedID <> "" Then
            ErrMsg1 = Msg(229, -1) & " " & Chr(34) & UsedID & Chr(34) & ": "
            ErrMsg1 = ErrMsg1 & frmUDE.GetTypeDesc(UsedID)
            ErrMsg2 = Msg(233, -1)
            MsgBox(ErrMsg2, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, ErrMsg1)
            txtName.Focus()
            Exit Sub
        End If

        ErrMsg1 = Msg(229, -1) & " " & Chr(34) & TE.ID(0) & Chr(34) & ":"
        OrigPos = GetVectorIdx(1, L_ID, BDT.UDE.ID)

        ' Three cases: the new name exists at a different position than the original (overwrite
        ' warning); the name is unchanged (ask only if description or expression differ from what
        ' is stored); otherwise the name is new and a rename confirmation is shown. Since
        ' TE.Ext(0) was just set to "", the first test of the second branch compares against L_ID
        ' & "&".
        If IDPos1 > 0 And OrigPos > 0 And IDPos1 <> OrigPos Then
            ErrMsg2 = Msg(233, -1) & vbCrLf
            ErrMsg2 = ErrMsg2 & Msg(892, -1)
        ElseIf TE.ID(0) = L_ID & "&" & TE.Ext(0) Or TE.ID(0) = L_ID Then
            If OrigPos > 0 Then
                Dim bModif As Boolean
                bModif = (txtDesc.Text <> L_Desc)
                ' The stored body is passed through ConvertReferences with False before being
                ' compared with the freshly built UDE(0); the saved text later goes through it
                ' with True.
                Dim mExpr As String = ConvertReferences(BDT.UDE.Body(OrigPos), False)
                bModif = bModif Or (UDE(0) <> mExpr)
                If bModif Then
                    ErrMsg2 = Msg(811, -1)
                End If
            End If
        Else
            ErrMsg2 = Msg(284, -1) & " " & L_ID & vbCrLf
            ErrMsg2 = ErrMsg2 & Msg(225, -1) & " " & txtName.Text & vbCrLf & vbCrLf
            ErrMsg2 = ErrMsg2 & Msg(1743, -1)
        End If

        ' Yes carries on to save; No returns and leaves the form open for editing.
        If ErrMsg2 <> "" Then
            If MsgBox(ErrMsg2, MsgBoxStyle.YesNo + MsgBoxStyle.Question, ErrMsg1) = MsgBoxResult.Yes Then
            Else
                Exit Sub
            End If
        End If

        TE.Desc(0) = txtDesc.Text
        TE.UDE(0) = ConvertReferences(UDE(0), True)
        ' Setting DialogResult closes the modal form and reports OK to the caller.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHelp.Click
        ShowHelpByID(Me, Me.Tag.ToString)
    End Sub

    Private Sub cboInput_Click(ByVal Index As Integer)
        Dim ItemPos As Integer
        Dim ItemPos2 As Integer
        Dim Pos1 As Integer
        Dim Pos2 As Integer
        Dim NodPos As Integer
        Dim StrmVar As String
        Dim Txt As String
        Dim Res As String
        Dim i As Integer

        ' Re-entrancy guard; every exit path, including Exit Select, clears IgnoreClick again.
        If IgnoreClick Then Exit Sub
        IgnoreClick = True

        Select Case Index
            Case 0
                ' Choosing a stream looks it up in the node; position 0 means not found and
                ' nothing is preset. Otherwise columns 0 to 3 of the node's function table at
                ' (node, stream) give the function, T, P and X IDs, and the matching entries are
                ' selected.
                NodPos = BDT.HNode.Node(G_XNodePos)
                Pos1 = G_XNodePos
                ItemPos = GetIStrmPos(L_cboInput(0).Text, NodPos)

                If ItemPos = 0 Then Exit Select

                For i = 1 To L_cboInput.Length - 1
                    StrmVar = ""

                    Select Case i
                        Case 1
                            ' The function column may be negative; only its magnitude is used as
                            ' the index.
                            Pos2 = Math.Abs(BDT.HNode.Func(Pos1, ItemPos, 0))
                            StrmVar = IHF.ID(Pos2)
                        Case 2
                            Pos2 = BDT.HNode.Func(Pos1, ItemPos, 1)
                            StrmVar = BDT.T.ID(Pos2)
                        Case 3
                            Pos2 = BDT.HNode.Func(Pos1, ItemPos, 2)
                            StrmVar = BDT.P.ID(Pos2)
                        Case 4
                            Pos2 = BDT.HNode.Func(Pos1, ItemPos, 3)
                            StrmVar = BDT.X.ID(Pos2)
                    End Select

                    ' An empty ID leaves ItemPos2 at 0, selecting the first entry: the blank entry
                    ' for the value combos, the first function for combo 1. A -1 from GetObjectIdx
                    ' leaves the selection as it was.
                    ItemPos2 = 0
                    If StrmVar <> "" Then
                        ItemPos2 = GetObjectIdx(StrmVar, L_cboInput(i))
                    End If

                    If ItemPos2 > -1 Then
                        L_cboInput(i).SelectedIndex = ItemPos2
                    End If
                Next i
            Case 1
                ' The chosen function decides which value is not needed: index 0 disables the T
                ' combo, 1 the P combo, any other the X combo.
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
                ' Only the bracketed placeholder opens the dialog; choosing any other entry just
                ' leaves it selected.
                Txt = L_cboInput(Index).Text
                Res = GetSubstring(Txt, "<", ">", 0, 0)
                If Res = "" Then
                    IgnoreClick = False
                    Exit Sub
                End If

                SEL.DstTP = GetDstTP(Index)
                SEL.SelPos = 0
                Dim f As New frmSelec()
                Dim res1 As DialogResult
                res1 = f.ShowDialog()
                If res1 <> Windows.Forms.DialogResult.OK Then
                    ' A cancelled pick restores the last accepted index saved in Tag.
                    L_cboInput(Index).SelectedIndex = CInt(Val(L_cboInput(Index).Tag))
                    IgnoreClick = False
                    Exit Sub
                End If

                ItemPos = GetObjectIdx(SEL.SelID, L_cboInput(Index))

                ' A new ID overwrites the placeholder's slot and the placeholder is re-added at
                ' the end, so it stays last. Example: items "", "a", "<…>" with "b" picked become
                ' "", "a", "b", "<…>" and index 2 is selected.
                If ItemPos = -1 Then
                    ItemPos = L_cboInput(Index).Items.Count() - 1
                    L_cboInput(Index).Items(ItemPos) = SEL.SelID
                    L_cboInput(Index).Items.Add(Txt)
                End If

                L_cboInput(Index).SelectedIndex = ItemPos
                ' Tag now holds an Integer rather than the string set in Load; Val reads either
                ' form.
                L_cboInput(Index).Tag = CInt(Val(L_cboInput(Index).SelectedIndex))

        End Select

        IgnoreClick = False
    End Sub

    ''' <summary>
    ''' Mirrors cboInput_Click for the output combos, with the same stream preset,
    ''' function-dependent enabling and placeholder handling.
    ''' </summary>
    Private Sub cboOutput_Click(ByVal Index As Integer)
        Dim ItemPos As Integer
        Dim ItemPos2 As Integer
        Dim Pos1 As Integer
        Dim Pos2 As Integer
        Dim NodPos As Integer
        Dim StrmVar As String
        Dim Txt As String
        Dim Res As String
        Dim i As Integer

        If IgnoreClick Then Exit Sub
        IgnoreClick = True

        Select Case Index
            Case 0
                NodPos = BDT.HNode.Node(G_XNodePos)
                Pos1 = G_XNodePos
                ItemPos = GetIStrmPos(L_cboOutput(0).Text, NodPos)

                If ItemPos = 0 Then Exit Select

                For i = 1 To L_cboOutput.Length - 1
                    StrmVar = ""

                    Select Case i
                        Case 1
                            Pos2 = Math.Abs(BDT.HNode.Func(Pos1, ItemPos, 0))
                            StrmVar = IHF.ID(Pos2)
                        Case 2
                            Pos2 = BDT.HNode.Func(Pos1, ItemPos, 1)
                            StrmVar = BDT.T.ID(Pos2)
                        Case 3
                            Pos2 = BDT.HNode.Func(Pos1, ItemPos, 2)
                            StrmVar = BDT.P.ID(Pos2)
                        Case 4
                            Pos2 = BDT.HNode.Func(Pos1, ItemPos, 3)
                            StrmVar = BDT.X.ID(Pos2)
                    End Select

                    ItemPos2 = 0
                    If StrmVar <> "" Then
                        ItemPos2 = GetObjectIdx(StrmVar, L_cboOutput(i))
                    Else
                        L_cboOutput(i).Enabled = False
                    End If

                    If ItemPos2 > -1 Then
                        L_cboOutput(i).SelectedIndex = ItemPos2
                        L_cboOutput(i).Enabled = True
                    End If
                Next i
            Case 1
                ' Indices 0 to 4 are listed explicitly, with 2, 3 and 4 all disabling the X combo;
                ' any other index leaves the enabled states unchanged.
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
                Txt = L_cboOutput(Index).Text
                Res = GetSubstring(Txt, "<", ">", 0, 0)
                If Res = "" Then
                    IgnoreClick = False
                    Exit Sub
                End If

                SEL.DstTP = GetDstTP(Index)
                SEL.SelPos = 0
                Dim f As New frmSelec()
                Dim res1 As DialogResult
                res1 = f.ShowDialog()
                If res1 <> Windows.Forms.DialogResult.OK Then
                    L_cboOutput(Index).SelectedIndex = CInt(Val(L_cboOutput(Index).Tag))
                    IgnoreClick = False
                    Exit Sub
                End If

                ItemPos = GetObjectIdx(SEL.SelID, L_cboOutput(Index))

                If ItemPos = -1 Then
                    ItemPos = L_cboOutput(Index).Items.Count() - 1
                    L_cboOutput(Index).Items(ItemPos) = SEL.SelID
                    L_cboOutput(Index).Items.Add(Txt)
                End If

                L_cboOutput(Index).SelectedIndex = ItemPos
                L_cboOutput(Index).Tag = CInt(Val(L_cboOutput(Index).SelectedIndex))

        End Select

        IgnoreClick = False
    End Sub

    Sub DescForm()
        ' The caption also serves as the error title in DataOK, InputOK and OutputOK.
        Text = Msg(2266, -1) & " " & G_XNodeID & ": " & Msg(2315, -1)
        If txtDesc.Text = "" Then
            txtDesc.Text = Text
        End If

        lblEquation.Text = Msg(229, -1)
        lblDesc.Text = Msg(124, -1)

        fraInput.Text = UCase(Msg(517, -1)) & ": " & Msg(443, -1)
        fraOutput.Text = UCase(Msg(517, -1)) & ": " & Msg(444, -1)

        Label1.Text = Msg(132, -1)
        Label2.Text = Msg(2091, -1)
        Label3.Text = Msg(134, -1)
        Label4.Text = Msg(135, -1)
        Label15.Text = Msg(136, -1)

        Label11.Text = Msg(132, -1)
        Label12.Text = Msg(2091, -1)
        Label13.Text = Msg(134, -1)
        Label14.Text = Msg(135, -1)
        Label15.Text = Msg(136, -1)

        SetTooltipText(L_cboInput(0), Msg(1468, -1), True)
        SetTooltipText(L_cboOutput(0), Msg(1468, -1), True)

        fraCalcul.Text = Msg(2316, -1) & ": "
        Dim Tips As String = Msg(2275, -1) & " " & Chr(34)
        SetTooltipText(cmdEffic, Tips & Msg(2317, 0) & "*" & Chr(34), True)
        SetTooltipText(cmdEffic2, Msg(2271, -1), True)

        cmdOK.Text = Msg(616, -1)
        cmdCancel.Text = Msg(619, -1)
        cmdHelp.Text = Msg(643, -1)

        SetHelpID(Me, 1)
    End Sub

    ''' <summary>
    ''' Maps a combo position to the selection type passed to frmSelec; positions outside 0 to 4
    ''' give "".
    ''' </summary>
    Function GetDstTP(ByVal Index As Integer) As String
        Dim Res As String = ""

        Select Case Index
            Case 0
                Res = "MF"
            Case 1
                Res = "ASME"
            Case 2
                Res = "T"
            Case 3
                Res = "P"
            Case 4
                Res = "X"
        End Select

        GetDstTP = Res
    End Function

    Sub FillInput(ByVal Index As Integer, ByVal Vect() As String)
        Dim i As Integer

        ' Index 0 is always the blank choice, which Load selects first and an empty preset ID
        ' selects.
        L_cboInput(Index).Items.Clear()
        L_cboInput(Index).Items.Add("")

        ' A list whose first element is empty ends up with the blank entry alone.
        If Vect(0) = "" Then Exit Sub

        For i = 0 To UBound(Vect, 1)
            L_cboInput(Index).Items.Add(Vect(i))
        Next i
    End Sub

    Sub FillOutput(ByVal Index As Integer, ByVal Vect() As String)
        Dim i As Integer

        L_cboOutput(Index).Items.Clear()
        L_cboOutput(Index).Items.Add("")

        If Vect(0) = "" Then Exit Sub

        For i = 0 To UBound(Vect, 1)
            L_cboOutput(Index).Items.Add(Vect(i))
        Next i
    End Sub

    ''' <summary>
    ''' Checks the name, the inputs, the outputs and then the efficiency, in that order; the first
    ''' failure shows an error, focuses the offending control and returns False.
    ''' </summary>
    Function DataOK() As Boolean
        Dim ErrMsg As String
        Dim ErrTitle As String
        Dim Res As Boolean = False

        ErrTitle = Text

        If Trim(txtName.Text) = "" Then
            ErrMsg = Msg(423, -1) & vbCrLf
            ErrMsg = ErrMsg & Msg(424, -1)
            ShowError(ErrMsg, ErrTitle)
            txtName.Focus()
            GoTo Exit_Function
        End If

        If InputOK() = False Then GoTo Exit_Function
        If OutputOK() = False Then GoTo Exit_Function

        ' The efficiency is required only when the expression will use it, that is when PAR.TabIdx
        ' is not 2.
        If txtEffic.Text = "" And PAR.TabIdx <> 2 Then
            ErrMsg = fraCalcul.Text & vbCrLf
            ErrMsg = ErrMsg & Msg(729, -1)
            ShowError(ErrMsg, ErrTitle)
            cmdEffic.Focus()
            GoTo Exit_Function
        End If

        Res = True

Exit_Function:
        DataOK = Res
    End Function

    ''' <summary>
    ''' Requires the stream, T and P inputs; the function and X combos are not checked.
    ''' </summary>
    Function InputOK() As Boolean
        Dim ErrTitle As String
        Dim ErrMsg As String
        Dim Data As String
        Dim Res As Boolean = False

        ErrTitle = Text
        ErrMsg = fraInput.Text & vbCrLf

        Data = L_cboInput(0).Text
        If Data = "" Then
            ErrMsg = ErrMsg & Msg(59, -1)
            ShowError(ErrMsg, ErrTitle)
            L_cboInput(0).Focus()
            GoTo Exit_Function
        End If
        Data = L_cboInput(2).Text
        If Data = "" Then
            ErrMsg = ErrMsg & Msg(256, -1)
            ShowError(ErrMsg, ErrTitle)
            L_cboInput(2).Focus()
            GoTo Exit_Function
        End If

        Data = L_cboInput(3).Text
        If Data = "" Then
            ErrMsg = ErrMsg & Msg(257, -1)
            ShowError(ErrMsg, ErrTitle)
            L_cboInput(3).Focus()
            GoTo Exit_Function
        End If

        Res = True

Exit_Function:
        InputOK = Res
    End Function

    ''' <summary>
    ''' Only the output P value is required.
    ''' </summary>
    Function OutputOK() As Boolean
        Dim ErrTitle As String
        Dim ErrMsg As String
        Dim Data As String
        Dim Res As Boolean = False

        ErrTitle = Text

        ErrMsg = fraOutput.Text & vbCrLf

        Data = L_cboOutput(3).Text
        If Data = "" Then
            ErrMsg = ErrMsg & Msg(257, -1)
            ShowError(ErrMsg, ErrTitle)
            L_cboOutput(3).Focus()
            GoTo Exit_Function
        End If

        Res = True

Exit_Function:
        OutputOK = Res
    End Function

    ''' <summary>
    ''' Wraps each chosen ID in a typed reference such as "[P&lt;id&gt;]" and builds the ratio
    ''' Sqr(P1*P1-P2*P2)/Sqr(T1); UDE(1) is left empty. Example with input T "t1", input P "p1",
    ''' output P "p2" and efficiency "e1" on tab 0:
    ''' "[V&lt;e1&gt;]*Sqr([P&lt;p1&gt;]*[P&lt;p1&gt;]-[P&lt;p2&gt;]*[P&lt;p2&gt;])/Sqr([T&lt;t1&gt;])".
    ''' </summary>
    Sub AcceptData(ByRef UDE() As String)
        Dim Strm1 As String
        Dim Effic1 As String
        Dim T11 As String
        Dim P11 As String
        Dim T1 As String
        Dim P1 As String
        Dim T2 As String
        Dim P2 As String
        Dim SEnt1 As String
        Dim Effic2 As String

        ReDim UDE(1)

        Strm1 = L_cboInput(0).Text

        Effic1 = txtEffic.Text

        T11 = L_cboInput(2).Text
        P11 = L_cboInput(3).Text
        T1 = "[T<" & T11 & ">]"
        P1 = "[P<" & P11 & ">]"

        T11 = L_cboOutput(2).Text
        P11 = L_cboOutput(3).Text
        T2 = "[T<" & T11 & ">]"
        P2 = "[P<" & P11 & ">]"

        SEnt1 = "[S<" & Strm1 & ">]"

        Effic2 = "[V<" & Effic1 & ">]"

        UDE(0) = "Sqr(" & P1 & "*" & P1 & "-" & P2 & "*" & P2 & ")/Sqr(" & T1 & ")"

        ' Tab 1 gives "[S<stream>]-" before the efficiency product, tab 2 "[S<stream>]/" before
        ' the bare ratio; any other tab value leaves the ratio unchanged.
        Select Case PAR.TabIdx
            Case 0
                UDE(0) = Effic2 & "*" & UDE(0)
            Case 1
                UDE(0) = SEnt1 & "-" & Effic2 & "*" & UDE(0)
            Case 2
                UDE(0) = SEnt1 & "/" & UDE(0)
        End Select
    End Sub

    ''' <summary>
    ''' Draws a fixed line figure: four outline segments, two thick verticals, a red arrow pointing
    ''' right and two black arrowheads. After the shift by dif the X values become 250, 250, 336,
    ''' 336 and X2 becomes 250, 336, 336, 250.
    ''' </summary>
    Sub DrawTurbine()
        Dim I As Integer
        Dim dif As Integer
        Dim X() As Single
        Dim X2() As Single
        Dim Y() As Single
        Dim Y2() As Single

        gr = GetGraphicsObject(Me)

        dif = 6

        ReDim X(3)
        ReDim Y(3)
        ReDim X2(3)
        ReDim Y2(3)

        X(0) = 256
        Y(0) = 106

        X(1) = 256
        Y(1) = 172

        X(2) = 342
        Y(2) = 230

        X(3) = 342
        Y(3) = 129

        X2(0) = 256
        Y2(0) = 172

        X2(1) = 342
        Y2(1) = 190

        X2(2) = 342
        Y2(2) = 129

        X2(3) = 256
        Y2(3) = 142

        For I = 0 To X.GetUpperBound(0)
            X(I) -= dif
            X2(I) -= dif
        Next

        For I = 0 To X.GetUpperBound(0)
            DrawLine(X(I), Y(I), X2(I), Y2(I), DashStyle.Solid, 1, vbBlack)
        Next

        ' Thick verticals from (250,106) to (250,142) and from (336,190) to (336,230), the two
        ' points where the black arrowheads below end.
        DrawLine(X(0), Y(0), X2(0), Y2(3), DashStyle.Solid, 2, vbBlack)
        DrawLine(X(2), Y2(1), X2(2), Y(2), DashStyle.Solid, 2, vbBlack)

        ' The red arrow runs at y = (129 + 190) / 2 = 159.5 from x = 336 to 380, with heads from x
        ' = 374 at ±5 pixels.
        DrawLine(X2(2), (Y(3) + Y2(1)) / 2, X2(2) + 44, (Y(3) + Y2(1)) / 2, DashStyle.Solid, 2, RGB(255, 0, 0))
        DrawLine(X2(2) + 38, (Y(3) + Y2(1)) / 2 - 5, X2(2) + 44, (Y(3) + Y2(1)) / 2, DashStyle.Solid, 2, RGB(255, 0, 0))
        DrawLine(X2(2) + 38, (Y(3) + Y2(1)) / 2 + 5, X2(2) + 44, (Y(3) + Y2(1)) / 2, DashStyle.Solid, 2, RGB(255, 0, 0))

        DrawLine(X(0) - 5, Y2(3) - 10, X(0), Y2(3), DashStyle.Solid, 2, vbBlack)
        DrawLine(X(0) + 5, Y2(3) - 10, X(0), Y2(3), DashStyle.Solid, 2, vbBlack)

        DrawLine(X2(2) - 5, Y(2) - 10, X2(2), Y(2), DashStyle.Solid, 2, vbBlack)
        DrawLine(X2(2) + 5, Y(2) - 10, X2(2), Y(2), DashStyle.Solid, 2, vbBlack)

        gr.Dispose()
    End Sub

    ''' <summary>
    ''' Color is a VB6-style colour integer turned into a Color by ColorTranslator.FromOle, so
    ''' RGB(255, 0, 0) gives red. Both ends are moved down by G_MenuH, and the pen is disposed after
    ''' each line.
    ''' </summary>
    Private Sub DrawLine(ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single, ByVal DS As DashStyle, ByVal DW As Integer, ByVal Color As Integer)
        Dim col As System.Drawing.Color = ColorTranslator.FromOle(Color)
        Dim myPen As New System.Drawing.Pen(col, DW)
        myPen.StartCap = Drawing2D.LineCap.Round
        myPen.EndCap = Drawing2D.LineCap.Round
        myPen.DashStyle = DS
        gr.DrawLine(myPen, X1, Y1 + G_MenuH, X2, Y2 + G_MenuH)
        myPen.Dispose()
    End Sub

    Protected Overrides Function ProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        ' Escape and F1 act as the Cancel and Help buttons; the key is still passed to the base
        ' class afterwards.
        If keyData = Keys.Escape Then
            cmdCancel.PerformClick()

        ElseIf keyData = Keys.F1 Then
            cmdHelp.PerformClick()

        End If

        Return MyBase.ProcessDialogKey(keyData)
    End Function

End Class
End Namespace
