' Dialog for picking a kind of trend variable, a variable (plus, for some kinds, a component,
' group member, reaction or unit), a span of listed historical dates and an optional value limit,
' and then opening the chart. The sixteen type buttons feed Type_Click, which fills lstQty3 and
' lstComp3 from the shared EX.ID and EX.Nm arrays, and SetButtons decides whether OK is allowed.
' The choices live in the shared HST record: cmdOK_Click writes them, Trend_Start and Trend_Fill
' turn them into the TR tag array and GRP settings for frmChart, and the chart's final position
' and span flow back into HST and the HST_3 copy. The IgnoreClick flag is raised around
' programmatic selection changes so the change handlers do not re-run the filling logic.
Namespace Torlafen.Net
Public Class frmHist4
    'Reaction Node Index [1...RNode.n]
    Private RNodePos As Integer

    'Text of the textbox before the last key press
    Private L_KeyDownText As String

    ''' <summary>
    ''' Holds the sixteen type buttons in the order built in frmHist4_Load. A button's array
    ''' position plus one is the type number TpIdx used everywhere else, so position 11 is the
    ''' variable group, 13 reaction extent, 14 mass imbalance and 15 mach nodes.
    ''' </summary>
    Private L_optType() As RadioButton

#Region " Form_Event Handlers"

#Region " frmHist4_FormClosed "

    Private Sub frmHist4_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed

    End Sub

#End Region

#Region " frmHist4_Load "

    ''' <summary>
    ''' The steps run in this order because FinishForm reads the button array and the HST record set
    ''' up above, and SetButtons needs the filled lists. Any run-time error jumps to Error_Handler.
    ''' The normal path also falls through that label, so centering and the cursor reset happen
    ''' either way, and only a real error beeps and puts its description in the title.
    ''' </summary>
    Private Sub frmHist4_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        On Error GoTo Error_Handler

        CursorWait2Current()

        Me.Font = GetFontObj(Font, CFG.Charset, CFG.FName, 0)

        FrmCanceled = False

        IgnoreClick = False

        BDT.nEnS = EnergyStreamsCount()

        ' G_MNodeList starts with a single empty entry. Trend_Fill reads its entries by one-based
        ' position for mach-node tags.
        G_MNodeList = New String() {""}

        '[optType]: Trend variable type
        L_optType = New RadioButton() {optType0, optType1, optType2, optType3, optType4, optType5, optType6, optType7, optType8, optType9, optType10, optType11, optType12, optType13, optType14, optType15}

        lblOpening23.Text = ""
        lblClosing23.Text = ""

        CreateHistDates()

        ' Only the tab, the two dates and the limit are taken from the current HST. Every other
        ' field comes from HST_3, the copy stored at the end of the last cmdOK_Click, so the
        ' previous type and list positions come back when the dialog is reopened.
        HST_3.TabIdx = HST.TabIdx
        HST_3.InitDate = HST.InitDate
        HST_3.LastDate = HST.LastDate
        HST_3.QLimit = HST.QLimit
        HST = CloneObj(HST_3)

        ' A zero limit leaves a default text of 1 so the limit box can be ticked, because
        ' chkStatus3 refuses to stay checked while the text is empty.
        If IsEQZero(HST.QLimit) Then txtStatus3.Text = "1"

        DescForm()

        ' FinishForm relies on DescForm having set the button tags, since UpdateLabels uses a
        ' button's Tag as the variable-list heading.
        FinishForm()

        frmHist4_Resize(Nothing, Nothing)

        SetButtons()

        MessBar(Me, "", 4)

Error_Handler:
        CenterToParent()

        If Err.Number <> 0 Then
            ErrBeep()
            Text = Err.Description
        End If

        CursorDefault2Current()

    End Sub

#End Region

#Region " frmHist4_Resize "

    Private Sub frmHist4_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize

    End Sub

#End Region


#End Region

#Region " Controls_Event Handlers"

#Region " Select Group of Trend Variables"

#Region " optType-'s "

    ''' <summary>
    ''' Each type button passes its array position to Type_Click. CheckedChanged also fires for the
    ''' button being cleared, and Type_Click ignores that one.
    ''' </summary>
    Private Sub optType0_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles optType0.CheckedChanged
        Dim i As Integer = 0
        Type_Click(i)
    End Sub
    Private Sub optType1_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles optType1.CheckedChanged
        Dim i As Integer = 1
        Type_Click(i)
    End Sub
    Private Sub optType12_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles optType12.CheckedChanged
        Dim i As Integer = 12
        Type_Click(i)
    End Sub
    Private Sub optType2_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles optType2.CheckedChanged
        Dim i As Integer = 2
        Type_Click(i)
    End Sub
    Private Sub optType3_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles optType3.CheckedChanged
        Dim i As Integer = 3
        Type_Click(i)
    End Sub
    Private Sub optType4_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles optType4.CheckedChanged
        Dim i As Integer = 4
        Type_Click(i)
    End Sub
    Private Sub optType5_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles optType5.CheckedChanged
        Dim i As Integer = 5
        Type_Click(i)
    End Sub
    Private Sub optType6_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles optType6.CheckedChanged
        Dim i As Integer = 6
        Type_Click(i)
    End Sub
    Private Sub optType7_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles optType7.CheckedChanged
        Dim i As Integer = 7
        Type_Click(i)
    End Sub
    Private Sub optType8_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles optType8.CheckedChanged
        Dim i As Integer = 8
        Type_Click(i)
    End Sub
    Private Sub optType9_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles optType9.CheckedChanged
        Dim i As Integer = 9
        Type_Click(i)
    End Sub
    Private Sub optType13_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles optType13.CheckedChanged
        Dim i As Integer = 13
        Type_Click(i)
    End Sub
    Private Sub optType10_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles optType10.CheckedChanged
        Dim i As Integer = 10
        Type_Click(i)
    End Sub
    Private Sub optType11_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles optType11.CheckedChanged
        Dim i As Integer = 11
        Type_Click(i)
    End Sub
    Private Sub optType14_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles optType14.CheckedChanged
        Dim i As Integer = 14
        Type_Click(i)
    End Sub

    Private Sub optType15_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles optType15.CheckedChanged
        Dim i As Integer = 15
        Type_Click(i)
    End Sub


#End Region

#Region " lstQty3_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstQty3.SelectedIndexChanged"

    ''' <summary>
    ''' Refills lstComp3 for the three kinds whose second list depends on the chosen variable: group
    ''' members, reactions of a reaction node, and members of a mach node. Other kinds only refresh
    ''' the buttons.
    ''' </summary>
    Private Sub lstQty3_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstQty3.SelectedIndexChanged

        If IgnoreClick Then Exit Sub

        Dim idx As Integer
        Dim i As Integer
        Dim j As Integer
        Dim MNodeList() As String = Nothing

        ' GetOptNum gives the one-based type number, so 12, 14 and 16 match the group,
        ' reaction-extent and mach-node buttons.
        Select Case GetOptNum(L_optType)

            Case 12

                'Variable group
                idx = GetVectorIdx(1, lstQty3.Text, BDT.Group.ID)

                ' GetVectorIdx yields 0 when the text is not a group ID. In that case lstComp3 is
                ' left as it was and SetButtons is skipped too.
                If idx = 0 Then Exit Sub

                FillGroupMembers(lstComp3, idx)

                If lstComp3.Items.Count > 0 Then

                    ' Selecting the first member under IgnoreClick keeps
                    ' lstComp3_SelectedIndexChanged from calling SetButtons before the call at the
                    ' end of this handler.
                    IgnoreClick = True

                    lstComp3.SelectedIndex = 0

                    IgnoreClick = False

                End If

            Case 14

                'Reaction extent

                j = GetRNodePos(lstQty3.Text)
                FillNReac(j, lstComp3)

                If lstComp3.Items.Count > 0 Then

                    IgnoreClick = True
                    lstComp3.SelectedIndex = 0
                    IgnoreClick = False

                End If

            Case 16

                'Mach nodes
                i = CInt(Val(GetSubstring(lstQty3.Text, "[", "]", 0, 0)))
                ' The text between the brackets is the ID that Type_Click wrapped in brackets for
                ' each entry. Val turns it into the position used in EX.Nm, so a non-numeric ID
                ' gives 0 and reads EX.Nm(0).
                MNodeMembers(EX.Nm(i), MNodeList)
                FillInList(lstComp3, MNodeList)
                ' The first member entry is dropped, as in the other fills where position 0 holds
                ' an empty string.
                If lstComp3.Items.Count > 0 Then lstComp3.Items.RemoveAt(0)

        End Select

        SetButtons()

    End Sub

#End Region

#Region " lstComp3_SelectedIndexChanged "

    Private Sub lstComp3_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstComp3.SelectedIndexChanged

        If IgnoreClick Then Exit Sub

        SetButtons()

    End Sub

#End Region

#End Region

#Region "  Select Historical Period"

#Region " lstDates3_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lstDates3.KeyUp"

    ''' <summary>
    ''' Escape clears the whole multi-item selection. SetDateLabels then falls back to the full
    ''' period, so the labels and HST dates show the first and last listed dates.
    ''' </summary>
    Private Sub lstDates3_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lstDates3.KeyUp

        Select Case e.KeyCode

            Case Keys.Escape

                If lstDates3.SelectedIndex > -1 Then

                    'Cancel previous selection
                    On Error Resume Next

                    ' Errors while deselecting are ignored until On Error GoTo 0 below.
                    For i As Integer = 0 To lstDates3.Items.Count - 1
                        lstDates3.SetSelected(i, False)
                    Next

                    lstDates3.SelectedIndex = -1

                    On Error GoTo 0

                End If

        End Select

        ' Runs after every key release, not only Escape, so arrow-key moves also update the labels
        ' and HST.InitDate and HST.LastDate.
        SetDateLabels()

    End Sub

#End Region

#Region " lstDates3_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstDates3.MouseUp"

    ''' <summary>
    ''' Mouse selection is complete on release, so the labels and HST dates are refreshed here from
    ''' the final selection rather than on each index change.
    ''' </summary>
    Private Sub lstDates3_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstDates3.MouseUp

        SetDateLabels()

    End Sub

#End Region

#Region " lstDates3_SelectedIndexChanged "

    Private Sub lstDates3_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstDates3.SelectedIndexChanged

        ' Selection changes made under IgnoreClick skip the button refresh; code that makes them
        ' calls SetButtons itself.
        If IgnoreClick Then Exit Sub

        SetButtons()

    End Sub

#End Region

#Region " cmdOpening23_Click,cmdClosing23_Click"

    ''' <summary>
    ''' Opens the date picker with the current opening label as its default. Only when DefineDate
    ''' returns True is the chosen text written back and the list selection moved to match.
    ''' IgnoreClick is restored to its earlier value rather than cleared, so an outer suppression
    ''' stays intact.
    ''' </summary>
    Private Sub cmdOpening23_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOpening23.Click

        Dim OpenDefaultDate As String

        If Not lblOpening23.Text = "" Then OpenDefaultDate = lblOpening23.Text

        If DefineDate(lblOpening3.Text, True, True, OpenDefaultDate) Then

            lblOpening23.Text = OpenDefaultDate

            IgnoreClickOld = IgnoreClick
            IgnoreClick = True

            UpdateDateSelect()

            IgnoreClick = IgnoreClickOld

            SetButtons()

        End If

    End Sub

    ''' <summary>
    ''' Same steps as cmdOpening23_Click, applied to the closing date and its label.
    ''' </summary>
    Private Sub cmdClosing23_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdClosing23.Click

        Dim ClosingDefaultDate As String

        If Not lblClosing23.Text = "" Then ClosingDefaultDate = lblClosing23.Text

        If DefineDate(lblClosing3.Text, True, True, ClosingDefaultDate) Then

            lblClosing23.Text = ClosingDefaultDate

            IgnoreClickOld = IgnoreClick
            IgnoreClick = True

            UpdateDateSelect()

            IgnoreClick = IgnoreClickOld

            SetButtons()

        End If

    End Sub

#End Region

#Region " Select Value Limit Condition"

    ''' <summary>
    ''' Together with txtStatus3_KeyUp, keeps the box checked only while the limit text is
    ''' non-empty. cmdOK_Click reads the text only when the box is checked.
    ''' </summary>
    Private Sub chkStatus3_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkStatus3.CheckedChanged

        If chkStatus3.Checked And txtStatus3.Text = "" Then

            chkStatus3.Checked = False
            ErrBeep()

        End If

    End Sub

    Private Sub txtStatus3_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtStatus3.TextChanged


    End Sub

    ''' <summary>
    ''' Stores the text as it was before the key, so NumberWithDot can judge the new character
    ''' against it.
    ''' </summary>
    Private Sub txtStatus3_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtStatus3.KeyDown

        L_KeyDownText = txtStatus3.Text

    End Sub

    Private Sub txtStatus3_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtStatus3.KeyPress

        ' NumberWithDot takes the character code by reference, and whatever code it leaves is
        ' written back as the typed character.
        Dim i As Integer = Asc(e.KeyChar)
        NumberWithDot(i, L_KeyDownText)
        e.KeyChar = Chr(i)

    End Sub

    Private Sub txtStatus3_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtStatus3.KeyUp

        If txtStatus3.Text = "" Then chkStatus3.Checked = False

    End Sub

#End Region

#Region " Select Trend Values "

    Private Sub optVal30_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optVal30.CheckedChanged


    End Sub

    Private Sub optVal31_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optVal31.CheckedChanged

    End Sub

    Private Sub optVal32_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optVal32.CheckedChanged
    End Sub

#End Region


#Region " cmdOK_Click"

    ''' <summary>
    ''' Collects the selections into HST and runs the chart. It then rebuilds the lists and dates
    ''' from what the chart left in HST and stores a copy in HST_3 for the next opening.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        Dim FileNm As String = " '" & GetHistoryName() & "' "

        ' The labels are put in order first. SetDateLabels then rewrites them, along with
        ' HST.InitDate and HST.LastDate, from the list selection when the list has entries.
        SwapDateLabels()

        SetDateLabels()

        CursorWait2Current()

        HST.TpIdx = GetOptNum(L_optType)

        ' Indices are stored one-based so that 0 means "not used". For example, the third item of
        ' lstQty3 gives QtyIdx 3, and no selection gives 0.
        HST.QtyIdx = lstQty3.SelectedIndex + 1
        HST.CompIdx = lstComp3.SelectedIndex + 1

        ' Concentration, reaction extent and mass imbalance keep both indices. The group button
        ' keeps only the member index, and every other kind keeps only the variable.
        If optType1.Checked Or optType13.Checked Or optType14.Checked Then
            'Concentration
            'Reaction extent
            'Mass imbalance

        ElseIf optType11.Checked Or optType13.Checked Then
            'Variable group
            HST.QtyIdx = 0

        Else
            'Single variable
            HST.CompIdx = 0

        End If

        HST.GrpIdx = 0

        ' A GrpIdx above 0 is what sends Trend_Start down the group path.
        If HST.TpIdx = 12 Then HST.GrpIdx = GetVectorIdx(1, lstQty3.Text, BDT.Group.ID)

        '0 Default Status condition
        HST.QLimit = 0.0#

        ' Val reads only the leading number of the text, so text that does not start with a number
        ' gives a limit of 0, the same as leaving the box unchecked.
        If chkStatus3.Checked Then HST.QLimit = Val(txtStatus3.Text)

        ' The status bar names the variable. When a component is set and the type is neither 15
        ' nor 16, it names the component instead.
        If HST.TpIdx = 15 Then
            'Mass imbalance
            MessBar(Me, Msg(591, -1) & " " & lstQty3.Items(HST.QtyIdx - 1).ToString & "...", 4)

        ElseIf HST.TpIdx = 16 Then
            'Mach nodes
            MessBar(Me, Msg(591, -1) & " " & lstQty3.Items(HST.QtyIdx - 1).ToString & "...", 4)

        ElseIf HST.CompIdx = 0 Or HST.TpIdx = 15 Then
            MessBar(Me, Msg(591, -1) & " " & lstQty3.Items(HST.QtyIdx - 1).ToString & "...", 4)

        Else
            MessBar(Me, Msg(591, -1) & " " & lstComp3.Items(HST.CompIdx - 1).ToString & "...", 4)

        End If

        ' Maps the three value buttons to 0, 1 and 2; with none checked the result is -1.
        HST.ExpIdx = GetOptNum(New RadioButton() {optVal30, optVal31, optVal32}) - 1

        Refresh()

        ' Shows the chart modally. On return it may have changed HST.QtyIdx or HST.CompIdx and the
        ' HST dates.
        Trend_Start()

        ' Errors while restoring the selections are ignored. A stored index of 0 becomes -1, which
        ' clears that list's selection.
        On Error Resume Next

        If HST.TpIdx = 12 Then

            lstQty3.SelectedIndex = HST.QtyIdx - 1

            lstComp3.SelectedIndex = HST.CompIdx - 1

        Else

            lstQty3.SelectedIndex = HST.QtyIdx - 1

            lstComp3.SelectedIndex = HST.CompIdx - 1

        End If

        On Error GoTo 0

        ' The span from the chart can reach outside the listed times. DefHistDates clamps it
        ' before the labels and the list selection are rebuilt.
        DefHistDates()

        lblOpening23.Text = GetAppDate(HST.InitDate)

        lblClosing23.Text = GetAppDate(HST.LastDate)

        UpdateDateSelect()

        HST_3 = CloneObj(HST)

        MessBar(My.Forms.frmHist, "", 4)

        CursorDefault2Current()

    End Sub

#End Region

#Region " cmdHelp_Click"

    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHelp.Click

        ShowHelpByID(Me, Tag.ToString)

    End Sub

#End Region

#Region " cmdCancel_Click"

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click

        ' Setting DialogResult closes the form when it is shown as a dialog.
        DialogResult = Windows.Forms.DialogResult.Cancel

    End Sub

#End Region

#End Region

#End Region

#Region " Procedures"

#Region " Type_Click: Select Variable List "

    ''' <summary>
    ''' Rebuilds lstQty3, and lstComp3 where needed, for button position Index, whose type number is
    ''' Index + 1. VariableList first fills EX.ID and EX.Nm, whose entry 0 is empty, so most cases
    ''' copy EX.Nm and drop list item 0. Selections made here are wrapped in IgnoreClick so the list
    ''' handlers stay quiet, and SetButtons runs once at the end.
    ''' </summary>
    Private Sub Type_Click(ByRef Index As Integer)

        ' CheckedChanged fires on both the cleared and the newly checked button; only the checked
        ' one goes on.
        If L_optType(Index).Checked = False Then Exit Sub

        If IgnoreClick Then Exit Sub

        UpdateLabels(Index + 1)

        VariableList(Index, EX.ID, EX.Nm, False)

        Dim i As Integer

        Select Case Index + 1

            Case 1
                'Flowrate

                FillInList(lstQty3, EX.Nm)

                If lstQty3.Items.Count > 0 Then

                    lstQty3.Items.RemoveAt(0)

                End If

            Case 2
                'Concentration

                FillInList(lstQty3, EX.Nm)

                If lstQty3.Items.Count > 0 Then lstQty3.Items.RemoveAt(0)

                If lstComp3.Items.Count < 1 Then

                    FillComp(lstComp3)

                End If

                If lstComp3.Items.Count > 0 Then

                    IgnoreClick = True

                    lstComp3.SelectedIndex = 0

                    IgnoreClick = False

                Else

                    ' With no components available, the concentration button is disabled.
                    optType1.Enabled = False

                End If

            Case 3 To 10
                'Energy flow
                'Temperature
                'Pressure
                'Humidity
                'Roughness
                'Auxiliary
                'HT coefficient
                'Heat duty


                FillInList(lstQty3, EX.Nm)

                If lstQty3.Items.Count > 0 Then lstQty3.Items.RemoveAt(0)

            Case 11
                'QMIN status

                FillInList(lstQty3, EX.Nm)

                If lstQty3.Items.Count > 0 Then lstQty3.Items.RemoveAt(0)

            Case 12
                'Variable group

                FillGroup(lstQty3)

                'Remove empty string
                If lstQty3.Items.Count > 0 Then

                    lstQty3.Items.RemoveAt(0)

                    If lstQty3.Items.Count > 0 Then lstQty3.SelectedIndex = 0

                End If

            Case 13
                'Stock

                FillInList(lstQty3, EX.Nm)

                If lstQty3.Items.Count > 0 Then lstQty3.Items.RemoveAt(0)

            Case 14
                'Reaction extent

                FillInList(lstQty3, EX.Nm)

                If lstQty3.Items.Count > 0 Then

                    'Remove empty string
                    lstQty3.Items.RemoveAt(0)

                    Dim no As Integer = lstQty3.Items.Count

                    ' The list is walked from the end, so removing an entry does not shift the
                    ' entries still to be checked. Nodes whose InvR flag is 1 are dropped.
                    For i = no To 1 Step -1

                        RNodePos = GetRNodePos(lstQty3.Items(i - 1).ToString)

                        If BDT.RNode.InvR(RNodePos) = 1 Then

                            lstQty3.Items.RemoveAt(i - 1)

                        End If

                    Next

                    ' Under suppression, selects the first remaining node and loads its reactions
                    ' into lstComp3. This is the same work lstQty3_SelectedIndexChanged would do
                    ' for that selection.
                    IgnoreClick = True

                    If lstQty3.Items.Count > 0 Then lstQty3.SelectedIndex = 0

                    RNodePos = GetRNodePos(lstQty3.Text)

                    FillNReac(RNodePos, lstComp3)

                    IgnoreClick = False

                End If

                If lstComp3.Items.Count > 0 Then

                    IgnoreClick = True

                    lstComp3.SelectedIndex = 0

                    IgnoreClick = False

                Else

                    optType13.Enabled = False

                End If

            Case 15
                'Mass imbalance

                FillInList(lstQty3, EX.Nm)

                If lstQty3.Items.Count > 0 Then

                    'Remove empty string
                    lstQty3.Items.RemoveAt(0)

                    ' Empty entries are removed from the end until the first non-empty one is
                    ' reached; empty entries further up stay.
                    For i = lstQty3.Items.Count - 1 To 0 Step -1

                        If Not lstQty3.Items(i).ToString = "" Then Exit For

                        lstQty3.Items.RemoveAt(i)

                    Next

                End If

                ' For mass imbalance the second list offers a unit choice, the flow unit or
                ' percent. Trend_Fill copies the chosen one into each tag's Unit.
                lstComp3.Items.Clear()
                lstComp3.Items.Add(BDT.U.Flow)
                lstComp3.Items.Add("%")

                IgnoreClick = True

                lstComp3.SelectedIndex = 0

                IgnoreClick = False

            Case 16
                'Mach nodes

                If IsArrayOK(EX.Nm) Then

                    ' Builds a list parallel to EX.Nm with each entry shown as its ID in brackets,
                    ' and an empty entry 0 like the other sources. lstQty3_SelectedIndexChanged
                    ' reads the number back from between the brackets.
                    Dim NodeNm(UBound(EX.Nm)) As String

                    NodeNm(0) = ""

                    For i = 1 To UBound(EX.Nm)

                        NodeNm(i) = "[" & EX.ID(i) & "]"

                    Next

                    FillInList(lstQty3, NodeNm)

                    If lstQty3.Items.Count > 0 Then

                        lstQty3.Items.RemoveAt(0)

                        If lstQty3.Items.Count > 0 Then lstQty3.SelectedIndex = 0

                    End If

                Else

                    lstQty3.Items.Clear()

                End If

        End Select

        ' Makes sure the first variable is selected without firing the list handler. If the list
        ' came out empty while data exist, the type is disabled so it cannot be chosen again.
        If lstQty3.Items.Count > 0 Then
            'Nonempty list of [lstQty3]

            If Not lstQty3.SelectedIndex = 0 Then

                IgnoreClick = True

                lstQty3.SelectedIndex = 0

                IgnoreClick = False

            End If

        Else
            'Empty list of [lstQty3]

            If IsArrayOK(EX.Nm) Then L_optType(Index).Enabled = False

        End If

        ' Only types 2, 12, 14 and 15 keep a component selection. For all others it is cleared
        ' under suppression, so SetButtons and cmdOK_Click see no component.
        Select Case Index + 1

            Case 2, 12, 14, 15

            Case Else
                IgnoreClick = True
                If lstComp3.SelectedIndex > -1 Then lstComp3.SelectedIndex = -1
                IgnoreClick = False

        End Select

        SetButtons()

    End Sub

#End Region

#Region " FinishForm: Fill Variables of Form "

    Public Sub FinishForm()
        ':::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::
        'This procedure enables the types of variables with nonempty lists
        'in the option group [optType], selects the current type
        'and fills the list of historical periods.
        ':::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::

        Dim i As Integer

        ' IgnoreClick is raised while the buttons are enabled and checked, then lowered just
        ' before the direct Type_Click call, because Type_Click exits when the flag is set.
        IgnoreClick = True

        'Enable Option Controls with a non-empty list of variables
        For i = 0 To L_optType.Length - 1

            ' GetMaxIdx receives the array position, and a result above 0 means data of that type
            ' exist.
            L_optType(i).Enabled = GetMaxIdx(i) > 0

        Next

        'Concentrations need more than one component
        optType1.Enabled = BDT.C.n > 1

        If IsGTZero(HST.QLimit) Then chkStatus3.Checked = True

        If IsGTZero(HST.QLimit) Then txtStatus3.Text = Trim(Str(HST.QLimit))

        ' With no stored type, the first enabled button becomes the type. For example, if
        ' positions 0 and 1 are disabled and 2 is enabled, TpIdx becomes 3.
        If HST.TpIdx <= 0 Then
            'Check out whether a nonempty list exist
            For i = 0 To L_optType.Length - 1

                If L_optType(i).Enabled Then

                    HST.TpIdx = i + 1

                    Exit For

                End If

            Next

        End If

        If HST.QtyIdx = 0 Then HST.QtyIdx = 1

        IgnoreClick = True

        'Emulation of the standard Option Group checking
        'to avoid an odd initial Click-Event
        L_optType(HST.TpIdx - 1).Checked = True

        IgnoreClick = False

        ' Called directly because the CheckedChanged event above was suppressed.
        Type_Click(HST.TpIdx - 1)

        If lstComp3.Items.Count > 0 Then

            IgnoreClick = True

            lstComp3.SelectedIndex = 0

            IgnoreClick = False

        End If

        'Fill Historical Periods
        FillInList(lstDates3, DHCR.DT)

        'Remove empty string
        lstDates3.Items.RemoveAt(0)

        ' DHCR.DT and DHCR.TM are read by one-based position, matching the list after its empty
        ' first entry is removed: list item k-1 corresponds to DHCR position k.
        If lstDates3.Items.Count > 0 Then

            DefHistDates()
            lblOpening23.Text = GetAppDate(HST.InitDate)
            lblClosing23.Text = GetAppDate(HST.LastDate)

            UpdateDateSelect()

        Else

            lblOpening23.Text = ""
            lblClosing23.Text = ""

        End If

        IgnoreClick = False

        IgnoreClick = True

        ' Value option 3 becomes the default each time the form is filled, which gives HST.ExpIdx
        ' 2 unless the user changes it.
        optVal32.Checked = True

        IgnoreClick = False

    End Sub

#End Region

#Region " DescForm: Description and Tools"

    Public Sub DescForm()
        ':::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::
        'This procedure offers language- and property-independent description
        'of all objects presented on the Form.
        ':::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::

        Text = GetTaskCapt(True, True)

        'Task Bar
        '========

        cmdOK.ToolTipText = Msg(635, -1)
        cmdCancel.ToolTipText = Msg(577, -1)

        'Block 3
        '=======

        lblTitle3.Text = Msg(373, -1)

        SetTooltipText(lstDates3, Msg(629, -1), True)

        optVal30.Text = "&1 " & Msg(194, -1)
        optVal31.Text = "&2 " & Msg(2105, -1)
        optVal32.Text = "&3 " & Msg(212, -1)

        ' Ampersands are stripped from these button captions so they carry no access-key marker.
        cmdOK.Text = Msg(206, -1).Replace("&", "")
        cmdHelp.Text = Msg(643, -1).Replace("&", "")
        cmdCancel.Text = Msg(183, -1).Replace("&", "")

        cmdHelp.ToolTipText = Msg(962, -1)
        cmdHelp.ToolTipText = Msg(962, -1)
        cmdOK.ToolTipText = Msg(632, -1)
        cmdOpening23.ToolTipText = Msg(489, -1)
        cmdClosing23.ToolTipText = Msg(489, -1)

        fraStatus3.Text = "&" & Msg(277, -1) & ":"
        SetTooltipText(chkStatus3, Msg(236, -1), True)

        SetHelpID(Me, 54)

        lblDate3.Text = Msg(924, -1)
        lblOpening3.Text = Msg(279, -1)
        lblClosing3.Text = Msg(280, -1)

        fraVal3.Text = Msg(186, -1)

        ' Each type caption is stored in the button's Tag as well. UpdateLabels uses that Tag as
        ' the variable-list heading for types without a fixed heading.
        optType0.Tag = Msg(187, -1)
        optType1.Tag = Msg(188, -1)
        optType12.Tag = Msg(1805, -1)
        optType2.Tag = Msg(221, -1)
        optType3.Tag = Msg(134, -1)
        optType4.Tag = Msg(135, -1)
        optType5.Tag = Msg(136, -1)
        optType6.Tag = Msg(191, -1)
        optType7.Tag = Msg(247, -1)
        optType8.Tag = Msg(1583, -1)
        optType9.Tag = Msg(193, -1)
        optType13.Tag = Msg(2019, -1)
        optType10.Tag = Msg(278, -1)
        optType11.Tag = Msg(379, -1)
        optType14.Tag = Msg(2080, -1)
        optType15.Tag = Msg(2231, -1)

        optType0.Text = optType0.Tag.ToString
        optType1.Text = optType1.Tag.ToString
        optType12.Text = optType12.Tag.ToString
        optType2.Text = optType2.Tag.ToString
        optType3.Text = optType3.Tag.ToString
        optType4.Text = optType4.Tag.ToString
        optType5.Text = optType5.Tag.ToString
        optType6.Text = optType6.Tag.ToString
        optType7.Text = optType7.Tag.ToString
        optType8.Text = optType8.Tag.ToString
        optType9.Text = optType9.Tag.ToString
        optType13.Text = optType13.Tag.ToString
        optType10.Text = optType10.Tag.ToString
        optType11.Text = optType11.Tag.ToString
        optType14.Text = optType14.Tag.ToString
        optType15.Text = optType15.Tag.ToString

        ' For ordinary types UpdateLabels also fills lstComp3 with components, so the component
        ' list is already populated before FinishForm runs.
        UpdateLabels(HST.TpIdx)

        SetTooltipText(lstQty3, Msg(634, -1), True)

        SetTooltipText(lstComp3, Msg(634, -1), True)

    End Sub

#End Region

#Region " SetButtons: Set Visibility of Band"

    Public Sub SetButtons()
        ':::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::
        'This procedure enables the Start button and shows or hides
        'the list of components.
        ':::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::

        Dim idxLD As Integer = lstDates3.SelectedIndex
        ' The count feeds the OK rule below. OK needs at least one listed date, a selected
        ' variable and, for concentration only, a selected component; for example, concentration
        ' with no component chosen keeps OK disabled.
        Dim CountLD As Integer = lstDates3.Items.Count

        'cmdOK
        cmdOK.Enabled = CountLD > 0 And lstQty3.SelectedIndex >= 0 And (Not (optType1.Checked) Or lstComp3.SelectedIndex >= 0)

        ' The component column shows when there are several components or any groups, or when
        ' reaction extent or mass imbalance is chosen. Otherwise it is hidden and lstQty3 takes
        ' the height of the dates list.
        If BDT.C.n > 1 Or _
           BDT.Group.n > 0 Or _
           optType13.Checked Or _
           optType14.Checked Then

            'Visualize Components
            lblComp3.Visible = True
            lstComp3.Visible = True

            'Alignment of heights of [lstQty3] and [lstComp3]
            lstQty3.Height = lblComp3.Top - lstQty3.Top

            ' Only concentration, group, reaction extent and mass imbalance use the second list.
            ' For the others its selection is cleared and its background is set to the form color.
            lstComp3.Enabled = optType1.Checked Or optType11.Checked Or optType13.Checked Or optType14.Checked

            If lstComp3.Enabled Then

                'Sticking to standard color of [lstDates3]
                lstComp3.BackColor = lstDates3.BackColor

            Else

                lstComp3.BackColor = Me.BackColor

                ' The earlier IgnoreClick value is restored rather than cleared, because
                ' SetButtons can be called from inside an already suppressed section.
                Dim IgnoreClickSaved As Boolean = IgnoreClick

                IgnoreClick = True

                lstComp3.SelectedIndex = -1

                lstComp3.Enabled = True

                IgnoreClick = IgnoreClickSaved

            End If

        Else

            'Hide Components
            lblComp3.Visible = False
            lstComp3.Visible = False

            lstQty3.Height = lstDates3.Height

        End If

    End Sub

#End Region

#Region " GetOptNum: Current Option-Button Check"

    ''' <summary>
    ''' Returns the one-based position of the first checked button. It returns 0 when none is
    ''' checked or the array is not usable.
    ''' </summary>
    Public Function GetOptNum(ByVal Opt() As RadioButton) As Integer

        GetOptNum = 0

        If Not IsArrayOK(Opt) Then Exit Function

        For i As Integer = 0 To Opt.Length - 1

            If Opt(i).Checked Then

                GetOptNum = i + 1

                Exit For

            End If

        Next

    End Function

#End Region

#Region " UpdateDateSelect: Select List a Period for Selection"

    Public Sub UpdateDateSelect()
        ':::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::
        'This procedure selects in the list box [lstDates3] the period
        'between the dates shown in the date labels.
        ':::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::

        If lblOpening23.Text = "" Then Exit Sub

        If lblClosing23.Text = "" Then Exit Sub

        If lstDates3.Items.Count = 0 Then Exit Sub

        Dim i As Integer
        Dim NewEndIdx As Integer
        Dim NewBegIdx As Integer

        Dim OpeningDate, ClosingDate As String

        Dim WinOpeningDate As Date = GetWinDate(lblOpening23.Text, False)
        Dim WinClosingDate As Date = GetWinDate(lblClosing23.Text, False)

        ' A reversed pair is swapped only locally; the label texts stay as they are.
        If WinOpeningDate > WinClosingDate Then Swap(WinOpeningDate, WinClosingDate)

        Dim FirstListDate As Date = GetWinDate(lstDates3.Items(0).ToString, False)
        Dim LastListDate As Date = GetWinDate(lstDates3.Items(lstDates3.Items.Count - 1).ToString, False)

        'Clear Selection
        For i = 0 To lstDates3.Items.Count - 1
            lstDates3.SetSelected(i, False)
        Next

        'Check out the list boundaries for User selection
        If WinClosingDate < FirstListDate Then Exit Sub
        ' Together with the check above, a period wholly before or after the listed dates leaves
        ' the list with nothing selected.
        If WinOpeningDate > LastListDate Then Exit Sub

        'Fix the Initial Date for Selection
        If WinOpeningDate < FirstListDate Then WinOpeningDate = FirstListDate

        'Fix the Final Date for Selection
        If WinClosingDate > LastListDate Then WinClosingDate = LastListDate

        ' The clamped dates are turned back into list text so GetListboxIdx can find them. For
        ' example, with ten entries, an opening date before the first entry and a closing date
        ' equal to the fourth, entries 0 to 3 are selected.
        OpeningDate = GetAppDate(WinOpeningDate)
        ClosingDate = GetAppDate(WinClosingDate)

        NewEndIdx = GetListboxIdx(ClosingDate, lstDates3)
        NewBegIdx = GetListboxIdx(OpeningDate, lstDates3)

        ' A date not found in the list falls back to the first entry.
        If NewBegIdx < 0 Then NewBegIdx = 0
        If NewEndIdx < 0 Then NewEndIdx = 0

        'Select the period
        For i = NewBegIdx To NewEndIdx
            lstDates3.SetSelected(i, True)
        Next

        ' SelectedIndex is set last so the closing entry becomes the current item.
        lstDates3.SelectedIndex = NewEndIdx

    End Sub

#End Region

#Region " SwapDateLabels: Swap Date Labels"

    Public Sub SwapDateLabels()
        ':::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::
        'This procedure swaps the texts of the date labels
        'when the opening date is later than the closing date.
        ':::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::

        If lblOpening23.Text = "" Then Exit Sub

        If lblClosing23.Text = "" Then Exit Sub

        Dim WinOpeningDate As Date = GetWinDate(lblOpening23.Text, False)
        Dim WinClosingDate As Date = GetWinDate(lblClosing23.Text, False)

        If WinOpeningDate > WinClosingDate Then
            Dim TmpText As String = lblOpening23.Text
            lblOpening23.Text = lblClosing23.Text
            lblClosing23.Text = TmpText
        End If

    End Sub

#End Region

#Region " SetDateLabels: Show Text in Date Labels"

    Public Sub SetDateLabels()
        ':::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::
        'This procedure
        '                  receives the Period Selec List Box ([lstDates()])
        '     and modifies  only the values of Dates labels ([lblOpening(0)]
        '                                              [lblClosing(0)]),
        'which present calendar dates subjected to the Actual Selected Period,
        '                  then  the procedure updates especially constructed
        'Initial and Final  Date Integers ({HST.InitDate}, {HST.LastDate}).
        ':::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::

        If HST.TabIdx <= 1 Then Exit Sub

        ' Nothing changes when HST.TabIdx is 1 or less.
        Dim iBeg, iEnd As Integer

        If lstDates3.Items.Count > 0 Then
            'There are dates in the list

            If ItemSelected(lstDates3, iBeg, iEnd) Then

                'Selected
                iBeg = iBeg + 1
                ' The arithmetic treats the second value from ItemSelected as a count. A selection
                ' starting at zero-based item 2 with count 3 becomes DHCR positions 3 to 5.
                iEnd = iBeg + iEnd - 1
            Else

                'Whole Historical Period
                iBeg = 1
                iEnd = lstDates3.Items.Count
            End If

            ' The HST dates come from DHCR.TM and the label texts from DHCR.DT, at the same
            ' positions.
            HST.InitDate = DHCR.TM(iBeg)
            HST.LastDate = DHCR.TM(iEnd)

            lblOpening23.Text = DHCR.DT(iBeg)
            lblClosing23.Text = DHCR.DT(iEnd)

        End If

    End Sub

#End Region

#Region " UpdateLabels: Update Labels"

    ''' <summary>
    ''' Sets both list headings for type number TpIdx. For ordinary types, the component heading and
    ''' list are refreshed only when the heading differs, so repeated calls do not refill lstComp3
    ''' each time.
    ''' </summary>
    Public Sub UpdateLabels(ByVal TpIdx As Integer)

        Select Case TpIdx

            ' A type number of 0 also lands here, so a form with no stored type gets the flowrate
            ' heading.
            Case Is <= 2
                'Flowrate and concentration
                lblQty3.Text = Msg(132, -1)

            Case 12
                'Variable group
                lblQty3.Text = Msg(380, -1)
                lblComp3.Text = Msg(381, -1)

            Case 14
                'Reaction extent
                lblQty3.Text = Msg(2022, -1)
                lblComp3.Text = Msg(105, -1)

            Case 15
                lblQty3.Text = Msg(50, -1)
                lblComp3.Text = Msg(205, -1)

            Case 16
                lblQty3.Text = Msg(51, -1)
                lblComp3.Text = Msg(50, -1)

            Case Else
                'Other types: description of the option button
                lblQty3.Text = L_optType(TpIdx - 1).Tag.ToString

        End Select

        Select Case TpIdx

            Case 12, 14, 15, 16
                'Variable group, reaction extent, mass imbalance and mach nodes keep their labels
                Exit Sub

        End Select

        If lblComp3.Text <> Msg(126, -1) Then
            lblComp3.Text = Msg(126, -1)
            FillComp(lstComp3)
        End If

    End Sub

#End Region

#Region " DefHistDates: Define Historical Dates HST.InitDate, HST.LastDate"

    Public Sub DefHistDates()
        ':::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::
        'This procedure fix the historical dates [HST.InitDate], [HST.LastDate].
        ':::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::

        If lstDates3.Items.Count = 0 Then Exit Sub

        If Not IsArrayOK(DHCR.TM) Then Exit Sub

        ' An unset or too-early opening time becomes the first listed time; a later one is kept as
        ' it is.
        If IsNothing(HST.InitDate) Then HST.InitDate = DHCR.TM(1)
        If HST.InitDate.Equals(Date.MinValue) Then HST.InitDate = DHCR.TM(1)
        If HST.InitDate < DHCR.TM(1) Then HST.InitDate = DHCR.TM(1)

        ' An unset or too-late closing time becomes the time of the last list entry, which is
        ' DHCR.TM at the list count.
        If IsNothing(HST.LastDate) Then HST.LastDate = DHCR.TM(lstDates3.Items.Count)
        If HST.LastDate.Equals(Date.MinValue) Then HST.LastDate = DHCR.TM(lstDates3.Items.Count)
        If HST.LastDate > DHCR.TM(lstDates3.Items.Count) Then HST.LastDate = DHCR.TM(lstDates3.Items.Count)

    End Sub

#End Region

#Region " Trend_Start and Trend_Fill "

#Region " Trend_Start()"

    Public Sub Trend_Start()
        ':::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::
        'This procedure fills the trend tags of the selected variables
        'and shows the chart.

        'Single trending     for each  {HST.TpIdx} when {HST.GrpIdx=0}
        'Variable group      for each  {HST.GrpIdx>0}
        ':::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::


        Dim InitDate As Date
        Dim LastDate As Date

        Span_DefPos(HST.InitDate, HST.LastDate)

        ' GRP is rebuilt from GRP_Init on every start, so settings left by an earlier chart do not
        ' carry over.
        GRP = CloneObj(GRP_Init)

        GRP.LastDate = HST.LastDate 'Left-hand side

        ' The end moves to the following day and then passes through GetBegDtm, so the last
        ' selected day lies inside the charted range.
        GRP.LastDate = DateAdd("d", 1, GRP.LastDate)

        GRP.LastDate = GetBegDtm(GRP.LastDate)

        GRP.QLimit = HST.QLimit

        GRP.ChartCount = GetMaxChartCount()

        If HST.GrpIdx = 0 Then
            'Trending

            GRP.Pos = HST.QtyIdx

            ' Pos is the one-based entry the chart starts on: the component for types that step
            ' through lstComp3, and the variable otherwise. Type 15 stays on the variable because
            ' its second list holds units.
            If HST.CompIdx > 0 Then
                'Insertion of components.

                If HST.TpIdx <> 15 Then

                    GRP.Pos = HST.CompIdx

                End If

            End If

            GRP.Name = lblQty3.Text

            ' TagCount is the length of the list the chart steps through. It counts variables by
            ' default, and components for concentration and reaction extent.
            GRP.TagCount = lstQty3.Items.Count

            Select Case HST.TpIdx

                Case 2
                    'Concentration
                    GRP.Name = lblComp3.Text & "<" & lblQty3.Text & ">"
                    GRP.TagCount = lstComp3.Items.Count

                Case 14
                    'Reaction extent
                    GRP.Name = Msg(2019, -1) & "<" & lblQty3.Text & ">"
                    GRP.TagCount = lstComp3.Items.Count

                Case 15
                    'Mass imbalance
                    GRP.Name = PrunedText(Msg(2080, -1), "&")

                Case 16
                    'Mach nodes
                    GRP.Name = PrunedText(Msg(2231, -1), "&")

            End Select

            Trend_Fill(GRP.TagCount, HST.TpIdx, HST.QtyIdx, HST.CompIdx)

        Else

            GRP.Pos = HST.QtyIdx

            If HST.CompIdx > 0 Then
                'Insertion of components.

                GRP.Pos = HST.CompIdx

            End If

            ' For a group, the chart title is the group ID and the tag count is its member count
            ' from GetNGM.
            GRP.Name = BDT.Group.ID(HST.GrpIdx)
            GRP.TagCount = GetNGM(HST.GrpIdx)

            Trend_FillG(HST.GrpIdx, GRP.TagCount)

        End If

        ' With no tags, or a first tag left empty, the chart is not shown and the current GRP
        ' becomes the new GRP_Init.
        If GRP.TagCount = 0 Then

            ErrBeep()

            GRP_Init = CloneObj(GRP)

        ElseIf TR(0).tag = "" Then

            ErrBeep()

            GRP_Init = CloneObj(GRP)

        Else

            ' The chart runs modally. Its result value is not used; what matters is the state it
            ' leaves in GRP and SPN.
            Dim G_frmChart As New frmChart

            Dim rv As DialogResult = G_frmChart.ShowDialog()
            G_frmChart.Dispose()

            ' The chart's final position is written back into whichever index it was stepping. For
            ' a group, the group's own row in lstQty3 is looked up again by its ID.
            If HST.GrpIdx = 0 Then
                'Trending

                If HST.CompIdx = 0 OrElse HST.TpIdx = 15 Then

                    HST.QtyIdx = GRP.Pos

                Else

                    HST.CompIdx = GRP.Pos

                End If

            Else

                HST.QtyIdx = GetListboxIdx(BDT.Group.ID(HST.GrpIdx), lstQty3) + 1
                HST.CompIdx = GRP.Pos

            End If

            ' The new period comes from the chart's ZeroDate and CurSpan: InitDate is one span
            ' before ZeroDate, and LastDate is one span after InitDate, less one day.
            InitDate = CalcXDate(SPN.XUnit, GRP.ZeroDate, -SPN.CurSpan).AddDays(0)
            LastDate = CalcXDate(SPN.XUnit, InitDate, SPN.CurSpan).AddDays(-1)

            HST.InitDate = InitDate
            HST.LastDate = LastDate

            ' TR is discarded and SPN and GRP are reset from their initial copies, so the next
            ' start begins from the same base.
            ReDim TR(0)

            TR = Nothing

            SPN = CloneObj(SPN_Init)

            GRP = CloneObj(GRP_Init)

        End If

    End Sub

#End Region

#Region " Trend_Fill(TagCount)"

    ''' <summary>
    ''' Builds one TR tag per entry of the list being stepped through, each with tag text,
    ''' description, unit and a quantity code for its type. TagCount only stops the work when it is
    ''' 0; the array length comes from the list counts.
    ''' </summary>
    Public Sub Trend_Fill(ByVal TagCount As Integer, ByVal TpIdx As Integer, ByVal QtyIdx As Integer, ByVal CompIdx As Integer)

        If TagCount = 0 Then Exit Sub

        Dim i As Integer

        Dim total As Integer

        Dim p As Integer = 1

        If TpIdx = 16 Then
            'Mach nodes
            total = lstQty3.Items.Count

        Else

            ' Types without a component, and type 15, step through the variables; the rest step
            ' through the components of the chosen variable.
            If CompIdx = 0 Or TpIdx = 15 Then

                total = lstQty3.Items.Count

            Else

                total = lstComp3.Items.Count

            End If

        End If

        ' TR gets exactly one entry per list item, indices 0 to total-1.
        ReDim TR(total - 1)

        Dim QID, CID, DtbIdx As Integer
        Dim qop, cop As String

        For i = p - 1 To total - 1

            ' In variable mode each entry names its own variable, and type 15 also takes the
            ' chosen unit. In component mode the one chosen variable is paired with each
            ' component.
            If CompIdx = 0 Or TpIdx = 15 Then

                qop = lstQty3.Items(i).ToString

                TR(i).tag = qop

                If TpIdx = 15 Then

                    ' The unit is read at CompIdx-1 of lstComp3, where position 1 is the flow unit
                    ' and position 2 is percent.
                    cop = lstComp3.Items(CompIdx - 1).ToString

                End If

            Else

                qop = lstQty3.Items(QtyIdx - 1).ToString

                cop = lstComp3.Items(i).ToString

            End If

            CID = 0

            Select Case TpIdx

                Case 1
                    'Flowrate

                    QID = GetVarPos("S", qop, "")

                    TR(i).Desc = BDT.Strm.Desc(QID)

                    TR(i).Unit = GetVarUnit("S", QID)

                    TR(i).QTP = "MF"

                Case 2
                    'Concentration

                    QID = GetVarPos("S", qop, "")
                    ' Concentration tags read as component<variable>, and the unit appends a basis
                    ' description looked up through the stream's entry in BDT.MS.
                    CID = GetVarPos("C", "", cop)

                    TR(i).tag = cop & "<" & qop & ">"

                    TR(i).Desc = BDT.C.Desc(CID)

                    TR(i).Unit = BDT.U.Conc & GetConcUnitsDesc(BDT.ConcBas(BDT.MS(QID)))

                    TR(i).QTP = "C"

                Case 3
                    'Energy flow

                    QID = GetVarPos("S", qop, "")

                    TR(i).Desc = BDT.Strm.Desc(QID)

                    TR(i).Unit = GetHFlowUnit(BDT.U.Flow, BDT.U.Heat)

                    TR(i).QTP = "HF"

                Case 4
                    'Temperature

                    QID = GetVarPos("T", qop, "")

                    TR(i).Desc = BDT.T.Desc(QID)

                    TR(i).Unit = BDT.U.Temp

                    TR(i).QTP = "T"

                Case 5
                    'Pressure

                    QID = GetVarPos("P", qop, "")

                    TR(i).Desc = BDT.P.Desc(QID)

                    TR(i).Unit = BDT.U.Pres

                    TR(i).QTP = "P"

                Case 6
                    'Wetness

                    QID = GetVarPos("X", qop, "")

                    TR(i).Desc = BDT.X.Desc(QID)

                    TR(i).Unit = BDT.U.Wetn

                    TR(i).QTP = "X"

                Case 7
                    'Roughness

                    QID = GetVarPos("EPS", qop, "")

                    TR(i).Desc = BDT.Eps.Desc(QID)

                    TR(i).Unit = BDT.U.Leng

                    TR(i).QTP = "EPS"

                Case 8
                    'Auxiliary

                    QID = GetVarPos("V", qop, "")

                    TR(i).Desc = BDT.A.Desc(QID)

                    TR(i).Unit = AuxUnitFromDesc2(BDT.A.ID(QID), "[1]", True)

                    TR(i).QTP = "V"

                Case 9
                    'HT coeff.

                    QID = GetVarPos("HTC", qop, "")

                    TR(i).Desc = BDT.Exch.Desc(QID)

                    TR(i).Unit = BDT.U.HTC

                    TR(i).QTP = "HTC"

                Case 10
                    'Heat duty

                    QID = GetVarPos("Q", qop, "")

                    TR(i).Desc = BDT.Exch.Desc(QID)

                    TR(i).Unit = GetHFlowUnit(BDT.U.Flow, BDT.U.Heat)

                    TR(i).QTP = "Q"

                Case 11
                    'QMIN/QCRIT Status

                    Dim QfNm As String

                    ' TR(i).tag still holds the variable name set above, since type 11 always runs
                    ' with CompIdx 0. QID is then replaced by DtbIdx, so tag, description and unit
                    ' use that index rather than the one GetQminIdx2 returned.
                    QID = GetQminIdx2(TR(i).tag)

                    QfNm = GetQminDesc2(QID, DtbIdx)

                    QID = DtbIdx

                    TR(i).tag = GetQminName(QID, 0)
                    TR(i).Desc = GetQminDesc(QID)

                    TR(i).Unit = GetVarUnit("QMIN", QID)

                    TR(i).QTP = "QMIN"

                Case 13
                    'Stock

                    QID = GetVarPos("M", qop, "")

                    TR(i).Desc = BDT.Strm.Desc(QID)

                    TR(i).Unit = GetMassUnit(BDT.U.Flow, "")

                    TR(i).QTP = "M"

                Case 14
                    'Reaction extent

                    QID = GetVarPos("N", qop, "")     'Extent index
                    ' Reaction extent stores the extent node as QID and the reaction as CID, with
                    ' tags of the form reaction<node>.
                    CID = GetVarPos("R", cop, "")    'Reaction index

                    TR(i).tag = cop & "<" & qop & ">"

                    TR(i).Desc = GetVarDesc("R", CID, 0)   'Reaction index

                    TR(i).Unit = GetRExtentUnit(BDT.U.Flow)

                    TR(i).QTP = "RE"

                Case 15
                    'Mass imbalance

                    QID = GetVarPos("N", qop, "")
                    ' For mass imbalance, CID keeps the unit row number and the unit text itself
                    ' becomes the tag's Unit.
                    CID = CompIdx

                    TR(i).tag = qop

                    TR(i).Desc = GetVarDesc("N", QID, CID)

                    TR(i).Unit = cop

                    TR(i).QTP = "IMB"

                Case 16
                    'Mach nodes

                    QID = i + 1
                    ' Mach-node tags take their names from G_MNodeList by one-based position:
                    ' entry i+1 for list item i.
                    CID = 0

                    TR(i).tag = G_MNodeList(QID)

                    TR(i).Desc = Msg(51, -1)

                    TR(i).Unit = BDT.U.Flow

                    TR(i).QTP = "IMB"

            End Select

            ' Every tag starts with empty selection fields, axis captions in DescY slots 1 and 2,
            ' no points, and a data array of four rows and one column.
            TR(i).SelX = ""
            TR(i).SelY = ""

            TR(i).QID = QID
            TR(i).CID = CID

            TR(i).DescY = New String(2) {}

            TR(i).DescY(1) = Msg(559, 0)
            TR(i).DescY(2) = Msg(567, 0)

            TR(i).PointCount = 0

            ReDim TR(i).Arr(3, 0)

        Next

    End Sub

#End Region

#End Region

    ''' <summary>
    ''' Escape and F1 trigger the Cancel and Help buttons from anywhere on the form. The key is
    ''' still handed to the base handler afterwards.
    ''' </summary>
    Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean
        If (keyData = Keys.Escape) Then
            Me.cmdCancel.PerformClick()
        ElseIf (keyData = Keys.F1) Then
            Me.cmdHelp.PerformClick()
        End If
        Return MyBase.ProcessDialogKey(keyData)
    End Function

#End Region


End Class
End Namespace
