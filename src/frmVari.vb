' Dialog that lists a task's saved variants and lets the user open, create, relabel, delete, clear
' and compare them, keeping the global task state BDT in step. FillVariantsList writes each list
' line at fixed columns taken from L_Posit. List1_SelectedIndexChanged reads the line back at the
' same columns into txtID, txtHeader and cboParam, so the two methods must keep the same layout.
' SetControls runs after every selection or text change to enable the buttons. CompareVariant
' gathers, per value type, the entries whose type, value or error differ from the base task, then
' saves one sheet per type plus a summary sheet.
Namespace Torlafen.Net
Public Class frmVari

    ''' <summary>
    ''' Holds txtID's text from key down so key up can put it back, which makes the ID box read-only
    ''' from the keyboard.
    ''' </summary>
    Private L_KeyDownTxt As String
    ''' <summary>
    ''' ID of the selected list item, set on selection and reset to 0 after an update; the update,
    ''' delete and compare actions work on it.
    ''' </summary>
    Private L_VariID As Integer
    Private L_Param() As Integer    ' array of param IDs
    Private L_ParamCh() As String   ' array of text-variants of params
    Private L_Posit() As Integer    ' array of pos.IDs
    '
    Private Sub frmVari_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Any error jumps to the exit label, which also runs on success. G_LoadErr and a Cancel
        ' result tell the caller that loading failed.
        On Error GoTo Error_Handler_Exit
        CursorWait2Current()
        '
        Me.Font = GetFontObj(Me.Font, CFG.Charset, List1.Font.Name, 0.0F)
        ReDim L_Param(2)
        ReDim L_ParamCh(2)
        ReDim L_Posit(2)
        '
        L_Param(0) = 0
        L_Param(1) = 1
        L_Param(2) = 2
        L_ParamCh(0) = "A(M+G)"
        L_ParamCh(1) = "B(M+C)"
        L_ParamCh(2) = "C(R+C)"
        '
        L_Posit(0) = 0
        L_Posit(1) = 8
        L_Posit(2) = 54
        '
        AddArrayItems2(cboParam, L_ParamCh, L_Param)
        '
        L_VariID = 0
        txtID.Text = ""
        txtHeader.Text = ""
        cboParam.SelectedIndex = -1
        txtHeader.MaxLength = GetMaxLength("VARI")
        FillVariantsList()
        ' Preselects the task's current variant when its ID is positive and no larger than the
        ' list count; otherwise the first entry is selected. Selecting an item fills the edit
        ' fields through List1_SelectedIndexChanged.
        If List1.Items.Count >= BDT.Vari.ID AndAlso BDT.Vari.ID > 0 Then
            List1.SelectedIndex = GetObjectIdx2(Str(BDT.Vari.ID), List1)
        Else
            If List1.Items.Count > 0 Then List1.SelectedIndex = 0
        End If
        SetControls()
        '
        SetHelpID(Me, 110)
        DescForm()
        MessBar(Me, "", 4)
        '
Error_Handler_Exit:
        CursorDefault2Current()
        G_LoadErr = (Err.Number <> 0)
        If G_LoadErr Then
            ErrBeep()
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End If
        Exit Sub
    End Sub

    Private Sub cmdOpen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOpen.Click
        Dim VID As Integer
        Dim VHead, VTP As String
        Dim lng_vari As Integer
        Dim SavedOK As Boolean
        '
        If List1.SelectedIndex < 0 Then
            ErrBeep()
            Exit Sub
        End If
        VID = Val(txtID.Text)
        If VID = 0 Then Exit Sub
        '
        G_VariMode = True
        VHead = Trim(txtHeader.Text)
        VTP = Trim(cboParam.Text)
        ' The kind is stored as the label's index in L_ParamCh, e.g. "B(M+C)" gives 1. The variant
        ' is saved first only if its description or kind differs from what BDT holds.
        lng_vari = GetVarVectorIdx(0, VTP, L_ParamCh)
        If BDT.Vari.Desc <> VHead OrElse BDT.Vari.Param <> lng_vari Then
            Call SaveTabVariant(VID, VHead, lng_vari, SavedOK)
        End If
        ' The task is rebuilt from BDT_Start before the variant is applied. The variant's fields
        ' are then written back, and the result is copied into BDT_Prev, BDT_Curr and BDT_Curr2.
        BDT = CloneObj(BDT_Start)
        ApplyVariant(VID, SavedOK, -1)
        Call ExportCFG_From(VID)
        BDT.Vari.ID = VID
        BDT.Vari.Desc = VHead
        BDT.Vari.Param = lng_vari
        '
        BDT_Prev = CloneObj(BDT)
        BDT_Curr = CloneObj(BDT)
        BDT_Curr2 = CloneObj(BDT)
        '
        WorkMode.wMode = 7
        WorkMode.OMode = 1800
        '
        frmGUI.SetAllMenus()
        frmGUI.SetMenuVariants()
        GUI_ModeMess()
        ' When the opened variant is the one held in BDT_Vari, the task is marked unsolved before
        ' the schema is redrawn.
        If BDT.Vari.ID = BDT_Vari.Vari.ID Then BDT.Solved = False
        Call DrawSchema(False)
        CursorDefault2Current()
        FrmCanceled = False
        '
        Me.DialogResult = Windows.Forms.DialogResult.OK
        '
    End Sub
    Private Sub cmdNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNew.Click
        Dim x As Integer
        Dim VHead, VTP As String
        Dim lng_vari As Integer
        Dim UDTsave As Boolean
        Dim BDT0 As TypeBDT
        '
        x = GetMaxVariantID(False)
        VHead = Trim(txtHeader.Text)
        VTP = Trim(cboParam.Text)
        lng_vari = GetVarVectorIdx(0, VTP, L_ParamCh)
        BDT0 = CloneObj(BDT)
        BDT.Vari.ID = x + 1
        BDT.Vari.Desc = VHead
        BDT.Vari.Param = lng_vari
        ' If variants are not yet created in the database, UDTsave stays False, and the task is
        ' restored with a beep.
        If AreVariantsCreated(VDB.Dbs, True) Then
            Call SaveTabVariant(BDT.Vari.ID, VHead, lng_vari, UDTsave)
        End If
        If Not UDTsave Then
            ErrBeep()
            BDT = CloneObj(BDT0)
            Exit Sub
        End If
        FillVariantsList()
        ' The new entry is selected by its ID text, which fills the edit fields from the list
        ' line.
        List1.SelectedIndex = GetObjectIdx2(Str(BDT.Vari.ID), List1)
        Call DrawSchema(False)
        SetControls()
        ' The ID, description and kind are put back, so the working task keeps its own variant
        ' after the new one is listed.
        BDT.Vari.ID = BDT0.Vari.ID
        BDT.Vari.Desc = BDT0.Vari.Desc
        BDT.Vari.Param = BDT0.Vari.Param
    End Sub
    Private Sub cmdUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUpdate.Click
        Dim y, VID, lng_param As Integer
        Dim VHead, lng_paramCh As String
        Dim UDTSave As Boolean
        '
        y = List1.SelectedIndex
        ' Saves under the ID of the last selected item, not under txtID. The stored kind is
        ' L_Param at the label's index.
        VID = L_VariID
        VHead = Trim(txtHeader.Text)
        lng_paramCh = Trim(cboParam.Text)
        lng_param = GetVarVectorIdx(0, lng_paramCh, L_ParamCh)
        lng_param = Val(L_Param(lng_param))
        Call SaveTabVariant(VID, VHead, lng_param, UDTSave)
        If Not UDTSave Then Exit Sub
        ' The fields are emptied and the list refilled; selecting the old index again fills the
        ' fields from the refreshed line.
        L_VariID = 0
        txtID.Text = ""
        txtHeader.Text = ""
        cboParam.SelectedIndex = -1
        FillVariantsList()
        List1.SelectedIndex = y
        '
    End Sub
    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        Dim SelIdx, lng_1, y As Integer
        Dim Warn, Capt, SQL As String
        Dim Found, CountOK As Boolean
        Dim BDT1 As TypeBDT
        '
        y = List1.SelectedIndex
        Capt = GetTaskCapt(False, True)
        ' Found is true when the variant to delete is the one open in the task, which changes the
        ' warning text and what happens afterwards.
        Found = (L_VariID = BDT.Vari.ID)
        '
        If Found Then
            Warn = Msg(2051, -1) & " #" & Trim(Str(L_VariID)) & " " & Msg(2054, -1)
        Else
            Warn = Msg(2051, -1) & " #" & L_VariID & ":"
        End If
        Warn &= vbCrLf & Msg(2050, -1) & " ?"
        If MsgBox(Warn, _
                  MsgBoxStyle.Question + MsgBoxStyle.OkCancel, _
                  Capt) <> MsgBoxResult.Ok Then Exit Sub
        '
        If IsHistOpen() Then
            SQL = GetHist2VariCountSQL(L_VariID)
            lng_1 = Val(RetrieveStrValue(HDB.Ole, SQL, False, CountOK))
            If lng_1 > 0 Then
                Capt = GetTaskCapt(False, True) & " [" & Msg(2050, -1) & "]"
                Warn = Msg(2051, -1) & " #" & L_VariID & ": " & Msg(1796, -1) & " " & Msg(2060, -1) & " " & lng_1 & " " & Msg(2061, -1)
                Warn &= vbCrLf & Msg(162, -1)
                If MsgBox(Warn, _
                    MsgBoxStyle.Question + MsgBoxStyle.OkCancel + MsgBoxStyle.DefaultButton2, _
                    Capt) <> MsgBoxResult.Ok Then Exit Sub
            End If
            Call DeleteHistVariant(L_VariID)
        End If
        '
        If IsVariantDeleted(Me, L_VariID) Then
            If BDT.Vari.ID = L_VariID Then
                If BDT.Vari.ID = List1.Items.Count Then BDT.Vari.ID = BDT.Vari.ID - 1
            Else
                If BDT.Vari.ID > L_VariID Then BDT.Vari.ID = BDT.Vari.ID - 1
            End If
            txtID.Text = ""
            txtHeader.Text = ""
            cboParam.SelectedIndex = -1
            SelIdx = List1.SelectedIndex
            FillVariantsList()
            ' The old selection index is kept, or moved up one when it now lies past the shortened
            ' list.
            If SelIdx > List1.Items.Count - 1 Then SelIdx = SelIdx - 1
            List1.SelectedIndex = SelIdx
            GUI_MessBar(GetTaskCapt(True, True), 9)
            '
            If Found Then
                BDT1 = CloneObj(BDT_Prev)
                Me.Text = GetTaskCapt(True, True)
                Call DrawSchema(False)
                If List1.Items.Count > 0 Then
                    BDT = CloneObj(BDT1)
                Else
                    BDT_Vari = CloneObj(BDT_Init)
                    WorkMode.wMode = 0
                    WorkMode.OMode = 0
                End If
            End If
        End If
        '
        SetControls()
        '
    End Sub
    Private Sub cmdClear_Click(sender As Object, e As EventArgs) Handles cmdClear.Click
        Dim VID As Integer
        '
        VID = Val(txtID.Text)
        Call ClearVariValues(VID)
    End Sub
    Private Sub cmdCompare_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCompare.Click
        Call CompareVariant()
    End Sub
    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHelp.Click
        ShowHelpByID(Me, Me.Tag.ToString)
    End Sub
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        ' If no variant was opened, leaving the dialog resets WorkMode to 0.
        If Not G_VariMode Then
            WorkMode.wMode = 0
            WorkMode.OMode = 0
        End If
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub
    Private Sub cboParam_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboParam.SelectedIndexChanged
        SetControls()
    End Sub
    Private Sub txtID_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtID.KeyDown
        L_KeyDownTxt = txtID.Text
    End Sub
    Private Sub txtID_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtID.KeyPress
        ' Every typed character is swallowed with a beep. KeyUp then restores the text saved on
        ' KeyDown, so other edits do not persist either.
        e.KeyChar = Nothing
        ErrBeep()
    End Sub
    Private Sub txtID_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtID.KeyUp
        txtID.Text = L_KeyDownTxt
    End Sub
    Private Sub txtID_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtID.TextChanged
    End Sub
    Private Sub txtHeader_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtHeader.TextChanged
        SetControls()
    End Sub
    Private Sub List1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles List1.Click
    End Sub
    Private Sub List1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles List1.SelectedIndexChanged
        Dim Y As Integer
        Dim TScur As String
        Dim ny As String
        '
        Y = List1.SelectedIndex
        ' Fires with -1 when the list is cleared during a refill; nothing is read then.
        If Y < 0 Then Exit Sub
        TScur = DirectCast(List1.SelectedItem, clsItemMembers).Text
        txtID.Text = DirectCast(List1.SelectedItem, clsItemMembers).Value
        ' The description is taken from position 8 for 46 characters (54 minus 8). The kind label
        ' starts at or after 54 and is trimmed, then matched in L_ParamCh to set the combo index.
        txtHeader.Text = Trim(Mid(TScur, L_Posit(1), L_Posit(2) - L_Posit(1)))
        L_VariID = Val(txtID.Text)
        ny = Trim(Mid(TScur, L_Posit(2)))
        '
        Y = GetVectorIdx(0, ny, L_ParamCh)
        cboParam.SelectedIndex = Y
        '
        SetControls()
        '
    End Sub
    Sub DescForm()
        Dim i As Integer
        '
        i = BDT.Vari.ID
        BDT.Vari.ID = 0
        Me.Text = GetTaskCapt(True, True)
        BDT.Vari.ID = i
        lblTitle.Text = Msg(2079, -1)
        lblID.Text = Msg(781, -1)
        ' The header label shows the maximum character count set on txtHeader at load.
        lblHeader.Text = Msg(887, -1) & " - " & VratMaxZnaky(txtHeader.MaxLength)
        lblParam.Text = "Kind (data)"
        lblPar.Text = "Kind:"
        cmdOpen.Text = Msg(2005, -1)
        cmdNew.Text = Msg(262, -1)
        cmdUpdate.Text = Msg(624, -1)
        cmdDelete.Text = Msg(621, -1)
        cmdCompare.Text = Msg(2057, -1)
        cmdHelp.Text = Msg(643, -1)
        cmdClose.Text = Msg(183, -1)
        '
        SetTooltipText(txtHeader, "Enter some text", True)
        SetTooltipText(cboParam, "Select variant's type", True)
        '
    End Sub
    Sub SetControls()
        Dim x As Integer
        Dim z As String
        '
        x = Val(txtID.Text)
        z = Trim(txtHeader.Text)
        cmdOpen.Enabled = ((z <> "") And x > 0)
        cmdUpdate.Enabled = (List1.SelectedIndex > -1)
        cmdDelete.Enabled = cmdUpdate.Enabled
        cmdClear.Enabled = cmdUpdate.Enabled
        cmdCompare.Enabled = cmdUpdate.Enabled
        cmdNew.Enabled = (z <> "") AndAlso cboParam.Text <> ""
        '
    End Sub
    Sub FillVariantsList()
        Dim i, f, y As Integer
        Dim ny, a1(,) As String
        '
        ReDim a1(-1, -1)
        Call VariantsArray(a1)
        If List1.Items.Count > 0 Then
            List1.DataSource = Nothing
            List1.Items.Clear()
        End If
        If a1(0, 0) = "" Then Exit Sub
        '
        For i = 0 To UBound(a1, 1)
            ny = Space(100)
            For f = 0 To UBound(a1, 2)
                y = L_Posit(f)
                If f = 0 OrElse f = UBound(a1, 2) Then
                    y = y + 3 - Len(y.ToString)
                End If
                If f = UBound(a1, 2) Then
                    Mid(ny, y) = L_ParamCh(Val(a1(i, f)))
                Else
                    Mid(ny, y) = a1(i, f)
                End If
            Next f
            ' The composed line replaces the description in column 1 and becomes the item text;
            ' column 0 still holds the ID.
            a1(i, 1) = ny.TrimEnd()
        Next i
        AddArrayItems2(List1, a1, 1, 0)
        '
    End Sub
    Sub CompareVariant()
        ' Any error jumps to the exit label and only beeps; nothing is saved then.
        On Error GoTo Error_Handler_Exit
        '
        Dim Vari2D(,) As String
        Dim VID As Integer
        Dim mRow, i, j, k, f, v, l1, l2, nVari, nSheet As Integer
        Dim QID, CID As Integer
        Dim QTP, MTP, MVal, MErr, MTP2, MVal2, MErr2, VVal2 As String
        Dim VTP, lng_1, lng_2, lng_3 As String
        Dim VariS() As String           ' Variant types to be compared
        Dim HFirst() As String          ' Headers of the variant types
        Dim SheetNames() As String      ' Excel sheets names
        Dim SheetHeads() As String      ' Excel sheets headers
        Dim NDesc() As String           ' Columns headers of one type
        Dim Heads1D() As String         ' Columns formats of one type
        Dim ColHeads()() As String      ' Excel columns headers
        Dim ColFormats()() As String    ' Excel columns formats
        Dim Vars3D()(,) As String       ' Matrices of variant's values
        Dim Var2D(,) As String          ' Differences of one type
        Dim Vars2D(,) As String         ' Differences of all types
        Dim Vars1D() As String          ' Types of the differences
        Dim dt As DataTable
        Dim No, Noq As Integer
        Dim dr As DataRow
        Dim ds As DataSet
        Dim DifferFound As Boolean
        '
        VID = L_VariID
        ReDim Vari2D(-1, -1)
        ' Vari2D holds one row per stored value of the variant. Columns used: 1 type, 2 and 3 IDs,
        ' 5 to 7 the variant's type, value and error, and 10 an extra value.
        Call Variant2Array(VID, Vari2D)
        If Vari2D(0, 0) = "" Then Exit Sub
        '
        Call PrepareExcelPath("PRINT")
        ' The eight types are walked from last to first. A sheet index is created the first time a
        ' type has a matching row, so sheets follow that reverse order.
        VariS = {VarTP.s, VarTP.C, VarTP.T, VarTP.P, VarTP.X, VarTP.Eps, VarTP.V, VarTP.UDE}
        HFirst = {Msg(877, -1), Msg(242, -1) & " <" & Msg(877, -1) & ">", Msg(243, -1), Msg(866, -1), Msg(872, -1), Msg(868, -1), Msg(261, -1), Msg(1876, -1) & " (" & Msg(2227, -1) & ")"}
        nVari = UBound(VariS, 1)
        ReDim SheetNames(nVari + 1)
        ReDim SheetHeads(nVari + 1)
        ReDim ColHeads(nVari + 1)
        ReDim ColFormats(nVari + 1)
        ReDim Vars3D(nVari + 1)
        ReDim NDesc(8)
        ReDim Heads1D(8)
        ' Per-column cell formats reused for every type sheet; "@" marks text columns.
        Heads1D(1) = "@"
        Heads1D(2) = "@"
        Heads1D(3) = "@"
        Heads1D(4) = ""
        Heads1D(5) = ""
        Heads1D(6) = "@"
        Heads1D(7) = ""
        Heads1D(8) = ""
        For i = 0 To nVari
            HFirst(i) = Msg(2052, -1) & " #" & VID & ":  " & HFirst(i).ToUpper
        Next i
        ReDim Var2D(8, 0)
        ReDim Vars2D(-1, -1)
        ReDim Vars1D(0)
        nSheet = -1
        For i = nVari To 0 Step -1
            VTP = Trim(VariS(i) & "")
            ' Var2D gets one column per matching row, with its nine fields as the first index.
            ReDim Var2D(8, 0)
            k = -1
            For mRow = 0 To UBound(Vari2D, 1)
                QTP = Vari2D(mRow, 1)
                If IsVarStream(QTP) Then QTP = VarTP.s
                If VTP = QTP Then
                    k = k + 1
                    j = GetVectorIdx(0, VariS(i), SheetNames)
                    If j = -1 Then
                        nSheet = nSheet + 1
                    Else
                        nSheet = j
                    End If
                    j = nSheet
                    SheetNames(j) = VariS(i)
                    SheetHeads(j) = HFirst(i)
                    Call VariSheetVals(mRow, Vari2D, VTP, QTP, QID, CID, MTP, MVal, MErr, MTP2, MVal2, MErr2, VVal2)
                    Call VariSheetHeaders(VID, VTP, NDesc)
                    ColFormats(j) = Heads1D
                    ColHeads(j) = {NDesc(0), NDesc(1), NDesc(2), NDesc(3), NDesc(4), NDesc(5), NDesc(6), NDesc(7), NDesc(8)}
                    ReDim Preserve Var2D(UBound(Var2D, 1), k)
                    Call VariSheetDiffs(k, VTP, QTP, QID, CID, MTP, MVal, MErr, MTP2, MVal2, MErr2, VVal2, Var2D)
                    ' A column is kept only when the base type, value or error (fields 2 to 4)
                    ' differ from the variant's (fields 5 to 7). Otherwise k steps back and the
                    ' column is dropped.
                    DifferFound = False
                    For f = 2 To 4
                        If Var2D(f, k) <> Var2D(f + 3, k) Then
                            DifferFound = True
                            Exit For
                        End If
                    Next f
                    If Not DifferFound Then
                        k = k - 1
                        If k = -1 Then
                            ReDim Var2D(UBound(Var2D, 1), 0)
                        Else
                            ReDim Preserve Var2D(UBound(Var2D, 1), k)
                        End If
                    End If
                End If
            Next mRow
            ' Kept columns are appended to Vars2D, and Vars1D records the type of each. For
            ' example, 3 differences size Vars1D to 0..2; 2 more differences of the next type
            ' extend it to 0..4 and fill 3 and 4.
            If k > -1 Then
                Vars3D(j) = Var2D
                Call AppendColsToMatrix(Vars2D, Var2D, False)
                If Vars1D(0) = "" Then
                    ReDim Vars1D(k)
                Else
                    ReDim Preserve Vars1D(UBound(Vars1D, 1) + k + 1)
                End If
                l2 = UBound(Vars1D, 1)
                l1 = UBound(Vars1D, 1) - k
                For v = l2 To l1 Step -1
                    Vars1D(v) = VTP
                Next v
            End If
        Next i
        ' The summary sheet goes one slot after the last type sheet. With no type sheets, j is -1
        ' and the summary uses slot 0 of the arrays sized earlier.
        j = nSheet
        If j > -1 Then
            ReDim Preserve SheetNames(j + 1)
            ReDim Preserve SheetHeads(j + 1)
            ReDim Preserve ColHeads(j + 1)
            ReDim Preserve ColFormats(j + 1)
            ReDim Preserve Vars3D(j + 1)
        End If
        '
        SheetNames(j + 1) = Msg(2038, -1)
        SheetHeads(j + 1) = Msg(2052, -1) & " #" & VID
        ColHeads(j + 1) = {"", Msg(38, -1), Msg(781, -1), Msg(124, -1), Msg(121, -1) & " #" & VID, "<--->", Msg(781, -1), Msg(124, -1), Msg(121, -1) & " #" & VID}
        ColFormats(j + 1) = {"", "0", "@", "@", "@", "@", "@", "@", "@"}
        dt = New DataTable("dt")
        DefDataTableCols(dt)
        Noq = 0
        No = 0
        ' Summary rows pair entries by count. The n-th entry whose variant type is M, MC, MN or f
        ' fills C5 to C7 of row n. The n-th entry whose type is n, NN or No fills C1 to C3 of the
        ' same row. Entries of other types are left out.
        For mRow = UBound(Vars2D, 2) To 0 Step -1
            QTP = Vars1D(mRow)
            If IsVarStream(QTP) Then QTP = VarTP.s
            lng_2 = Vars2D(0, mRow)
            lng_3 = Vars2D(1, mRow)
            MTP2 = Vars2D(2, mRow)
            MTP = Vars2D(5, mRow)
            VVal2 = Vars2D(8, mRow)
            ' The ID is prefixed with its type padded to four characters, e.g. "C" becomes "C   "
            ' followed by the ID.
            lng_2 = Strings.Left(QTP & "    ", 4) & lng_2
            ' With an extra value present, the shown type joins field 5 and field 2 with "+".
            If Trim(VVal2 & "") <> "" Then MTP = MTP & "+" & MTP2
            Select Case Vars2D(5, mRow)
                Case ValTP.M, ValTP.MC, ValTP.MN, ValTP.f
                    Noq = Noq + 1
                    If Noq <= No Then
                        For i = 0 To dt.Rows.Count
                            dr = dt.Rows(i)
                            If CInt(dr("No")) = Noq Then
                                Call FillRowCells(dr, "C5", "C6", "C7", lng_2, lng_3, MTP)
                                Exit For
                            End If
                        Next i
                    Else
                        dr = dt.NewRow()
                        dr("No") = Noq
                        Call FillRowCells(dr, "C5", "C6", "C7", lng_2, lng_3, MTP)
                        dt.Rows.Add(dr)
                    End If
                Case ValTP.n, ValTP.NN, ValTP.No
                    No = No + 1
                    If No <= Noq Then
                        For i = 0 To dt.Rows.Count
                            dr = dt.Rows(i)
                            If CInt(dr("No")) = No Then
                                Call FillRowCells(dr, "C1", "C2", "C3", lng_2, lng_3, MTP)
                                Exit For
                            End If
                        Next i
                    Else
                        dr = dt.NewRow()
                        dr("No") = No
                        Call FillRowCells(dr, "C1", "C2", "C3", lng_2, lng_3, MTP)
                        dt.Rows.Add(dr)
                    End If
            End Select
        Next mRow
        ds = New DataSet()
        ds.Tables.Add(dt)
        LoadRst(ds, 0, Vars3D(j + 1))
        ' The UDE sheet, if present with data, has its error fields removed before saving.
        For i = 0 To nSheet + 1
            If Not IsNothing(Vars3D(i)) Then
                If SheetNames(i) = "UDE" Then
                    Call CompareVariantUDE(ColHeads(i), ColFormats(i), Vars3D(i))
                    Exit For
                End If
            End If
        Next i
        ' Sheets are saved when at least one slot holds data. Otherwise an info message about the
        ' variant is shown.
        For i = 0 To nSheet + 1
            If Not IsNothing(Vars3D(i)) Then
                Call SaveExcelSheets(Me, SheetHeads, SheetNames, ColHeads, ColFormats, Vars3D, 7)
                Exit Sub
            End If
        Next i
        lng_1 = Msg(2052, -1) & " #" & VID & ": " & Msg(2074, -1)
        ShowInfo(lng_1, GetTaskCapt(False, True))
        '
Error_Handler_Exit:
        If Err.Number <> 0 Then
            ErrBeep()
        End If
        Exit Sub
    End Sub
    Sub VariSheetHeaders(ByVal VID As Integer, _
                         ByVal VarTP As String, _
                         ByRef NDesc() As String)
        ' NDesc(0) is not set here, and CompareVariant copies entries 0 to 8 into the sheet
        ' headers.
        NDesc(1) = Msg(781, -1)
        NDesc(2) = Msg(124, -1)
        NDesc(3) = Msg(121, -1)
        NDesc(4) = Msg(1626, -1)
        NDesc(5) = Msg(998, -1)
        NDesc(6) = Msg(121, -1) & " #" & VID
        NDesc(7) = Msg(1626, -1) & " #" & VID
        NDesc(8) = Msg(998, -1) & " #" & VID
        '
        If VarTP = "C" Then
            NDesc(1) = Msg(781, -1) & "<" & LCase(Msg(132, -1)) & ">"
        ElseIf VarTP = "UDE" Then
            NDesc(3) = Msg(1697, -1)
            NDesc(4) = Msg(121, -1)
            NDesc(6) = Msg(1697, -1) & " #" & VID
            NDesc(7) = Msg(121, -1) & " #" & VID
        End If
        '
    End Sub
    Sub VariSheetDiffs(ByVal jj As Integer, _
                       ByVal VarTP As String, _
                       ByVal QTP As String, _
                       ByVal QID As Integer, _
                       ByVal CID As Integer, _
                       ByVal MTP As String, _
                       ByVal MVal As String, _
                       ByVal MErr As String, _
                       ByVal MTP2 As String, _
                       ByVal MVal2 As String, _
                       ByVal MErr2 As String, _
                       ByVal VVal2 As String, _
                       ByRef Diff2D(,) As String)
        '
        Dim udetp, udetp2 As Integer
        Dim StageNames(3) As String
        '
        Diff2D(0, jj) = GetVarID(QTP, QID, CID)
        Diff2D(1, jj) = GetVarDesc(QTP, QID, CID)
        Diff2D(2, jj) = MTP
        Diff2D(3, jj) = MVal
        Diff2D(4, jj) = MErr
        Diff2D(5, jj) = MTP2
        Diff2D(6, jj) = MVal2
        Diff2D(7, jj) = MErr2
        Diff2D(8, jj) = VVal2
        If VarTP = "C" Then
            Diff2D(0, jj) = Diff2D(0, jj) & "<" & GetVarID("S", QID, 0) & ">"
        ElseIf VarTP = "UDE" Then
            Diff2D(4, jj) = "-"
            Diff2D(7, jj) = "-"
            udetp = Val(Diff2D(3, jj))
            udetp2 = Val(Diff2D(6, jj))
            StageNames(0) = "Pre"
            StageNames(1) = "Model"
            StageNames(2) = ""
            StageNames(3) = "Post"
            Select Case udetp
                Case -1, 0
                    Diff2D(2, jj) = IIf(udetp <> -1, Msg(1686, -1), Msg(1687, -1)).ToString
                    Diff2D(3, jj) = StageNames(0)
                Case 1, 2
                    Diff2D(2, jj) = IIf(udetp <> 2, Msg(1686, -1), Msg(1687, -1)).ToString
                    Diff2D(3, jj) = StageNames(1)
                Case 3
                    Diff2D(3, jj) = StageNames(2)
            End Select
            Select Case udetp2
                Case -1, 0
                    Diff2D(5, jj) = IIf(udetp2 <> -1, Msg(1686, -1), Msg(1687, -1)).ToString
                    Diff2D(6, jj) = StageNames(0)
                Case 1, 2
                    Diff2D(5, jj) = IIf(udetp2 <> 2, Msg(1686, -1), Msg(1687, -1)).ToString
                    Diff2D(6, jj) = StageNames(1)
                Case 3
                    Diff2D(6, jj) = StageNames(2)
            End Select
        End If
        ' Empty error fields show "-" so the base and variant cells stay comparable.
        If String.IsNullOrEmpty(Diff2D(4, jj)) Then Diff2D(4, jj) = "-"
        If String.IsNullOrEmpty(Diff2D(7, jj)) Then Diff2D(7, jj) = "-"
        ' A non-blank extra value marks the description. The " + " prefix is added when the base
        ' and variant types differ.
        If Trim(Diff2D(8, jj)) <> "" Then
            Dim suff As String = UCase(PrunedText(Msg(1822, -1), ":"))
            If MTP <> MTP2 Then suff = " + " & suff
            Diff2D(1, jj) = Diff2D(1, jj) & ":  " & suff & " !"
        End If
    End Sub
    Sub VariSheetVals(ByVal j As Integer, _
                      ByVal Vari2D(,) As String, _
                      ByVal VarTP As String, _
                      ByRef QTP As String, _
                      ByRef QID As Integer, _
                      ByRef CID As Integer, _
                      ByRef MTP As String, _
                      ByRef MVal As String, _
                      ByRef MErr As String, _
                      ByRef MTP2 As String, _
                      ByRef MVal2 As String, _
                      ByRef MErr2 As String, _
                      ByRef VVal2 As String)
        '
        Dim QUnit, MTP0 As String
        Dim MVal0, MErr0 As Double
        '
        QID = Val(Vari2D(j, 2))
        CID = Val(Vari2D(j, 3))
        QUnit = GetVarUnitX(QTP, QID, BDT_Base)
        MVal0 = GetVarInpValueX(QTP, QID, CID, BDT_Base)
        MErr0 = GetVarErrorX(QTP, QID, CID, BDT_Base)
        MTP0 = Vari2D(j, 4)
        MTP2 = Vari2D(j, 5)
        MVal2 = Vari2D(j, 6)
        MErr2 = Vari2D(j, 7)
        VVal2 = Vari2D(j, 10)
        If Not String.IsNullOrEmpty(VVal2) Then VVal2 = VVal2.Trim()
        MVal = Trim(Str(MVal0))
        MErr = ""
        MTP = GetValTypeX(QTP, QID, CID, BDT_Base)
        ' An error is reported only for the M value type; other types leave MErr empty.
        If MTP = ValTP.M Then
            MErr = Trim(Str(MErr0))
        End If
        ' Outside UDE, the variant value shown is the extra value when present, else the base
        ' value, e.g. no extra value and base 3.5 gives 3.5.
        If VarTP <> "UDE" Then
            MVal2 = IIf(VVal2 = "", MVal, VVal2).ToString
        End If
    End Sub
    Sub DefDataTableCols(ByRef dt As DataTable)
        With dt
            ' C1 to C3 take one group of summary entries and C5 to C7 the other; C4 is not filled
            ' here.
            .Columns.Add("No", GetType(Integer))
            .Columns.Add("C1", GetType(String))
            .Columns.Add("C2", GetType(String))
            .Columns.Add("C3", GetType(String))
            .Columns.Add("C4", GetType(String))
            .Columns.Add("C5", GetType(String))
            .Columns.Add("C6", GetType(String))
            .Columns.Add("C7", GetType(String))
        End With
    End Sub
    ''' <summary>
    ''' The UDE sheet of the comparison: user equations carry no measurement error, so the two
    ''' error rows (4 and 7, "-" in VariSheetDiffs) are left out with their headers and formats.
    ''' </summary>
    Sub CompareVariantUDE(ByRef Heads() As String, ByRef Formats() As String, ByRef Vars(,) As String)
        Dim Keep As New List(Of Integer)
        For r As Integer = 0 To UBound(Vars, 1)
            If r <> 4 AndAlso r <> 7 Then Keep.Add(r)
        Next r
        ' NewVars keeps every column but only the kept fields, e.g. nine fields become seven.
        Dim NewVars(Keep.Count - 1, UBound(Vars, 2)) As String
        Dim NewHeads As New List(Of String), NewFormats As New List(Of String)
        For k As Integer = 0 To Keep.Count - 1
            For c As Integer = 0 To UBound(Vars, 2)
                NewVars(k, c) = Vars(Keep(k), c)
            Next c
            ' Headers and formats are filtered by the same kept indexes, only where those arrays
            ' reach that far.
            If Keep(k) <= UBound(Heads) Then NewHeads.Add(Heads(Keep(k)))
            If Keep(k) <= UBound(Formats) Then NewFormats.Add(Formats(Keep(k)))
        Next k
        Vars = NewVars
        Heads = NewHeads.ToArray()
        Formats = NewFormats.ToArray()
    End Sub
    Sub FillRowCells(ByRef dr As DataRow, _
                 CID As String, _
                 CDESC As String, _
                 CMTP As String, _
                 VarID As String, _
                 VarDesc As String, _
                 MTP As String)
        ' Writes ID, description and type into the three named columns, so the same routine fills
        ' either side of a summary row.
        With dr
            .Item(CID) = VarID
            .Item(CDESC) = VarDesc
            .Item(CMTP) = MTP
        End With
    End Sub
    '
    Protected Overrides Function ProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        ' Escape acts as Close and F1 as Help; the key then still goes on to the base handling.
        If keyData = (Keys.Escape) Then
            cmdClose.PerformClick()
        ElseIf keyData = (Keys.F1) Then
            cmdHelp.PerformClick()
        End If
        Return MyBase.ProcessDialogKey(keyData)
    End Function
    '
End Class
End Namespace
