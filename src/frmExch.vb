' Edits one exchanger record of the shared BDT tables, chosen by PAR.VarIdx, in a modal dialog.
' Load takes a snapshot of BDT in BDT_Old. FillExch then copies the record into the text boxes and
' into the ExcH2D and ExcC2D arrays behind the two read-only grids, and grid cells change only
' through the frmSelec dialog opened by ExcHCellClicked and ExcCCellClicked. AcceptExch writes the
' form and both arrays back into BDT, and runs before OK, before the balance, import and export
' dialogs, and on closing. OK keeps the new BDT only after IsExchOK passes, while other close
' paths copy the snapshot back. Return, Right and Left move focus around a ring of ID,
' description, area, passes, the hot grid and the cold grid.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms

Namespace Torlafen.Net
Public Class frmExch

    ''' <summary>
    ''' Help topic of this editor, numbered with the other task editors (nodes 18, functions 28).
    ''' </summary>
    Friend Enum HelpIdx
        HlpCfgExchanger = 20
    End Enum

    ' Constants
    Dim L_LightGray As Integer
    ''' <summary>
    ''' Caption prefix for the discard prompt in FormClosing, read from Msg(542) in Load inside the
    ''' On Error Resume Next block.
    ''' </summary>
    Dim L_Title As String
    ''' <summary>
    ''' Text of txtExchID or txtArea as it was at KeyDown, passed to Text_KeyUp on KeyUp; both boxes
    ''' share this field.
    ''' </summary>
    Dim L_KeyDownTxt As String
    Dim L_KeyUpTxt As String
    Dim L_Activated As Boolean
    ''' <summary>
    ''' Row and column of the current cell in the hot (H) and cold (C) grids; here only
    ''' Grid_RowIsSet and Grid_KeyDownAcross receive them, and the cell-click handlers use them as
    ''' indexes into ExcH2D and ExcC2D.
    ''' </summary>
    Dim L_RowIdxH As Integer
    Dim L_ColIdxH As Integer
    Dim L_RowIdxC As Integer
    Dim L_ColIdxC As Integer
    ''' <summary>
    ''' Snapshot of BDT taken in Load before any edit. FormClosing restores it, and IsBDTChanged
    ''' compares against it.
    ''' </summary>
    Dim BDT_Old As TypeBDT = New TypeBDT
    ''' <summary>
    ''' Two-by-five mirrors of the grids built by Grid_Into_Exch: column 0 holds the Msg(443) and
    ''' Msg(444) row labels, columns 1 to 4 the IDs. AcceptExch, IsExchOK and GetEParamsArray read
    ''' these arrays, not the grid cells, so any grid change must be written to both, as the
    ''' cell-click handlers do.
    ''' </summary>
    Dim ExcH2D As String(,)
    Dim ExcC2D As String(,)

    Private Sub frmExch_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Initial settings

        CursorWait2Current()
        Me.Font = M96_CharSet.GetFontObj(Me.Font, CFG.Charset, CFG.FName)

        BDT_Old = CloneObj(BDT)
        L_LightGray = RGB(225, 225, 225)
        ' TaskChangedOld keeps the task flag from before this dialog; OK ORs it back in and a
        ' cancelled close restores it, so a change flagged earlier survives both paths.
        TaskChangedOld = TSK.TaskChanged
        FrmChanged = False
        FrmCanceled = False
        L_Activated = False

        ' FillExch builds ExcH2D and ExcC2D; AcceptExch and IsExchOK index those arrays later, so
        ' this call has to come before any of them.
        FillExch()
        DescForm()

        ' Runs after DescForm, so the width used is the caption's width with its final text; the
        ' name label sits 50 pixels right of it.
        lblExchName1.Left = lblExchName.Left + lblExchName.Width + 50

        txtExchID.TabIndex = 0

        ' Calls the layout handler directly so the boxes line up over the grid columns before the
        ' form is shown; the handler does not use its arguments.
        frmExch_Resize(Nothing, Nothing)
        Me.CenterToParent()

        CursorDefault2Current()

        If L_Activated Then Exit Sub

        Dim blnUserOK As Boolean
        ' Import and export need a non-blank user ID and a UserRank of 3 or more.
        blnUserOK = (Trim(USR.ID) <> "") And
                      (RGT.UserRank >= 3)

        ' Balance is offered when AppVersion is 0 or a user ID is set. Import needs AppVersion 3
        ' or more plus blnUserOK, and is switched off again when PAR.wMode is 7; export copies
        ' import's state. Example: AppVersion 3 with rank 2 gives neither button.
        cmdBalance.Enabled = (TSK.AppVersion = 0) Or
                             (USR.ID <> "")
        cmdImports.Enabled = (TSK.AppVersion >= 3 And blnUserOK)
        cmdImports.Enabled = cmdImports.Enabled And (Not PAR.wMode = 7)
        cmdExports.Enabled = cmdImports.Enabled

        ' Each button is shown, with its label and separator, only when it is enabled, so an
        ' unavailable action disappears instead of being greyed.
        lblBalance.Visible = cmdBalance.Enabled
        cmdBalance.Visible = cmdBalance.Enabled
        sepBalance.Visible = cmdBalance.Enabled
        lblImports.Visible = cmdImports.Enabled
        cmdImports.Visible = cmdImports.Enabled
        sepImports.Visible = cmdImports.Enabled
        lblExports.Visible = cmdExports.Enabled
        cmdExports.Visible = cmdExports.Enabled
        sepExports.Visible = cmdExports.Enabled

        ' Set focus on first control.
        On Error Resume Next
        ' Errors up to On Error GoTo 0 are ignored so a failing Focus call cannot stop Load. Focus
        ' goes to the description when the ID box is disabled, which is every mode but 4.
        L_Title = Msg(542)
        If txtExchID.Visible Then
            If txtExchID.Enabled Then
                txtExchID.Focus()
            Else
                txtExchDesc.Focus()
            End If
        End If
        On Error GoTo 0
        L_Activated = True
    End Sub

    Private Sub frmExch_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Position controls on screen by lines.

        If Me.WindowState = FormWindowState.Minimized Then Exit Sub

        ' Enforces a minimum of 600 by 415 pixels before laying out.
        Dim Width_Min As Integer = 600
        Dim Height_Min As Integer = 415
        If Me.Width < Width_Min Then Me.Width = Width_Min
        If Me.Height < Height_Min Then Me.Height = Height_Min

        ' Form's height and width without borders [px]
        Dim YM As Integer = Me.Height - 4
        Dim XM As Integer = Me.Width - ToolStrip1.Size.Width - 4

        ' Grid shifting
        Dim GridShift As Integer
        ' The row of labels and boxes starts at the hot grid's left edge.
        GridShift = grdExcH.Left

        ' Exchanger grids
        GridSize(grdExcH)
        GridSize(grdExcC)
        ' Each box sits over grid columns: with grdExcH at Left 10 and column 0 at 100 pixels, ID
        ' spans 10 to 110, description 110 to 310 (twice as wide), area 310 to 410 and passes 410
        ' to 510, with cboPasses laid exactly over txtPasses.
        lblExchID.Left = GridShift
        txtExchID.Left = lblExchID.Left
        lblExchID.Width = grdExcH.Columns(0).Width
        txtExchID.Width = lblExchID.Width
        lblExchDesc.Left = lblExchID.Left + lblExchID.Width
        txtExchDesc.Left = lblExchDesc.Left
        lblExchDesc.Width = 2 * lblExchID.Width
        txtExchDesc.Width = lblExchDesc.Width
        lblArea.Left = lblExchDesc.Left + lblExchDesc.Width
        txtArea.Left = lblArea.Left
        lblArea.Width = lblExchID.Width
        txtArea.Width = lblArea.Width
        lblPasses.Left = lblArea.Left + lblArea.Width
        txtPasses.Left = lblPasses.Left
        lblPasses.Width = lblExchID.Width
        txtPasses.Width = lblPasses.Width
        cboPasses.Top = txtPasses.Top
        cboPasses.Left = txtPasses.Left
        cboPasses.Width = txtPasses.Width
        chkBalanceExch.Left = lblArea.Left

        ' Exchanger streams
        lblHotStrm2.Width = lblExchID.Width
        lblColdStrm2.Width = lblExchID.Width
        cmdHotStrm.Left = lblHotStrm2.Left + lblHotStrm2.Width
        cmdColdStrm.Left = cmdHotStrm.Left
        lblHotStrm.Left = cmdHotStrm.Left + cmdHotStrm.Width + 100
        lblColdStrm.Left = lblHotStrm.Left

    End Sub

    ''' <summary>
    ''' Runs on every close. After OK it returns at once, so the edited BDT stays. Otherwise BDT
    ''' goes back to BDT_Old: at once when cmdOK is disabled, with no prompt when PAR.wMode is 6,
    ''' and in other modes only when AcceptExch plus IsBDTChanged find no change or the user answers
    ''' Yes.
    ''' </summary>
    Private Sub frmExch_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Dim mbr As MsgBoxResult

        ' Close form and don't accept / cancel any data

        If DialogResult = DialogResult.OK Then Exit Sub

        If Not cmdOK.Enabled Then
            BDT = CloneObj(BDT_Old)
        Else
            If PAR.wMode = 6 Then
            Else
                AcceptExch()
                ' AcceptExch puts the on-screen values into BDT first, so IsBDTChanged can compare
                ' them with the snapshot.
                TSK.TaskChanged = IsBDTChanged(BDT_Old, "", Nothing)
                If TSK.TaskChanged Then
                    mbr = MsgBox(Msg(894, -1) + vbCrLf + Msg(938, -1), vbQuestion + vbYesNo, L_Title + ": " + PAR.NameZ)
                    ' Any answer but Yes keeps the form open before the restore below, so the edits
                    ' accepted just above stay in BDT and the form.
                    If mbr <> vbYes Then
                        DialogResult = DialogResult.None
                        e.Cancel = True
                        Exit Sub
                    End If
                End If
            End If

            ' Reached for mode 6, for no change and for Yes; FrmCanceled is set and TaskChanged
            ' goes back to its value from before the dialog.
            BDT = CloneObj(BDT_Old)
            FrmCanceled = True
            TSK.TaskChanged = TaskChangedOld
        End If

    End Sub

    ''' <summary>
    ''' Validates first; on failure IsExchOK has already shown the error and placed focus, and the
    ''' dialog stays open because DialogResult is left unset.
    ''' </summary>
    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        ' OK command button
        ' -----------------

        If Not IsExchOK() Then
            Exit Sub
        Else
            AcceptExch()
        End If

        ' Accept exchanger data
        IgnoreClick = True
        ' Only a real difference from the snapshot marks the form changed, clears BDT.Solved and
        ' calls InitSolverVariables; an OK with no difference leaves the solved state as it was.
        TSK.TaskChanged = IsBDTChanged(BDT_Old, "", Nothing)
        If TSK.TaskChanged Then
            FrmChanged = True
            BDT.Solved = False
            InitSolverVariables()
        End If
        ' ORing with TaskChangedOld keeps a change flagged before this dialog even when this edit
        ' changed nothing.
        TSK.TaskChanged = TSK.TaskChanged Or TaskChangedOld
        ' Setting DialogResult closes the modal form; FormClosing then sees OK and keeps BDT.
        DialogResult = DialogResult.OK

    End Sub

    ''' <summary>
    ''' Closing with Cancel passes through FormClosing, which may ask before discarding edits and
    ''' can keep the form open.
    ''' </summary>
    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        ' Cancel command button
        ' ---------------------
        DialogResult = DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Saves PAR, points it at tab 3 and writes the current edits into BDT with AcceptExch so
    ''' frmBal works on them. PAR is restored afterwards whatever frmBal did to it, and the dialog
    ''' result is not used. The BDT writes stay, and FormClosing still rolls them back unless OK is
    ''' chosen.
    ''' </summary>
    Private Sub cmdBalance_Click(sender As Object, e As EventArgs) Handles cmdBalance.Click
        ' Balance form
        Dim fBal As frmBal
        Dim mbr As DialogResult

        PAR_Old = CloneObj(PAR)

        PAR.TabIdx = 3

        AcceptExch()

        fBal = New frmBal
        mbr = fBal.ShowDialog()
        If mbr = DialogResult.OK Then
            ' Continue
        End If

        PAR = CloneObj(PAR_Old)

    End Sub

    ''' <summary>
    ''' Same pattern as the balance button, with PAR.VarTP set to "S" before frmImp opens.
    ''' </summary>
    Private Sub cmdImports_Click(sender As Object, e As EventArgs) Handles cmdImports.Click
        ' Imports form
        Dim frmI As frmImp
        Dim mbr As DialogResult

        PAR_Old = CloneObj(PAR)

        PAR.TabIdx = 3

        AcceptExch()

        PAR.VarTP = "S"
        PAR.VarIdx = PAR.VarIdx

        frmI = New frmImp
        mbr = frmI.ShowDialog()
        If mbr = DialogResult.OK Then
            ' Continue
        End If

        PAR = CloneObj(PAR_Old)

    End Sub

    ''' <summary>
    ''' Same pattern as the import button, opening frmExp.
    ''' </summary>
    Private Sub cmdExports_Click(sender As Object, e As EventArgs) Handles cmdExports.Click
        ' Exports form
        Dim frmE As frmExp
        Dim mbr As DialogResult

        PAR_Old = CloneObj(PAR)

        PAR.TabIdx = 3

        AcceptExch()

        PAR.VarTP = "S"
        PAR.VarIdx = PAR.VarIdx

        frmE = New frmExp
        mbr = frmE.ShowDialog()
        If mbr = DialogResult.OK Then
            ' Continue
        End If

        PAR = CloneObj(PAR_Old)

    End Sub

    Private Sub cmdHelp_Click(sender As Object, e As EventArgs) Handles cmdHelp.Click
        ' Me.Tag must hold a value here; a Nothing Tag makes ToString throw.
        ShowHelpByID(Me, Me.Tag.ToString)
    End Sub


    ''' <summary>
    ''' Opens frmSelec on the "MF" list, seeded with the current hot stream ID; only on OK does
    ''' SEL.SelID replace the label, which AcceptExch later turns into an index in BDT.Strm.ID.
    ''' </summary>
    Private Sub cmdHotStrm_Click(sender As Object, e As EventArgs) Handles cmdHotStrm.Click
        Dim fSel As frmSelec
        Dim mbr As DialogResult

        SEL.DstTP = "MF"
        SEL.SelID = lblHotStrm2.Text

        fSel = New frmSelec
        mbr = fSel.ShowDialog()

        If mbr = Windows.Forms.DialogResult.OK Then
            lblHotStrm2.Text = SEL.SelID
        End If
    End Sub

    ''' <summary>
    ''' Cold-stream twin of the hot stream button.
    ''' </summary>
    Private Sub cmdColdStrm_Click(sender As Object, e As EventArgs) Handles cmdColdStrm.Click
        Dim fSel As frmSelec
        Dim mbr As DialogResult

        SEL.DstTP = "MF"
        SEL.SelID = lblColdStrm2.Text

        fSel = New frmSelec
        mbr = fSel.ShowDialog()

        If mbr = Windows.Forms.DialogResult.OK Then
            lblColdStrm2.Text = SEL.SelID
        End If
    End Sub

    ''' <summary>
    ''' Writes both grids to one spreadsheet whose title carries the exchanger ID.
    ''' </summary>
    Private Sub cmdExcelE_Click(sender As Object, e As EventArgs) Handles cmdExcelE.Click
        ' Export Process window's data to EXCEL spreadsheet.

        Dim i As Integer
        Dim sheet As String, SheetNm As String
        Dim P_Temp As String = Msg(376, -1) + ": " + BDT.Exch.ID(PAR.VarIdx)
        SheetNm = Msg(542, 0)

        ' Both header arrays are used from index 1, one slot per grid column, and element 0 stays
        ' empty. Header 1 becomes Msg(132), and "@" gives column 1 Excel's text number format.
        Dim P1Head(grdExcH.Columns.Count) As String
        Dim P1Form(grdExcC.Columns.Count) As String
        For i = 1 To UBound(P1Form, 1)
            P1Head(i) = grdExcH.Columns(i - 1).HeaderText
        Next i
        P1Head(1) = Msg(132, -1)
        P1Form(1) = "@"

        ' Built from ExcH2D and ExcC2D, so grid choices not yet accepted are exported too.
        G_Exc.Arr = GetEParamsArray()

        ' PrepareExcelPath("PRINT") runs before SaveExcelSheets, which gets single-element arrays
        ' for one sheet.
        PrepareExcelPath("PRINT")
        SaveExcelSheets(Me, {P_Temp}, {SheetNm}, {P1Head}, {P1Form}, {G_Exc.Arr}, 7)
    End Sub

    Private Sub txtExchID_TextChanged(sender As Object, e As EventArgs) Handles txtExchID.TextChanged

    End Sub

    ''' <summary>
    ''' Saves the text for Text_KeyUp. Return or Right moves to the description; Left wraps to the
    ''' last cell of the cold grid, closing the focus ring.
    ''' </summary>
    Private Sub txtExchID_KeyDown(sender As Object, e As KeyEventArgs) Handles txtExchID.KeyDown
        L_KeyDownTxt = txtExchID.Text
        Select Case e.KeyCode
            Case Keys.Return, Keys.Right
                txtExchDesc.Focus()
            Case Keys.Left
                With grdExcC
                    .Rows(.Rows.Count - 1).Cells(.Columns.Count - 1).Selected = True
                    .CurrentCell = .Rows(.Rows.Count - 1).Cells(.Columns.Count - 1)
                    .Focus()
                End With
        End Select
    End Sub


    Private Sub txtExchID_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtExchID.KeyPress
        ' Just mnemonic characters

        Dim KeyAscii As Integer = Asc(e.KeyChar)
        ' The value AllowedKeys leaves in KeyAscii under the "NAME" rule replaces the typed
        ' character.
        AllowedKeys("NAME", KeyAscii)
        e.KeyChar = Chr(KeyAscii)

    End Sub

    Private Sub txtExchID_KeyUp(sender As Object, e As KeyEventArgs) Handles txtExchID.KeyUp
        L_KeyUpTxt = txtExchID.Text
        ' Text_KeyUp gets the text saved at KeyDown together with the key code.
        Text_KeyUp(txtExchID, L_KeyDownTxt, e.KeyCode)
    End Sub

    Private Sub txtExchDesc_KeyDown(sender As Object, e As KeyEventArgs) Handles txtExchDesc.KeyDown
        Select Case e.KeyCode
            Case Keys.Return, Keys.Right
                txtArea.Focus()
            Case Keys.Left
                ' Left goes to the ID box only when it is enabled, which FillExch allows only in
                ' mode 4.
                If txtExchID.Enabled Then txtExchID.Focus()
        End Select
    End Sub


    Private Sub txtExchDesc_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtExchDesc.KeyPress
        ' Just mnemonic characters

        Dim KeyAscii As Integer = Asc(e.KeyChar)
        ' Same filter as the ID box, with the "DESC" rule.
        AllowedKeys("DESC", KeyAscii)
        e.KeyChar = Chr(KeyAscii)

    End Sub

    Private Sub txtArea_TextChanged(sender As Object, e As EventArgs) Handles txtArea.TextChanged
    End Sub

    ''' <summary>
    ''' Saves the text for Text_KeyUp; Return or Right moves on to the passes combo, Left back to
    ''' the description.
    ''' </summary>
    Private Sub txtArea_KeyDown(sender As Object, e As KeyEventArgs) Handles txtArea.KeyDown

        L_KeyDownTxt = txtArea.Text
        Select Case e.KeyCode
            Case Keys.Return, Keys.Right
                cboPasses.Focus()
            Case Keys.Left
                txtExchDesc.Focus()
        End Select
    End Sub


    Private Sub txtArea_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtArea.KeyPress
        ' Just mnemonic characters

        Dim KeyAscii As Integer = Asc(e.KeyChar)
        ' Same filter, with the "V" rule.
        AllowedKeys("V", KeyAscii)
        e.KeyChar = Chr(KeyAscii)

    End Sub

    Private Sub txtArea_KeyUp(sender As Object, e As KeyEventArgs) Handles txtArea.KeyUp
        L_KeyUpTxt = txtArea.Text
        Text_KeyUp(txtArea, L_KeyDownTxt, e.KeyCode)
    End Sub

    Private Sub cboPasses_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboPasses.SelectedIndexChanged
        ' The pass value kept in txtPasses is the combo's zero-based index, e.g. the third item
        ' writes "2"; AcceptExch stores Val of it and FillExch selects the same index again.
        txtPasses.Text = cboPasses.SelectedIndex.ToString()
    End Sub

    ''' <summary>
    ''' Return or Right jumps to cell (0,1) of the hot grid, skipping the label column;
    ''' SuppressKeyPress keeps the combo from also acting on the key. Left goes back to the area
    ''' box.
    ''' </summary>
    Private Sub cboPasses_KeyDown(sender As Object, e As KeyEventArgs) Handles cboPasses.KeyDown
        With grdExcH
            Select Case e.KeyCode
                Case Keys.Return, Keys.Right
                    e.Handled = True
                    txtPasses.Focus()
                    .Rows(0).Cells(1).Selected = True
                    .CurrentCell = .Rows(0).Cells(1)
                    e.SuppressKeyPress = True
                    .Focus()
                Case Keys.Left
                    e.Handled = True
                    txtArea.Focus()
                    e.SuppressKeyPress = True
            End Select
        End With
    End Sub

    Private Sub cboPasses_KeyPress(sender As Object, e As KeyPressEventArgs) Handles cboPasses.KeyPress
        Dim valkey As Integer

        ' Lets a digit pick an item directly: with four items, '2' selects index 2, while '5' is
        ' past index 3 and ignored.
        If IsNumeric(e.KeyChar) Then
            valkey = Val(e.KeyChar)
            If valkey < 0 OrElse valkey > cboPasses.Items.Count - 1 Then
                Exit Sub
            End If
            cboPasses.SelectedIndex = Val(e.KeyChar)
        End If
    End Sub

    Private Sub grdExcH_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles grdExcH.CellContentClick

    End Sub

    Private Sub grdExcH_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles grdExcH.CellClick
        ' The selection dialog opens only when Grid_RowIsSet, given the row and column fields,
        ' returns True.
        If Grid_RowIsSet(grdExcH, L_RowIdxH, L_ColIdxH) Then
            ExcHCellClicked()
        End If
    End Sub

    Private Sub grdExcH_KeyDown(sender As Object, e As KeyEventArgs) Handles grdExcH.KeyDown

        ' For A to Z the key code equals the letter, so typing a letter also opens the selection
        ' dialog below, as a click would.
        Dim KeyAscii As String = ChrW(e.KeyCode)

        Dim UpperLeft As Boolean, BottomRight As Boolean
        ' Grid_KeyDownAcross is given start column 1 and reports UpperLeft or BottomRight. On
        ' UpperLeft focus goes back to cboPasses; on BottomRight it goes on to cell (0,1) of the
        ' cold grid. The old cell is deselected first so only one grid shows a selection.
        Grid_KeyDownAcross(grdExcH, 1, e, L_ColIdxH, UpperLeft, BottomRight)

        If UpperLeft Then
            With grdExcH.CurrentCell
                grdExcH.Rows(.RowIndex).Cells(.ColumnIndex).Selected = False
            End With
            cboPasses.Focus()
        ElseIf BottomRight Then
            With grdExcH.CurrentCell
                grdExcH.Rows(.RowIndex).Cells(.ColumnIndex).Selected = False
            End With
            grdExcC.Rows(0).Cells(1).Selected = True
            grdExcC.CurrentCell = grdExcC.Rows(0).Cells(1)
            grdExcC.Focus()
        End If

        If KeyAscii Like "[A-Z]" Then
            ExcHCellClicked()
        End If

    End Sub

    Private Sub grdExcC_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles grdExcH.CellContentClick

    End Sub

    Private Sub grdExcC_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles grdExcC.CellClick

        If Grid_RowIsSet(grdExcC, L_RowIdxC, L_ColIdxC) Then
            ExcCCellClicked()
        End If
    End Sub

    Private Sub grdExcC_KeyDown(sender As Object, e As KeyEventArgs) Handles grdExcC.KeyDown

        Dim KeyAscii As String = ChrW(e.KeyCode)
        Dim UpperLeft As Boolean, BottomRight As Boolean
        Grid_KeyDownAcross(grdExcC, 1, e, L_ColIdxC, UpperLeft, BottomRight)

        ' On UpperLeft the cold grid hands focus back to the hot grid's last cell; on BottomRight
        ' it wraps to the ID box.
        If UpperLeft Then
            With grdExcC.CurrentCell
                grdExcC.Rows(.RowIndex).Cells(.ColumnIndex).Selected = False
            End With
            With grdExcH
                .Rows(.Rows.Count - 1).Cells(.Columns.Count - 1).Selected = True
                .CurrentCell = .Rows(.Rows.Count - 1).Cells(.Columns.Count - 1)
                .Focus()
            End With
        ElseIf BottomRight Then
            With grdExcC.CurrentCell
                grdExcC.Rows(.RowIndex).Cells(.ColumnIndex).Selected = False
            End With
            txtExchID.Focus()
        End If

        If KeyAscii Like "[A-Z]" Then
            ExcCCellClicked()
        End If
    End Sub

    ''' <summary>
    ''' Loads the record at PAR.VarIdx into the boxes, combo, stream labels, grids and arrays, then
    ''' decides from PAR.wMode which controls can be edited.
    ''' </summary>
    Public Sub FillExch()
        ' Fill exchanger number to the form
        Dim L_Passes As String(,)

        txtExchID.Text = BDT.Exch.ID(PAR.VarIdx)
        txtExchDesc.Text = BDT.Exch.Desc(PAR.VarIdx)
        ' Str puts a leading space before positive numbers, hence Trim.
        txtArea.Text = Trim(Str(BDT.Exch.Area(PAR.VarIdx)))
        txtPasses.Text = BDT.Exch.Pass(PAR.VarIdx).ToString.Trim

        ListOfPasses(L_Passes)
        Dim i As Integer
        cboPasses.Items.Clear()
        For i = 0 To UBound(L_Passes, 1)
            cboPasses.Items.Add(L_Passes(i, 0))
        Next i
        ' SelectedIndex must be -1 or a valid item index, so BDT.Exch.Pass must fit the list from
        ' ListOfPasses. Setting it raises SelectedIndexChanged, which rewrites txtPasses with the
        ' same index.
        cboPasses.SelectedIndex = BDT.Exch.Pass(PAR.VarIdx)
        ' Only a BAL of 1 ticks the box; any other value leaves the box's state unchanged.
        If BDT.Exch.BAL(PAR.VarIdx) = 1 Then chkBalanceExch.CheckState = CheckState.Checked

        txtExchID.Enabled = (PAR.wMode = 4)
        txtExchID.MaxLength = GetMaxLength("E")
        txtExchDesc.MaxLength = GetMaxLength("LN")

        ' Exchanger Streams
        lblColdStrm2.Text = BDT.Strm.ID(BDT.Exch.CS(PAR.VarIdx))
        lblHotStrm2.Text = BDT.Strm.ID(BDT.Exch.HS(PAR.VarIdx))


        Grid_Into_Exch(ExcH2D, ExcC2D)
        GridProp(grdExcH, ExcH2D)
        GridProp(grdExcC, ExcC2D)

        ' Every editing control is enabled only in mode 4; OK needs AppVersion 0 or a user ID.
        txtExchID.Enabled = PAR.wMode = 4
        txtExchDesc.Enabled = PAR.wMode = 4
        txtArea.Enabled = PAR.wMode = 4
        txtPasses.Enabled = PAR.wMode = 4
        cboPasses.Enabled = PAR.wMode = 4
        cmdHotStrm.Enabled = PAR.wMode = 4
        cmdColdStrm.Enabled = PAR.wMode = 4
        grdExcH.Enabled = PAR.wMode = 4
        grdExcC.Enabled = PAR.wMode = 4
        cmdOK.Enabled = (TSK.AppVersion = 0) OrElse
                        (USR.ID <> "")
        lblOK.Enabled = cmdOK.Enabled

        ' Modes 6 and 7 go on below; every other mode returns here.
        Select Case PAR.wMode
            Case 4
                Exit Sub
            Case 6, 7
            Case Else
                Exit Sub
        End Select

        lblExchName.Enabled = True
        lblExchName1.Enabled = True

        ' GridProp ran while the grids were still disabled, so in modes 6 and 7 their cells keep
        ' the form's back colour even though the grids become clickable; OK stays off in mode 6.
        grdExcH.BackColor = BackColor
        grdExcH.Enabled = True
        grdExcC.BackColor = BackColor
        grdExcC.Enabled = True

        cmdOK.Enabled = (PAR.wMode <> 6)

    End Sub
    ''' <summary>
    ''' Builds fresh 2x5 arrays from the current exchanger: the hot rows come from HI and HO, the
    ''' cold rows from CI and CO, and the four stored indexes become IDs in columns 1 to 4. Column 1
    ''' uses IHF2.ID for a negative index, negated, and BDT.F.ID otherwise; e.g. -3 shows
    ''' IHF2.ID(3).
    ''' </summary>
    Public Sub Grid_Into_Exch(ByRef ArrayH2D As String(,), ByRef ArrayC2D As String(,))
        ' Fill data into Cold and Hot Exchanger grids

        ReDim ArrayC2D(1, 4)
        ReDim ArrayH2D(1, 4)

        ArrayC2D(0, 0) = Msg(443, -1)
        ArrayC2D(1, 0) = Msg(444, -1)

        If BDT.Exch.CI(PAR.VarIdx, 0) < 0 Then   'Negative, so in List of IHFs
            ArrayC2D(0, 1) = IHF2.ID(-BDT.Exch.CI(PAR.VarIdx, 0))
        Else
            ArrayC2D(0, 1) = BDT.F.ID(BDT.Exch.CI(PAR.VarIdx, 0))
        End If
        ArrayC2D(0, 2) = BDT.T.ID(BDT.Exch.CI(PAR.VarIdx, 1))
        ArrayC2D(0, 3) = BDT.P.ID(BDT.Exch.CI(PAR.VarIdx, 2))
        ArrayC2D(0, 4) = BDT.X.ID(BDT.Exch.CI(PAR.VarIdx, 3))

        If BDT.Exch.CO(PAR.VarIdx, 0) < 0 Then   'Negative, so in List of IHFs
            ArrayC2D(1, 1) = IHF2.ID(-BDT.Exch.CO(PAR.VarIdx, 0))
        Else
            ArrayC2D(1, 1) = BDT.F.ID(BDT.Exch.CO(PAR.VarIdx, 0))
        End If
        ArrayC2D(1, 2) = BDT.T.ID(BDT.Exch.CO(PAR.VarIdx, 1))
        ArrayC2D(1, 3) = BDT.P.ID(BDT.Exch.CO(PAR.VarIdx, 2))
        ArrayC2D(1, 4) = BDT.X.ID(BDT.Exch.CO(PAR.VarIdx, 3))

        ArrayH2D(0, 0) = Msg(443, -1)
        ArrayH2D(1, 0) = Msg(444, -1)

        If BDT.Exch.HI(PAR.VarIdx, 0) < 0 Then   'Negative, so in List of IHFs
            ArrayH2D(0, 1) = IHF2.ID(-BDT.Exch.HI(PAR.VarIdx, 0))
        Else
            ArrayH2D(0, 1) = BDT.F.ID(BDT.Exch.HI(PAR.VarIdx, 0))
        End If
        ArrayH2D(0, 2) = BDT.T.ID(BDT.Exch.HI(PAR.VarIdx, 1))
        ArrayH2D(0, 3) = BDT.P.ID(BDT.Exch.HI(PAR.VarIdx, 2))
        ArrayH2D(0, 4) = BDT.X.ID(BDT.Exch.HI(PAR.VarIdx, 3))

        If BDT.Exch.HO(PAR.VarIdx, 0) < 0 Then   'Negative, so in List of IHFs
            ArrayH2D(1, 1) = IHF2.ID(-BDT.Exch.HO(PAR.VarIdx, 0))
        Else
            ArrayH2D(1, 1) = BDT.F.ID(BDT.Exch.HO(PAR.VarIdx, 0))
        End If
        ArrayH2D(1, 2) = BDT.T.ID(BDT.Exch.HO(PAR.VarIdx, 1))
        ArrayH2D(1, 3) = BDT.P.ID(BDT.Exch.HO(PAR.VarIdx, 2))
        ArrayH2D(1, 4) = BDT.X.ID(BDT.Exch.HO(PAR.VarIdx, 3))

    End Sub

    ''' <summary>
    ''' Replaces all grid rows with the array, one row per first-index entry; an empty label in
    ''' (0,0) leaves the grid unchanged.
    ''' </summary>
    Public Sub GridProp(ByVal Grd As DataGridView,
                        ByVal Array2D As String(,))
        'Grid data and colors

        Dim i As Integer, J As Integer
        Dim BackCol As Color

        If Array2D(0, 0) = "" Then Exit Sub

        If Grd.Rows.Count > 0 Then Grd.Rows.Clear()

        BackCol = BackColor
        ' Enabled grids get lblHotStrm2's back colour with a light-gray label column; disabled
        ' grids take the form's colour.
        If Grd.Enabled Then BackCol = lblHotStrm2.BackColor

        For i = 0 To Array2D.GetUpperBound(0)
            With Grd
                Dim NewRow As Integer = .Rows.Add()
                With .Rows(NewRow)
                    For J = 0 To Array2D.GetUpperBound(1)
                        .Cells(J).Value = Array2D(i, J)
                        .Cells(J).Style.Alignment = DataGridViewContentAlignment.MiddleLeft
                        .Cells(J).Style.BackColor = BackCol
                        ' Cells are read-only: values change only through the cell-click handlers,
                        ' which keep the arrays in step.
                        .Cells(J).ReadOnly = True
                    Next J
                    If Grd.Enabled Then .Cells(0).Style.BackColor = Color.LightGray
                End With
            End With
        Next i
        Grd.BackgroundColor = BackColor
        Grd.ScrollBars = ScrollBars.None
        ' Clears any selection on the first cell so no cell looks chosen at the start.
        Grd.Rows(0).Cells(0).Selected = False
        GridSize(Grd)
    End Sub
    ''' <summary>
    ''' Splits the grid width minus 2 evenly over five columns: a 502-pixel grid gives five
    ''' 100-pixel columns, with fractions rounded by the implicit conversion. The grid needs at
    ''' least five columns. GetGridHeight then sets the height for 2 rows.
    ''' </summary>
    Public Sub GridSize(ByVal Grd As DataGridView)

        Dim GridWidth As Integer
        GridWidth = Grd.Width - 0 - 2

        Grd.RowHeadersVisible = False
        Grd.Columns(0).Width = 0.2 * GridWidth
        Grd.Columns(1).Width = 0.2 * GridWidth
        Grd.Columns(2).Width = 0.2 * GridWidth
        Grd.Columns(3).Width = 0.2 * GridWidth
        Grd.Columns(4).Width = 0.2 * GridWidth

        Grd.Height = GetGridHeight(Grd, 2)
    End Sub
    ''' <summary>
    ''' Writes the controls and both arrays back into the record at PAR.VarIdx. The ID is trimmed
    ''' and uppercased; area and passes go through Val, so text that is not numeric becomes 0; IDs
    ''' become indexes through GetVectorIdx.
    ''' </summary>
    Public Sub AcceptExch()
        ' Accept exchanger data from the form to tables BDT
        ' -------------------------------------------------

        ' Exchanger Data
        BDT.Exch.ID(PAR.VarIdx) = UCase(Trim(txtExchID.Text))
        BDT.Exch.Desc(PAR.VarIdx) = txtExchDesc.Text
        BDT.Exch.Area(PAR.VarIdx) = Val(txtArea.Text)
        BDT.Exch.Pass(PAR.VarIdx) = Val(txtPasses.Text)
        BDT.Exch.BAL(PAR.VarIdx) = CheckStateToInteger(chkBalanceExch.CheckState)

        ' Exchanger Streams
        BDT.Exch.CS(PAR.VarIdx) = GetVectorIdx(1, lblColdStrm2.Text, BDT.Strm.ID)

        ' Text matching "*(*)", i.e. containing "(" and ending in ")", is looked up in IHF2.ID and
        ' stored negated. For example, position 3 becomes -3, which Grid_Into_Exch reads back as
        ' IHF2.ID(3); other text is looked up in BDT.F.ID.
        If ExcC2D(0, 1) Like "*(*)" Then  'In list of IHFs
            BDT.Exch.CI(PAR.VarIdx, 0) = -1 * GetVectorIdx(1, ExcC2D(0, 1), IHF2.ID)    'Negative, in List of IHF
        Else
            BDT.Exch.CI(PAR.VarIdx, 0) = GetVectorIdx(1, ExcC2D(0, 1), BDT.F.ID)
        End If
        BDT.Exch.CI(PAR.VarIdx, 1) = GetVectorIdx(1, ExcC2D(0, 2), BDT.T.ID)
        BDT.Exch.CI(PAR.VarIdx, 2) = GetVectorIdx(1, ExcC2D(0, 3), BDT.P.ID)
        BDT.Exch.CI(PAR.VarIdx, 3) = GetVectorIdx(1, ExcC2D(0, 4), BDT.X.ID)

        If ExcC2D(1, 1) Like "*(*)" Then
            BDT.Exch.CO(PAR.VarIdx, 0) = -1 * GetVectorIdx(1, ExcC2D(1, 1), IHF2.ID)  'Negative, in List of IHFs
        Else
            BDT.Exch.CO(PAR.VarIdx, 0) = GetVectorIdx(1, ExcC2D(1, 1), BDT.F.ID)
        End If
        BDT.Exch.CO(PAR.VarIdx, 1) = GetVectorIdx(1, ExcC2D(1, 2), BDT.T.ID)
        BDT.Exch.CO(PAR.VarIdx, 2) = GetVectorIdx(1, ExcC2D(1, 3), BDT.P.ID)
        BDT.Exch.CO(PAR.VarIdx, 3) = GetVectorIdx(1, ExcC2D(1, 4), BDT.X.ID)

        BDT.Exch.HS(PAR.VarIdx) = GetVectorIdx(1, lblHotStrm2.Text, BDT.Strm.ID)
        If ExcH2D(0, 1) Like "*(*)" Then
            BDT.Exch.HI(PAR.VarIdx, 0) = -1 * GetVectorIdx(1, ExcH2D(0, 1), IHF2.ID)  'Negative, in list of IHFs
        Else
            BDT.Exch.HI(PAR.VarIdx, 0) = GetVectorIdx(1, ExcH2D(0, 1), BDT.F.ID)
        End If
        BDT.Exch.HI(PAR.VarIdx, 1) = GetVectorIdx(1, ExcH2D(0, 2), BDT.T.ID)
        BDT.Exch.HI(PAR.VarIdx, 2) = GetVectorIdx(1, ExcH2D(0, 3), BDT.P.ID)
        BDT.Exch.HI(PAR.VarIdx, 3) = GetVectorIdx(1, ExcH2D(0, 4), BDT.X.ID)

        If ExcH2D(1, 1) Like "*(*)" Then
            BDT.Exch.HO(PAR.VarIdx, 0) = -1 * GetVectorIdx(1, ExcH2D(1, 1), IHF2.ID)   'Negative, in list of IHFs
        Else
            BDT.Exch.HO(PAR.VarIdx, 0) = GetVectorIdx(1, ExcH2D(1, 1), BDT.F.ID)
        End If
        BDT.Exch.HO(PAR.VarIdx, 1) = GetVectorIdx(1, ExcH2D(1, 2), BDT.T.ID)
        BDT.Exch.HO(PAR.VarIdx, 2) = GetVectorIdx(1, ExcH2D(1, 3), BDT.P.ID)
        BDT.Exch.HO(PAR.VarIdx, 3) = GetVectorIdx(1, ExcH2D(1, 4), BDT.X.ID)

        ' CleanFTPX_Exch runs last, after every field of this exchanger is written.
        CleanFTPX_Exch(PAR.VarIdx)

    End Sub
    ''' <summary>
    ''' Checks in screen order and stops at the first problem, showing an error and focusing or
    ''' selecting the field. The order is: ID not blank and unique, area positive, then for the hot
    ''' and cold side a chosen stream and filled grid cells.
    ''' </summary>
    Public Function IsExchOK() As Boolean
        ' Check exchanger's data
        ' ----------------------
        Dim i As Integer, J As Integer, K As Integer
        Dim MsgT As String

        Dim dbl As Double
        Dim IsDbl As Boolean

        Dim MsgTxt As String
        MsgTxt = Msg(542, -1) + ": " + PAR.NameZ

        ' ID
        If Trim(txtExchID.Text) = "" Then
            ShowError(Msg(423, -1) + vbCrLf + Msg(424, -1), GetTaskCapt(False, True))
            txtExchID.Focus()
            Return False
        End If

        If Not IsNameUnique(txtExchID.Text, "E", PAR.VarIdx, True) Then
            txtExchID.Focus()
            Return False
        End If

        ' Area
        IsDbl = IsAppDbl(txtArea.Text, dbl)
        ' IsAppDbl must parse the text and the value must be above zero: "0", "-2" and text it
        ' cannot parse all fail.
        If Not IsDbl Or dbl <= 0.0# Then
            ShowError(lblArea.Text + " - " + Msg(514, -1), MsgTxt)
            txtArea.Focus()
            Return False
        End If

        ' Passes  (no check)


        ' Hot Stream
        If Trim(lblHotStrm2.Text) = "" Then
            MsgT = Msg(59, -1)
            ShowError(MsgT, MsgTxt)
            cmdHotStrm.Focus()
            Return False
        End If

        ' In each row, a blank column 1 or 2 is an error. In an ordinary row, a blank in column 3
        ' or 4 ends that row's check with no error. In a row whose column 1 matches "*(*)", a
        ' blank column J of 2 to 4 is accepted when IHF2.Coef(K, J-1) is zero; e.g. a blank column
        ' 3 passes if Coef(K, 2) is zero.
        For i = 0 To 1
            For J = 1 To grdExcH.Columns.Count - 1
                If Trim(ExcH2D(i, J)) = "" Then
                    MsgT = grdExcH.Columns(0).HeaderText + " '" + ExcH2D(i, 0) + "':" + Chr(13) + Chr(10)
                    MsgT = MsgT + Msg(3, -1) + grdExcH.Columns(J).HeaderText + "' !"

                    If ExcH2D(i, 1) Like "*(*)" Then  ' IH data
                        K = Math.Abs(GetVectorIdx(1, ExcH2D(i, 1), IHF2.ID))
                        Select Case J
                            Case 2
                                If IsEQZero(IHF2.Coef(K, 1)) Then MsgT = ""
                            Case 3
                                If IsEQZero(IHF2.Coef(K, 2)) Then MsgT = ""
                            Case 4
                                If IsEQZero(IHF2.Coef(K, 3)) Then MsgT = ""
                        End Select
                    Else
                        If J > 2 Then Exit For
                    End If

                    If MsgT <> "" Then
                        ShowError(MsgT, MsgTxt)
                        ' Selecting the failing cell shows where the gap is; the form stays open.
                        grdExcH.Rows(i).Cells(J).Selected = True
                        Return False
                    End If
                End If
            Next J
        Next i


        ' Cold Stream
        If Trim(lblColdStrm2.Text) = "" Then
            MsgT = Msg(59, -1)
            ShowError(MsgT, MsgTxt)
            cmdColdStrm.Focus()
            Return False
        End If

        ' Same rules for the cold side.
        For i = 0 To 1
            For J = 1 To grdExcC.Columns.Count - 1
                If Trim(ExcC2D(i, J)) = "" Then
                    MsgT = grdExcC.Columns(0).HeaderText + " '" + ExcC2D(i, 0) + "':" + Chr(13) + Chr(10)
                    MsgT = MsgT + Msg(3, -1) + grdExcC.Columns(J).HeaderText + "' !"

                    If ExcC2D(i, 1) Like "*(*)" Then  ' IH data
                        K = Math.Abs(GetVectorIdx(1, ExcC2D(i, 1), IHF2.ID))
                        Select Case J
                            Case 2
                                If IsEQZero(IHF2.Coef(K, 1)) Then MsgT = ""
                            Case 3
                                If IsEQZero(IHF2.Coef(K, 2)) Then MsgT = ""
                            Case 4
                                If IsEQZero(IHF2.Coef(K, 3)) Then MsgT = ""
                        End Select
                    Else
                        If J > 2 Then Exit For
                    End If

                    If MsgT <> "" Then
                        ShowError(MsgT, MsgTxt)
                        grdExcC.Rows(i).Cells(J).Selected = True
                        Return False
                    End If
                End If
            Next J
        Next i


        Return True

    End Function
    ''' <summary>
    ''' Sets every caption, header and tooltip from Msg, in the current language, and registers the
    ''' help topic.
    ''' </summary>
    Public Sub DescForm()
        ' Description of form
        ' -------------------

        If Len(WRK.JustName) > 0 Then
            Me.Text = GetTaskCapt(True, True)
        Else
            Me.Text = Msg(823, -1)
        End If

        lblExchName.Text = Msg(213, -1)
        lblExchName1.Text = PAR.NameZ

        lblExchID.Text = Msg(781, -1)
        lblExchDesc.Text = Msg(124, -1)
        ' The area caption gets the unit text from GetTaskUnit("A", True) appended.
        lblArea.Text = Msg(214, -1) + GetTaskUnit("A", True)
        lblPasses.Text = Msg(913, -1)
        SetTooltipText(cboPasses, Msg(1632, -1), True)
        lblExch.Text = Msg(125, -1)
        lblHotStrm.Text = Msg(441, -1)

        'Additions
        chkBalanceExch.Text = Msg(844, -1)

        'Hot streams
        grdExcH.Columns(0).HeaderText = ""
        grdExcH.Columns(1).HeaderText = Msg(133, -1)
        grdExcH.Columns(2).HeaderText = Msg(134, -1)
        grdExcH.Columns(3).HeaderText = Msg(135, -1)
        grdExcH.Columns(4).HeaderText = Msg(136, -1)

        lblColdStrm.Text = Msg(442, -1)

        'Cold streams
        grdExcC.Columns(0).HeaderText = ""
        grdExcC.Columns(1).HeaderText = Msg(133, -1)
        grdExcC.Columns(2).HeaderText = Msg(134, -1)
        grdExcC.Columns(3).HeaderText = Msg(135, -1)
        grdExcC.Columns(4).HeaderText = Msg(136, -1)


        SetTooltipText(grdExcH, Msg(25, -1), True)
        SetTooltipText(grdExcC, Msg(25, -1), True)
        SetTooltipText(cmdExcelE, "", True)

        cmdOK.ToolTipText = Msg(22, -1)
        cmdCancel.ToolTipText = Msg(23, -1)
        cmdHelp.ToolTipText = Msg(962, -1)
        ' Ampersands are removed from the message text so mnemonic markers do not show on these
        ' labels.
        lblOK.Text = Msg(616, -1).Replace("&", "")
        lblCancel.Text = Msg(619, -1).Replace("&", "")
        lblHelp.Text = Msg(643, -1).Replace("&", "")

        cmdBalance.ToolTipText = Msg(499, -1)
        cmdImports.ToolTipText = Msg(500, -1)
        cmdExports.ToolTipText = Msg(1647, -1)
        lblBalance.Text = Msg(497, -1)
        lblImports.Text = Msg(498, -1)
        lblExports.Text = Msg(1646, -1)

        SetHelpID(Me, HelpIdx.HlpCfgExchanger)

    End Sub

    ''' <summary>
    ''' With the 2x5 arrays, NoToColC is 1+1+5 = 7 and NoOfExcRows is 4, so ExArr is (0..4, 0..7),
    ''' and the first index runs over the five grid columns. On the second index, 1 holds the hot
    ''' caption, 2 and 3 the hot rows transposed, 5 the cold caption and 6 and 7 the cold rows; 0
    ''' and 4 stay empty.
    ''' </summary>
    Public Function GetEParamsArray() As String(,)
        'Export Exchanger parameters into Excel array
        Dim i As Integer, J As Integer
        Dim ExArr As String(,)

        Dim NoToColC As Integer   'No of columns in Tabulator EH
        Dim NoOfExcRows As Integer   'No of total Excel Spreadsheet rows
        Dim Row As Integer   'Index of row in Excel Spreadsheet
        NoToColC = UBound(ExcH2D, 1) + UBound(ExcC2D, 1) + 5
        NoOfExcRows = UBound(ExcH2D, 2)
        ReDim ExArr(NoOfExcRows, NoToColC)

        Row = 1
        ExArr(0, Row) = lblHotStrm.Text + ": " + lblHotStrm2.Text

        Row = Row + 1
        For i = 0 To UBound(ExcH2D, 2)
            For J = 0 To UBound(ExcH2D, 1)
                ExArr(i, Row + J) = ExcH2D(J, i)
            Next J
        Next i

        Row = Row + UBound(ExcH2D, 1) + 2
        ExArr(0, Row) = lblColdStrm.Text + ": " + lblColdStrm2.Text

        Row = Row + 1
        For i = 0 To UBound(ExcC2D, 2)
            For J = 0 To UBound(ExcC2D, 1)
                ExArr(i, Row + J) = ExcC2D(J, i)
            Next J
        Next i

        Return ExArr

    End Function

    ''' <summary>
    ''' Opens frmSelec for the hot-grid cell at L_RowIdxH and L_ColIdxH, with the list type chosen
    ''' by column: "EM", "T*", "P*" or "X*". The label column does nothing.
    ''' </summary>
    Public Sub ExcHCellClicked()
        Dim fSel As frmSelec

        Select Case L_ColIdxH
            Case 0 : Exit Sub
            Case 1 : SEL.DstTP = "EM"   ' F = Models of Machines
            Case 2 : SEL.DstTP = "T*"
            Case 3 : SEL.DstTP = "P*"
            Case 4 : SEL.DstTP = "X*"
        End Select
        SEL.SelID = ExcH2D(L_RowIdxH, L_ColIdxH)

        ' SEL is cloned before IsVarMissing and restored after it, so the dialog opens with the
        ' type and ID set above; when IsVarMissing returns True no dialog opens.
        SEL_Old = CloneObj(SEL)
        If IsVarMissing(SEL.DstTP) Then Exit Sub
        SEL = CloneObj(SEL_Old)

        fSel = New frmSelec
        Dim mbr As DialogResult
        mbr = fSel.ShowDialog()
        If mbr = DialogResult.OK Then
            ' After OK the cell position is checked again and a False result drops the choice;
            ' otherwise array and cell get the same ID, so AcceptExch sees it.
            If Not Grid_RowIsSet(grdExcH, L_RowIdxH, L_ColIdxH) Then Exit Sub
            ExcH2D(L_RowIdxH, L_ColIdxH) = SEL.SelID
            grdExcH.Rows(L_RowIdxH).Cells(L_ColIdxH).Value = ExcH2D(L_RowIdxH, L_ColIdxH)
            grdExcH.Rows(L_RowIdxH).Cells(L_ColIdxH).Selected = True
        End If

    End Sub

    ''' <summary>
    ''' Cold-grid twin of ExcHCellClicked, using L_RowIdxC, L_ColIdxC and ExcC2D.
    ''' </summary>
    Public Sub ExcCCellClicked()
        Dim fSel As frmSelec

        Select Case L_ColIdxC
            Case 0 : Exit Sub
            Case 1 : SEL.DstTP = "EM"  'F = Models of Machines
            Case 2 : SEL.DstTP = "T*"
            Case 3 : SEL.DstTP = "P*"
            Case 4 : SEL.DstTP = "X*"
        End Select
        SEL.SelID = ExcC2D(L_RowIdxC, L_ColIdxC)

        SEL_Old = CloneObj(SEL)
        If IsVarMissing(SEL.DstTP) Then Exit Sub
        SEL = CloneObj(SEL_Old)

        fSel = New frmSelec
        Dim mbr As DialogResult
        mbr = fSel.ShowDialog()
        If mbr = DialogResult.OK Then
            If Not Grid_RowIsSet(grdExcC, L_RowIdxC, L_ColIdxC) Then Exit Sub
            ExcC2D(L_RowIdxC, L_ColIdxC) = SEL.SelID
            grdExcC.Rows(L_RowIdxC).Cells(L_ColIdxC).Value = ExcC2D(L_RowIdxC, L_ColIdxC)
            grdExcC.Rows(L_RowIdxC).Cells(L_ColIdxC).Selected = True
        End If

    End Sub

    ''' <summary>
    ''' Esc clicks Cancel and F1 clicks Help before normal dialog-key handling; the base call still
    ''' runs and its result is returned.
    ''' </summary>
    Protected Overrides Function ProcessDialogKey(keyData As Keys) As Boolean
        ' F1, Esc keys proceeding

        If keyData = Keys.Escape Then
            cmdCancel.PerformClick()
        ElseIf keyData = Keys.F1 Then
            cmdHelp.PerformClick()
        End If
        Return MyBase.ProcessDialogKey(keyData)

    End Function

End Class
End Namespace
