Namespace Torlafen.Net
Public Class frmTrg
    Dim KeyDownTxt As String
    Dim KeyUpTxt As String

    Dim L_Activated As Boolean     'Is form activated?
    Dim L_vntTrg() As String       'Array of L10 targets
    Dim L_vntFmt() As String       'Array of data formats
    Dim L_vntBasis() As String     'Array of data basis
    Dim L_IdxS As Integer          'Row index of selected source
    Dim L_IdxT As Integer          'Row index of selected target

    Dim TRG_Old As TypeTRG 'Old contents of TRG object

    ''' <summary>
    ''' The lookup arrays and combo lists are built before sources and targets are read, because the
    ''' selection handlers index into them as soon as a row is selected.
    ''' </summary>
    Private Sub frmTrg_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                                                 Handles MyBase.Load
        ' Handles Form Load event.
        'Called by: Form (automatic event), cmdExcel_Click, cmdMinus_Click, cmdPlus_Click.
        'Calls:     ErrBeep, Msg, ReadSources, ReadTargets, SetHelpID, SetTooltipText.
        Dim intI As Integer

        ' Any error skips the rest of the setup and jumps to PROC_EXIT, which beeps and always
        ' restores the cursor.
        On Error GoTo PROC_EXIT
        Call CursorWait2Current()
        Font = GetFontObj(Font, CFG.Charset, CFG.FName)

        ' Resize fires while the form is being built. While this flag is False, frmTrg_Resize
        ' returns at once, so the layout code never runs on half-set controls.
        L_Activated = False         'True, when form is displayed
        IgnoreClick = False         'True, when in nested loops
        ' Indexed by the type code held in src.src and TRG.TRG. Codes must stay within 0 to 14,
        ' and code 0 shows as an empty type.
        ReDim L_vntTrg(14)        'List of L10 targets
        L_vntTrg(0) = ""
        L_vntTrg(1) = Msg(1309)
        L_vntTrg(2) = Msg(1310)
        L_vntTrg(3) = Msg(1311)
        L_vntTrg(4) = Msg(1374)
        L_vntTrg(5) = Msg(1312)
        L_vntTrg(6) = Msg(1313)
        L_vntTrg(7) = Msg(1375)
        L_vntTrg(8) = Msg(1376)
        L_vntTrg(9) = Msg(2085)
        L_vntTrg(10) = Msg(2243)
        L_vntTrg(11) = Msg(2255)
        L_vntTrg(12) = Msg(2256)
        L_vntTrg(13) = Msg(2310)
        L_vntTrg(14) = Msg(2313)

        ' Indexed by FMT, so only codes 0 and 1 are valid.
        ReDim L_vntFmt(1)         'List of file formats
        L_vntFmt(0) = Msg(700)
        L_vntFmt(1) = Msg(701)

        ' Indexed by BASIS 0 to 4. The text for code 2 is taken from here only for types 3 and 6;
        ' other types show Msg(1296).
        ReDim L_vntBasis(4)       'List bases of data aggregation
        L_vntBasis(0) = Msg(1294)
        L_vntBasis(1) = Msg(1295)
        L_vntBasis(2) = Msg(1297)
        L_vntBasis(3) = Msg(1298)
        L_vntBasis(4) = Msg(1299)

        lstSources.Items.Clear()
        lstTargets.Items.Clear()
        cboDelim1.Items.Clear()
        cboDelim2.Items.Clear()

        ' Define tag delimiters
        Dim V() As String = {":", "::", ".", "..", "+", "-", "_", "/", "//", "\", "\\", "&", "@", " "}
        ' Both combos get the same list in the same order, so ViewBoxes can find a stored
        ' delimiter with GetObjectIdx. The list ends with a single space, the value AcceptBoxes
        ' stores when the delimiter is empty.
        For intI = 0 To UBound(V)
            cboDelim1.Items.Add(V(intI))
            cboDelim2.Items.Add(V(intI))
        Next intI

        ' Initialize data details
        lblType2.Text = ""
        lblFormat2.Text = ""
        lblBasis2.Text = ""
        lblTable2.Text = ""
        lblColumn2.Text = ""
        lblType4.Text = ""
        lblFormat4.Text = ""
        lblBasis4.Text = ""
        txtTable4.Text = ""
        lblColumn4.Text = ""
        ' cmdExcel_Click skips boxes that are not visible, so the symbol in txtCode112 never
        ' reaches the export.
        lblQty12.Visible = False
        txtCode112.Visible = False

        ' Display list of sources from BDSOURCES.ACCDB
        Call ReadSources("", "")
        With src
            For intI = 1 To .n
                lstSources.Items.Add(.ID(intI))
            Next intI
            L_IdxS = 0
            ' Selection indexes are 1-based and 0 means no row. The SelectedIndex set from it
            ' below then becomes -1.
            If .n > 0 Then L_IdxS = 1
        End With

        ' Display list of targets from BDSOURCES.ACCDB
        Call ReadTargets("")
        With TRG
            For intI = 1 To .n
                lstTargets.Items.Add(.ID(intI))
            Next intI
            L_IdxT = 0
            If .n > 0 Then L_IdxT = 1
        End With

        ' With no targets L_IdxT is 0, so row 0 of each TRG array is read. Those arrays must
        ' therefore start at index 0.
        Call ViewBoxes(L_IdxT)

        ' The snapshot is taken after ReadTargets fills TRG. FormClosed puts it back when the
        ' dialog is not confirmed, and cmdMinus_Click uses it to tell stored targets from ones
        ' added in this session.
        TRG_Old = CloneObj(TRG)

        lstSources.SelectedIndex = L_IdxS - 1 'GotFocus event occur only if these lines
        lstTargets.SelectedIndex = L_IdxT - 1 'are placed OUTSIDE WITH-construction!

        Call DescForm()
        L_Activated = True          'True, when form is displayed
        ' Resize events during load were ignored, so the layout is applied once here after the
        ' flag is set.
        Call frmTrg_Resize(Nothing, Nothing)
        Me.CenterToParent()
PROC_EXIT:
        If Err.Number <> 0 Then ErrBeep()
        Call CursorDefault2Current()
    End Sub

    Private Sub frmTrg_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Handles form resize event.
        'Called by: frmTrg_Load, automatic event.
        Dim MinWidth As Integer     'Minimum width of form
        Dim MinHeight As Integer    'Minimum height of form

        If L_Activated = False Then Exit Sub
        If Me.WindowState = FormWindowState.Minimized Then Exit Sub

        ' The form is kept at no less than 630 by 485; smaller sizes are pushed back up.
        MinWidth = 10 + 620
        MinHeight = 485
        If Me.Width < MinWidth Then Me.Width = MinWidth
        If Me.Height < MinHeight Then Me.Height = MinHeight

        '1. Width & position of list of sources & targets
        fraSources.Width = 0.27 * (Width - ToolStrip1.Width)
        ' The 54-pixel gap between the two lists holds ToolStrip2 with the plus and minus buttons.
        fraTargets.Left = fraSources.Left + fraSources.Width + 54
        fraTargets.Width = fraSources.Width

        '2. Width & position of list of variables & values
        fraVariables.Left = fraTargets.Left + fraTargets.Width + 19
        fraVariables.Width = ToolStrip1.Left - fraVariables.Left - 12
        fraValues.Left = fraVariables.Left
        fraValues.Width = fraVariables.Width
        lblCSV.Left = fraVariables.Left
        lblCSV.Width = fraVariables.Width - cmdCSV.Width

        '3. Height & position of 1:1 links list groupboxes
        fraVariables.Height = lstTargets.Top + lstTargets.Height
        fraValues.Top = fraVariables.Top + fraVariables.Height + 5
        fraValues.Height = fraTargets.Top + fraTargets.Height - fraValues.Top
        ' Centres ToolStrip2 in the gap. With the sources box ending at 235, a 54 gap and a
        ' 37-wide strip, Left = 27 - 18 + 235 = 244, because CInt(18.5) rounds to the even 18.
        ToolStrip2.Left = CInt((fraTargets.Left - (fraSources.Left + fraSources.Width)) / 2) _
                                      - CInt(ToolStrip2.Width / 2) + (fraSources.Left + fraSources.Width)
        ToolStrip3.Left = ToolStrip1.Left - 12 - cmdCSV.Width
        ToolStrip3.Top = lblCSV.Top + 1

        '4. Width variables
        lblCode1.Left = 2 / 3 * fraVariables.Width
        txtCode10.Left = lblCode1.Left - 2
        txtCode10.Width = fraVariables.Width - txtCode10.Left - 6
        txtCode11.Left = txtCode10.Left
        txtCode12.Left = txtCode10.Left
        txtCode13.Left = txtCode10.Left
        txtCode14.Left = txtCode10.Left
        txtCode15.Left = txtCode10.Left
        txtCode16.Left = txtCode10.Left
        txtCode17.Left = txtCode10.Left
        txtCode18.Left = txtCode10.Left
        txtCode19.Left = txtCode10.Left
        txtCode110.Left = txtCode10.Left
        txtCode111.Left = txtCode10.Left
        txtCode112.Left = txtCode10.Left
        txtCode11.Width = txtCode10.Width
        txtCode12.Width = txtCode10.Width
        txtCode13.Width = txtCode10.Width
        txtCode14.Width = txtCode10.Width
        txtCode15.Width = txtCode10.Width
        txtCode16.Width = txtCode10.Width
        txtCode17.Width = txtCode10.Width
        txtCode18.Width = txtCode10.Width
        txtCode19.Width = txtCode10.Width
        txtCode110.Width = txtCode10.Width
        txtCode111.Width = txtCode10.Width
        txtCode112.Width = txtCode10.Width

        optPrefix1.Width = txtCode10.Left - optPrefix1.Left
        optSuffix1.Width = optPrefix1.Width

        lblDelim1.Left = lblCode1.Left
        cboDelim1.Left = txtCode10.Left
        cboDelim1.Width = txtCode10.Width

        '5. Width values
        lblCode2.Left = lblCode1.Left
        txtCode20.Left = txtCode10.Left
        txtCode21.Left = txtCode10.Left
        txtCode22.Left = txtCode10.Left
        txtCode20.Width = txtCode10.Width
        txtCode21.Width = txtCode10.Width
        txtCode22.Width = txtCode10.Width

        optPrefix2.Width = optPrefix1.Width
        optSuffix2.Width = optPrefix1.Width

        lblDelim2.Left = lblCode1.Left
        cboDelim2.Left = txtCode10.Left
        cboDelim2.Width = txtCode10.Width
    End Sub

    Private Sub frmTrg_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If DialogResult = Windows.Forms.DialogResult.OK Then Exit Sub
        If IsTrgChanged(TRG_Old) Then
            Dim strMsg As String = Msg(894) & vbCrLf & Msg(938)
            Dim iRET = MsgBox(strMsg, MsgBoxStyle.YesNo Or _
                                        MsgBoxStyle.Question, Text)
            ' Answering No keeps the form open, so the edits stay in TRG.
            If iRET = vbNo Then
                DialogResult = Windows.Forms.DialogResult.None
                e.Cancel = True
            End If
        End If
    End Sub

    Private Sub frmTrg_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' After OK, UpdateTargets has already written TRG, so the snapshot is not put back.
        If DialogResult = Windows.Forms.DialogResult.OK Then Exit Sub
        ' Every other way of closing discards all edits by copying the snapshot back into the
        ' shared TRG.
        TRG = CloneObj(TRG_Old)
        Call CloseSources()
        Call CloseTargets()
    End Sub

    Private Sub cmdPlus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                              Handles cmdPlus.Click
        ' Handles "Plus" button click event.
        ' Adds selected source to the list of targets.
        'Called by: Form (automatic event).
        'Calls:     AddDataTarget, ErrBeep, GetVectorIdx, Msg.
        Dim j As Integer
        Dim i As Integer
        Dim strTmp As String        'Source identifier

        If L_IdxS < 1 Then
            Call ErrBeep()
            Exit Sub

        Else
            strTmp = lstSources.Items(L_IdxS - 1).ToString
            ' Targets share the ID of their source, so a source already present in TRG.ID is
            ' refused with a beep.
            i = GetVectorIdx(1, strTmp, TRG.ID)
            If i > 0 Then
                Call ErrBeep()     'Add to the list only if target isn't already added
            Else
                Call AddDataTarget(L_IdxS)
                ' AddDataTarget appends, so the new target is the last row.
                L_IdxT = TRG.n
                ' A source of type 4 gets the default table name TargetSheet for its new target.
                If src.src(L_IdxS) = 4 Then TRG.VTAB(L_IdxT) = "TargetSheet"
                lstTargets.Items.Clear()
                For j = 1 To TRG.n
                    lstTargets.Items.Add(TRG.ID(j))
                Next
                lstTargets.SelectedIndex = TRG.n - 1 'this line fires GotFocus event
            End If
        End If
    End Sub

    Private Sub cmdMinus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                               Handles cmdMinus.Click
        ' Handles "Minus" button click event.
        ' Removes selected target from the list of targets.
        'Called by: Form (automatic event).
        'Calls:     DelDataTarget, ErrBeep, GetVectorIdx, Msg.
        Dim i As Integer
        Dim strTmp As String        'Variable name
        Dim strTitle As String

        If L_IdxT < 1 Then
            Call ErrBeep()
        Else
            strTmp = lstTargets.Items(L_IdxT - 1).ToString
            ' Only targets present when the dialog opened ask for confirmation. A target added
            ' with cmdPlus in this session is removed without a prompt.
            i = GetVectorIdx(1, strTmp, TRG_Old.ID)
            If i > 0 Then
                strTitle = Msg(979) & " '" & strTmp & "' " & Msg(1081) & vbCrLf & Msg(1016)
                If MsgBox(strTitle, vbOKCancel + vbQuestion, Nothing) _
                                    <> vbOK Then Exit Sub
            End If
            Call DelDataTarget(L_IdxT)
            lstTargets.Items.RemoveAt(L_IdxT - 1)
            ' When the last row is removed the selection moves up one. Removing the only row
            ' leaves L_IdxT at 0 and SelectedIndex at -1.
            If L_IdxT > lstTargets.Items.Count Then L_IdxT = L_IdxT - 1
            lstTargets.SelectedIndex = L_IdxT - 1
            ' With no target left the boxes are refilled from row 0 of the TRG arrays.
            If L_IdxT = 0 Then Call ViewBoxes(0)

        End If
    End Sub

    Private Sub cmdCSV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                             Handles cmdCSV.Click
        Dim strTitle As String
        Dim strFilter As String
        Dim xWRK As TypeWRK

        ' WRK is shared and IsFolderSelected writes the chosen folder into its fields. A copy is
        ' restored at the end, so only lblCSV and the target keep the new path.
        xWRK = New TypeWRK()
        xWRK = CloneObj(WRK)

        WRK.Path = SlashAddition(lblCSV.Text)
        strTitle = Msg(719)          'Directory of ASCII files
        strFilter = Msg(1549)        'CSV file (*.csv)
        If IsFolderSelected(strTitle, strFilter, WRK.JustName, WRK.Path, WRK.Ext) _
           Then
            lblCSV.Text = WRK.Path
            ' The folder is stored at once for the selected target; cancelling the folder dialog
            ' changes nothing.
            TRG.CSV(L_IdxT) = lblCSV.Text
        End If
        WRK = CloneObj(xWRK)
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                            Handles cmdOK.Click
        ' Handles "OK" button click event.
        ' Calls subroutine UpdateTargets for updating workfile table TARGETS.
        'Called by: Form (automatic event).
        'Calls:     UpdateTargets.
        Call UpdateTargets()                 'Update target description of BDSOURCES & BGSYSTEM
        DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                              Handles cmdHelp.Click
        ' Handles "Help" button click event.
        ' Enables a context-sensitive help for the form.
        'Called by: Form (automatic event).
        'Calls:     ShowHelpByID.
        Call ShowHelpByID(Me, Me.Tag.ToString())
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                                Handles cmdCancel.Click
        ' Handles "Cancel" button click event.
        ' Closes the form without saving the targets.
        'Called by: Form (automatic event).
        DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub cmdExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                               Handles cmdExcel.Click
        ' Handles "Excel" button click event.
        ' Exports the tag names of the selected target to an Excel sheet.
        'Called by: Form (automatic event).
        'Calls:     PrepareExcelPath, SaveExcelSheets.
        Dim strTitle As String                      'Text of title bar / flag
        Dim strSheet As String                      'Text of sheet header
        Dim strVariable As String                   'Variable name

        Dim i As Integer
        Dim j As Integer                       'Loop counters
        Dim k As Integer
        Dim r As Integer

        ' Column 0 holds the variable label and columns 1 to 3 the three value kinds. This
        ' constant must stay one more than the number of boxes in V.
        Const cntFormats As Integer = 4

        Dim F() As TextBox                          'TextBoxes with variable flags
        Dim V() As TextBox                          'TextBoxes with value flags
        Dim lblQty() As Label
        Dim arrExcel(,) As String                   'Output array

        Dim Itm() As String                         'Columns headers array
        Dim Lay() As String                         'Format array

        '1. Initialization
        F = {txtCode10, txtCode11, txtCode12, txtCode13, txtCode14, txtCode15, txtCode16, txtCode17, txtCode18, txtCode19,
             txtCode110, txtCode111, txtCode112}
        V = {txtCode20, txtCode21, txtCode22}
        lblQty = {lblQty0, lblQty1, lblQty2, lblQty3, lblQty4, lblQty5, lblQty6, lblQty7, lblQty8, lblQty9, lblQty10,
                                                                                   lblQty11, lblQty12}

        ' One row per variable box (13) and cntFormats columns. Rows are filled in order only for
        ' non-empty visible symbols, so unused rows at the end stay empty.
        ReDim arrExcel(F.GetUpperBound(0), cntFormats - 1)
        j = L_IdxT
        r = -1

        For i = 0 To UBound(arrExcel, 1)
            Select Case i
                Case 0
                    strVariable = Msg(187, 0)
                Case 1
                    strVariable = Msg(126, 0) & "<" & Msg(132, 0) & ">"
                Case 2
                    strVariable = Msg(221, 0)
                Case 3
                    strVariable = Msg(1805, 0)
                Case 4
                    strVariable = Msg(134, 0)
                Case 5
                    strVariable = Msg(135, 0)
                Case 6
                    strVariable = Msg(136, 0)
                Case 7
                    strVariable = Msg(191, 0)
                Case 8
                    strVariable = Msg(247, 0)
                Case 9
                    strVariable = Msg(1583, 0)
                Case 10
                    strVariable = Msg(193, 0)
                Case 11
                    strVariable = Msg(2019, 0)
                    strVariable = Msg(105, 0) & "<" & Msg(50, 0) & ">"
                Case 12
                    strVariable = Msg(1779, 0)
            End Select
            strVariable = "TagFor" & PrunedText(strVariable, " ")
            strTitle = F(i).Text
            If strTitle <> "" And F(i).Visible = True Then
                r = r + 1             'QUANTITIES
                arrExcel(r, 0) = lblQty(i).Text
                ' Names are built in two stages from the boxes as they are now on screen, not from
                ' TRG. Example: variable symbol F, delimiter "." and prefix give F.TagForQ; value
                ' symbol M, delimiter "_" and suffix then give F.TagForQ_M, and SQL.EPrefix is put
                ' in front. If neither option is checked the symbol is left out.
                If optPrefix1.Checked = True Then
                    strVariable = strTitle & cboDelim1.Text & strVariable
                ElseIf optSuffix1.Checked Then
                    strVariable = strVariable & cboDelim1.Text & strTitle
                End If
                ' Kept so each value kind is joined to the variable name, not to the previous
                ' value's name.
                strSheet = strVariable

                '2. VALUES
                For k = 0 To V.GetUpperBound(0)
                    strTitle = V(k).Text
                    If strTitle <> "" Then
                        If optPrefix2.Checked = True Then
                            strVariable = strTitle & cboDelim2.Text & strSheet
                        ElseIf optSuffix2.Checked Then
                            strVariable = strSheet & cboDelim2.Text & strTitle
                        End If
                        ' Value kind k goes to column k + 1; an empty value symbol leaves that
                        ' cell empty.
                        arrExcel(r, k + 1) = SQL.EPrefix & strVariable
                    End If
                Next k
            End If
        Next i

        G_Exc.PathXLS = PathTo.UserPrint
        ' With no print folder configured the export falls back to the user folder.
        If G_Exc.PathXLS = vbNullString Then G_Exc.PathXLS = PathTo.User

        ' TRG.ID(j) names the selected target; with none selected, row 0 is used.
        strTitle = Msg(1509) & " """ & TRG.ID(j) & """:  " & fraVariables.Text
        strSheet = UCase(Msg(2103))
        ' Itm and Lay run from 0 to cntFormats; entries 1 to 4 label and format the four columns.
        ReDim Itm(cntFormats)
        ReDim Lay(cntFormats)
        Itm(1) = Msg(184)
        Itm(2) = Msg(1589)
        Itm(3) = Msg(1590)
        Itm(4) = Msg(1591)

        ' "@" is the Excel text format, so tag names are kept as typed and not read as numbers or
        ' dates.
        For k = 1 To cntFormats
            Lay(k) = "@"
        Next k

        G_Exc.Arr = GetTranspArray(arrExcel)
        Call PrepareExcelPath("PRINT")
        Call SaveExcelSheets(Me, {strTitle}, {strSheet}, {Itm}, {Lay}, {G_Exc.Arr}, 7)
    End Sub

    Private Sub lstSources_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                                                Handles lstSources.SelectedIndexChanged
        ' Shows adjacent target to a selected source.
        'Called by: Form (automatic event), cmdPlus_Click, lstTargets_SelectedIndexChanged.
        'Calls:     GetVectorIdx, SetControls.
        Dim i As Integer

        ' IgnoreClick is shared by the list, option and delimiter handlers. It is set while code
        ' changes a selection so those handlers do not react.
        If IgnoreClick = True Then Exit Sub
        ' A SelectedIndex of -1 gives 0, which reads row 0 of the src arrays.
        L_IdxS = lstSources.SelectedIndex + 1

        lblType2.Text = L_vntTrg(src.src(L_IdxS))
        lblFormat2.Text = L_vntFmt(src.FMT(L_IdxS))
        If src.FMT(L_IdxS) > 0 Then
            ' Basis code 2 shows Msg(1296) except for types 3 and 6; type 6 shows "15 / 30 min"
            ' instead.
            If src.BASIS(L_IdxS) = 2 AndAlso src.src(L_IdxS) <> 3 AndAlso src.src(L_IdxS) <> 6 Then
                lblBasis2.Text = Msg(1296)
            Else
                lblBasis2.Text = L_vntBasis(src.BASIS(L_IdxS))
                If src.src(L_IdxS) = 6 AndAlso src.BASIS(L_IdxS) = 2 Then lblBasis2.Text = "15 / 30 min"
            End If
        Else
            lblBasis2.Text = ""
        End If
        ' Format 1 with type 4 replaces the format text with Msg(994) and hides the basis; the
        ' target side applies the same rule.
        If src.FMT(L_IdxS) = 1 And src.src(L_IdxS) = 4 Then
            lblFormat2.Text = Msg(994)
            lblBasis2.Text = ""
        End If
        lblTable2.Text = src.VTAB(L_IdxS)
        lblColumn2.Text = src.VCOL(L_IdxS)

        i = GetVectorIdx(1, src.ID(L_IdxS), TRG.ID)
        ' Clearing the target side under IgnoreClick blanks the target details without running
        ' lstTargets_SelectedIndexChanged, so a source with no target shows empty target fields.
        IgnoreClick = True
        lstTargets.SelectedIndex = -1
        lblType4.Text = ""
        lblFormat4.Text = ""
        lblBasis4.Text = ""
        txtTable4.Text = ""
        lblColumn4.Text = ""
        IgnoreClick = False

        ' Selecting the matching target happens with IgnoreClick set, so the target handler does
        ' not fire by itself. It is then called once directly. Because L_IdxS already equals the
        ' match, that handler's own sync check does not call back here, which ends the round trip.
        If i > 0 Then
            L_IdxT = i
            IgnoreClick = True
            lstTargets.SelectedIndex = L_IdxT - 1
            IgnoreClick = False
            Call lstTargets_SelectedIndexChanged(Nothing, Nothing)
        End If

        Call SetControls()
    End Sub

    Private Sub lstTargets_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                                                Handles lstTargets.SelectedIndexChanged
        ' Shows adjacent source to a selected target.
        'Called by: Form (automatic event), cmdMinus_Click, lstSources_SelectedIndexChanged.
        'Calls:     GetVectorIdx, SetControls, ViewBoxes.
        Dim i As Integer

        If IgnoreClick = True Then Exit Sub
        L_IdxT = lstTargets.SelectedIndex + 1
        lblType4.Text = L_vntTrg(TRG.TRG(L_IdxT))
        lblFormat4.Text = L_vntFmt(TRG.FMT(L_IdxT))
        If TRG.FMT(L_IdxT) > 0 Then
            If TRG.BASIS(L_IdxT) = 2 And TRG.TRG(L_IdxT) <> 3 And TRG.TRG(L_IdxT) <> 6 Then
                lblBasis4.Text = Msg(1296)
            Else
                lblBasis4.Text = L_vntBasis(TRG.BASIS(L_IdxT))
            End If
        Else
            lblBasis4.Text = ""
        End If
        If TRG.FMT(L_IdxT) = 1 And TRG.TRG(L_IdxT) = 4 Then
            lblFormat4.Text = Msg(994)
            lblBasis4.Text = ""
        End If
        txtTable4.Text = TRG.VTAB(L_IdxT)
        lblColumn4.Text = TRG.VCOL(L_IdxT)

        i = GetVectorIdx(1, TRG.ID(L_IdxT), src.ID)
        ' The i <> L_IdxS test stops the two list handlers from calling each other again once both
        ' sides point at the same ID.
        If i > 0 And i <> L_IdxS Then
            L_IdxS = i
            IgnoreClick = True
            lstSources.SelectedIndex = L_IdxS - 1
            IgnoreClick = False
            Call lstSources_SelectedIndexChanged(Nothing, Nothing)
        End If

        Call ViewBoxes(L_IdxT)
        Call SetControls()
    End Sub

    Private Sub cboDelim1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                                               Handles cboDelim1.SelectedIndexChanged
        ' Shows the delimeter #1.
        'Called by: Form (automatic event).
        'Calls:     SetToolTips.
        If IgnoreClick = True Then Exit Sub
        ' Each delimiter or prefix/suffix change is written to TRG for the selected target at
        ' once, and the tooltips are rebuilt to preview the resulting names.
        TRG.Delim(L_IdxT) = cboDelim1.Text
        Call SetToolTips()
    End Sub

    Private Sub cboDelim2_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                                               Handles cboDelim2.SelectedIndexChanged
        ' Shows the delimeter #2.
        'Called by: Form (automatic event).
        'Calls:     SetToolTips.
        If IgnoreClick Then Exit Sub
        TRG.DELIM2(L_IdxT) = cboDelim2.Text
        Call SetToolTips()
    End Sub

    Private Sub optPrefix1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                                          Handles optPrefix1.CheckedChanged
        ' Shows whether the variables as prefix is selected.
        'Called by: Form (automatic event).
        'Calls:     SetToolTips.
        If IgnoreClick = True Then Exit Sub
        ' PREF 0 stands for prefix and 1 for suffix; SetToolTips and ViewBoxes read it the same
        ' way.
        TRG.PREF(L_IdxT) = 0
        Call SetToolTips()
    End Sub

    Private Sub optPrefix2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                                          Handles optPrefix2.CheckedChanged
        ' Shows whether the values as prefix is selected.
        'Called by: Form (automatic event).
        'Calls:     SetToolTips.
        If IgnoreClick = True Then Exit Sub
        ' PREF2 uses the same rule, 0 for prefix and 1 for suffix, for the value symbols.
        TRG.PREF2(L_IdxT) = 0
        Call SetToolTips()
    End Sub

    Private Sub optSuffix1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                                          Handles optSuffix1.CheckedChanged
        ' Shows whether the variables as suffix is selected.
        'Called by: Form (automatic event).
        'Calls:     SetToolTips.
        If IgnoreClick = True Then Exit Sub
        TRG.PREF(L_IdxT) = 1
        Call SetToolTips()
    End Sub

    Private Sub optSuffix2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                                          Handles optSuffix2.CheckedChanged
        ' Shows whether the values as suffix is selected.
        'Called by: Form (automatic event).
        'Calls:     SetToolTips.
        If IgnoreClick Then Exit Sub
        TRG.PREF2(L_IdxT) = 1
        Call SetToolTips()
    End Sub

    ''' <summary>
    ''' Me.Tag, set here, is the help ID that cmdHelp_Click passes on.
    ''' </summary>
    Sub DescForm()
        ' Describes selected form controls.
        'Called by: frmTrg_Load.
        'Calls:     Msg, SetHelpID, SetTooltipText.
        '1. TITLEs
        Text = "RECON: " + Msg(1557) + " (DSOURCES.ACCDB)"
        Me.Tag = MsgText(3, 1570)
        lblTitle.Text = Msg(1558)
        fraSources.Text = Msg(1559)
        lblType1.Text = Msg(1561)
        lblFormat1.Text = Msg(1562)
        lblBasis1.Text = Msg(1511)
        lblTable1.Text = Msg(1564)
        lblColumn1.Text = Msg(1565)
        Call SetTooltipText(lstSources, Msg(1566), True)
        cmdPlus.ToolTipText = Msg(1567)
        cmdMinus.ToolTipText = Msg(1568)
        fraTargets.Text = Msg(1569)
        lblType3.Text = Msg(1561)
        lblFormat3.Text = Msg(1562)
        lblBasis3.Text = Msg(1511)
        lblTable3.Text = Msg(1564)
        lblColumn3.Text = Msg(1565)
        Call SetTooltipText(lstTargets, Msg(1571), True)

        '2. Variables
        fraVariables.Text = Msg(1572)
        lblCode1.Text = Msg(1573)
        lblDelim1.Text = Msg(1574)
        lblQty0.Text = Msg(187)
        lblQty1.Text = Msg(188)
        lblQty2.Text = Msg(221)
        lblQty3.Text = Msg(1805)

        lblQty4.Text = Msg(134)
        lblQty5.Text = Msg(135)
        lblQty6.Text = Msg(136)
        lblQty7.Text = Msg(191)

        lblQty8.Text = Msg(247)
        lblQty9.Text = Msg(1583)
        lblQty10.Text = Msg(193)
        lblQty11.Text = Msg(2019)
        lblQty12.Text = Msg(1779)
        optPrefix1.Text = Msg(1586)
        optSuffix1.Text = Msg(1587)

        '3. Values
        fraValues.Text = Msg(1588)
        lblCode2.Text = Msg(1573)
        lblDelim2.Text = Msg(1574)
        lblVal0.Text = Msg(1589)
        lblVal1.Text = Msg(1590)
        lblVal2.Text = Msg(1591)
        optPrefix2.Text = Msg(1592)
        optSuffix2.Text = Msg(1593)

        Call SetTooltipText(lblCSV, Msg(1553), True) 'Directory of ASCI:  Path

        cmdOK.Text = Msg(616)        'OK
        cmdCancel.Text = Msg(619)    'Cancel
        cmdExcel.Text = Msg(1301)    'Excel...
        cmdHelp.Text = Msg(643)      'Help
        cmdOK.ToolTipText = Msg(22)  'AUT
        cmdCancel.ToolTipText = Msg(23)  'AUT
        cmdExcel.ToolTipText = Msg(1464) 'AUT
        cmdHelp.ToolTipText = Msg(962) ' AUT
        cmdCSV.ToolTipText = Msg(1560) ' AUT
        Call MessBar(Me, "", MessBarType.Regular)
        Call SetHelpID(Me, 85)
    End Sub

    ''' <summary>
    ''' It reads lstTargets.SelectedIndex, not L_IdxT, so it reflects the list as displayed.
    ''' </summary>
    Public Sub SetControls()
        ' Grays out boxes where it is impossible to change values.
        Dim i As Integer
        i = lstTargets.SelectedIndex + 1  'Row index of selected target

        '1. Graying LEGAL & FILE boxes
        If i > 0 Then
            ' Only admins may edit the table name, and only for types 1 to 6. The CSV folder
            ' controls appear only for type 7.
            Select Case TRG.TRG(i)
                Case 1 To 6
                    txtTable4.Enabled = RGT.Admin
                Case Else
                    txtTable4.Enabled = False
            End Select
            Select Case TRG.TRG(i)
                Case 7
                    lblCSV.Visible = True
                    cmdCSV.Visible = True
                Case Else
                    lblCSV.Visible = False
                    cmdCSV.Visible = False
            End Select
        Else
            txtTable4.Enabled = False
            lblCSV.Visible = False
            cmdCSV.Visible = False
        End If

        If txtTable4.Enabled = True Then
            txtTable4.BackColor = lstTargets.BackColor
        Else
            txtTable4.BackColor = fraTargets.BackColor
        End If

        '5. Graying CONTROLS
        cmdOK.Enabled = RGT.Admin
        cmdPlus.Enabled = RGT.Admin
        cmdMinus.Enabled = RGT.Admin
        cmdCSV.Enabled = RGT.Admin
        fraVariables.Enabled = RGT.Admin
        fraValues.Enabled = RGT.Admin
        Call SetToolTips()
    End Sub

    Public Sub SetToolTips(Optional ByVal strVariable As String = "")
        ' Sets up tooltips for variables & values fields.
        'Called by: Form_Activate, lstSources_SelectedIndexChanged, lstTargets_SelectedIndexChanged,
        'optPrefix1_Click, optPrefix2_Click, optSuffix1_Click, optSuffix2_Click, cboDelim1_LostFocus,
        'cboDelim2_LostFocus, SetControls, SetToolTips.
        'Calls:     UCase.
        Dim i As Integer
        Dim a, b As String
        ' An empty argument is replaced by the upper-cased Msg(184) as the placeholder name.
        If Trim(strVariable) = vbNullString Then strVariable = UCase(Msg(184))
        a = cboDelim1.Text
        b = cboDelim2.Text

        '1. Variables format
        Dim F() As TextBox
        F = {txtCode10, txtCode11, txtCode12, txtCode13, txtCode14, txtCode15, txtCode16, txtCode17, txtCode18, txtCode19,
             txtCode110, txtCode111, txtCode112}
        '2. Values format
        Dim v() As TextBox
        v = {txtCode20, txtCode21, txtCode22}

        For i = 0 To F.GetUpperBound(0)
            ' Example: symbol F, delimiter "." and PREF 0 give the tooltip F.<placeholder>, and
            ' PREF 1 gives <placeholder>.F. With no target or an empty box only the placeholder is
            ' shown.
            If L_IdxT = 0 Or Trim(F(i).Text) = vbNullString Then
                Call SetTooltipText(F(i), strVariable, True)
            ElseIf TRG.PREF(L_IdxT) = 0 Then
                Call SetTooltipText(F(i), Trim(F(i).Text) & a & strVariable, True)
            Else
                Call SetTooltipText(F(i), strVariable & a & Trim(F(i).Text), True)
            End If
        Next i

        For i = 0 To v.GetUpperBound(0)
            If L_IdxT = 0 Or Trim(v(i).Text) = vbNullString Then
                Call SetTooltipText(v(i), strVariable, True)
            ElseIf TRG.PREF2(L_IdxT) = 0 Then
                Call SetTooltipText(v(i), Trim(v(i).Text) & b & strVariable, True)
            Else
                Call SetTooltipText(v(i), strVariable & b & Trim(v(i).Text), True)
            End If
        Next i
    End Sub

    Public Sub AcceptBoxes(ByVal TrgIdx As Integer)
        ' Given: TrgIdx, index of changing row (L_IdxT).
        ' Returns: target data.
        ' Writes source data from boxes to common array TRG().
        'Called by: UpdateTargets.
        'Calls:     UCase.
        Dim j As Integer           'Row index of target
        j = TrgIdx
        TRG.VTAB(j) = txtTable4.Text
        ' Symbols are trimmed and upper-cased here, while Code1_KeyUp and Code2_KeyUp store the
        ' text as typed.
        TRG.MF(j) = UCase(Trim(txtCode10.Text))
        TRG.C(j) = UCase(Trim(txtCode11.Text))
        TRG.HF(j) = UCase(Trim(txtCode12.Text))
        TRG.M(j) = UCase(Trim(txtCode13.Text))
        TRG.T(j) = UCase(Trim(txtCode14.Text))
        TRG.P(j) = UCase(Trim(txtCode15.Text))
        TRG.X(j) = UCase(Trim(txtCode16.Text))
        TRG.Eps(j) = UCase(Trim(txtCode17.Text))
        TRG.A(j) = UCase(Trim(txtCode18.Text))
        TRG.HTC(j) = UCase(Trim(txtCode19.Text))
        TRG.Q(j) = UCase(Trim(txtCode110.Text))
        TRG.Re(j) = UCase(Trim(txtCode111.Text))
        TRG.QMIN(j) = UCase(Trim(txtCode112.Text))
        TRG.Delim(j) = UCase(Trim(cboDelim1.Text))
        ' Trim turns a space delimiter into an empty string. Putting the space back keeps it
        ' matching the last entry of the combo list.
        If TRG.Delim(j) = "" Then TRG.Delim(j) = " "
        If optPrefix1.Checked = True Then TRG.PREF(j) = 0
        If optSuffix1.Checked Then TRG.PREF(j) = 1

        TRG.Msrd(j) = UCase(Trim(txtCode20.Text))
        TRG.CALC(j) = UCase(Trim(txtCode21.Text))
        TRG.AbsErr(j) = UCase(Trim(txtCode22.Text))
        TRG.DELIM2(j) = UCase(Trim(cboDelim2.Text))
        If TRG.DELIM2(j) = "" Then TRG.DELIM2(j) = " "
        If optPrefix2.Checked = True Then TRG.PREF2(j) = 0
        If optSuffix2.Checked Then TRG.PREF2(j) = 1

        TRG.CSV(j) = lblCSV.Text
    End Sub


    Public Sub ViewBoxes(ByVal TrgIdx As Integer)
        'Given: TrgIdx, index of changing row (L_IdxT).
        ' Copies aggregation data from common array TARGETS() to the controls.
        'Called by: cmdMinus_Click, lstTargets_SelectedIndexChanged, frmTrg_Load.
        'Calls:     GetDefColSize, GetObjectIdx, SlashAddition.
        Dim j As Integer           'Row index of target
        j = TrgIdx

        '1. TARGETS
        txtTable4.Text = TRG.VTAB(j)
        txtCode10.Text = TRG.MF(j)
        txtCode11.Text = TRG.C(j)
        txtCode12.Text = TRG.HF(j)
        txtCode13.Text = TRG.M(j)
        txtCode14.Text = TRG.T(j)
        txtCode15.Text = TRG.P(j)
        txtCode16.Text = TRG.X(j)
        txtCode17.Text = TRG.Eps(j)
        txtCode18.Text = TRG.A(j)
        txtCode19.Text = TRG.HTC(j)
        txtCode110.Text = TRG.Q(j)
        txtCode111.Text = TRG.Re(j)
        txtCode112.Text = TRG.QMIN(j)
        cboDelim1.SelectedIndex = GetObjectIdx(TRG.Delim(j), cboDelim1)
        If TRG.PREF(j) = 0 Then optPrefix1.Checked = True
        If TRG.PREF(j) = 1 Then optSuffix1.Checked = True

        txtCode20.Text = TRG.Msrd(j)
        txtCode21.Text = TRG.CALC(j)
        txtCode22.Text = TRG.AbsErr(j)
        cboDelim2.SelectedIndex = GetObjectIdx(TRG.DELIM2(j), cboDelim2)
        If TRG.PREF2(j) = 0 Then optPrefix2.Checked = True
        If TRG.PREF2(j) = 1 Then optSuffix2.Checked = True

        lblCSV.Text = SlashAddition(TRG.CSV(j))

        ' Each box is limited to the width of its column in the TARGETS table, so typed text fits
        ' when saved.
        txtTable4.MaxLength = GetDefColSize("TARGETS", "VTAB")
        txtCode10.MaxLength = GetDefColSize("TARGETS", "MF")
        txtCode11.MaxLength = GetDefColSize("TARGETS", "C")
        txtCode12.MaxLength = GetDefColSize("TARGETS", "HF")
        txtCode13.MaxLength = GetDefColSize("TARGETS", "M")
        txtCode14.MaxLength = GetDefColSize("TARGETS", "T")
        txtCode15.MaxLength = GetDefColSize("TARGETS", "P")
        txtCode16.MaxLength = GetDefColSize("TARGETS", "X")
        txtCode17.MaxLength = GetDefColSize("TARGETS", "EPS")
        txtCode18.MaxLength = GetDefColSize("TARGETS", "A")
        txtCode19.MaxLength = GetDefColSize("TARGETS", "HTC")
        txtCode110.MaxLength = GetDefColSize("TARGETS", "Q")
        txtCode111.MaxLength = GetDefColSize("TARGETS", "RE")
        txtCode112.MaxLength = GetDefColSize("TARGETS", "QMIN")
        txtCode20.MaxLength = GetDefColSize("TARGETS", "MSRD")
        txtCode21.MaxLength = GetDefColSize("TARGETS", "CALC")
        txtCode22.MaxLength = GetDefColSize("TARGETS", "ERR")
    End Sub

    ''' <summary>
    ''' Brings DSOURCES.ACCDB in line with TRG in three passes. It first drops stored targets
    ''' without a source, then those removed in the dialog, then saves every target whose source
    ''' still exists.
    ''' </summary>
    Public Sub UpdateTargets()
        'Called by: cmdOK_Click
        'Calls:     DeleteTarget, GetArrayIdx, GetSourceSQL,
        '           GetTargetSQL, GetVectorIdx, FileToArray, SaveTarget.
        Dim i As Integer           'Loop counter
        Dim j As Integer           'Row index in array SRCp()
        Dim k As Integer           'Row index in array TRGp()
        Dim r As Integer           'Return code
        Dim strSQL As String       'SQL text
        Dim SRCp(,) As String      'Array of sources
        Dim TRGp(,) As String      'Array of targets

        'REMOVING the non-existing targets from BDSOURCES.TARGETS
        strSQL = GetSourceSQL(0, "ID")
        FileToArray(PathTo.Conf, "DSOURCES.ACCDB", strSQL, SRCp)

        strSQL = GetTargetSQL("ID")
        FileToArray(PathTo.Conf, "DSOURCES.ACCDB", strSQL, TRGp)

        'Deleting all targets without a source
        For i = UBound(TRGp, 1) To 0 Step -1
            If TRGp(0, 0) = vbNullString Then Exit For
            ' A negative result means the stored target's ID is not among the source IDs in SRCp,
            ' so the target is deleted from the database.
            j = GetArrayIdx(0, TRGp(i, 0), SRCp, 0)
            If j < 0 Then
                Call ErrBeep()
                r = DeleteTarget(TRGp(i, 0), False)
                Call DelRowsArray2D(TRGp, i, 1)
            End If
        Next i

        'Deleting the obsolete targets
        For i = UBound(TRGp, 1) To 0 Step -1
            If TRGp(0, 0) = vbNullString Then Exit For             'Whether the TRGp() is NOT empty
            ' A stored target whose ID is no longer in TRG.ID was removed in this dialog, so it is
            ' deleted here too.
            j = GetVectorIdx(1, TRGp(i, 0), TRG.ID)
            If j < 1 Then
                r = DeleteTarget(TRGp(i, 0), False)
                Call DelRowsArray2D(TRGp, i, 1)
            End If
        Next i

        'Updating BDSOURCES.TARGETS
        For i = 1 To TRG.n
            j = GetArrayIdx(0, TRG.ID(i), SRCp, 0)
            If j >= 0 Then
                'ij's are equal always if nothing is deleted before from BDSOURCES.SOURCES
                k = GetArrayIdx(0, TRG.ID(i), TRGp) + 1
                If k > 0 Then
                    r = SaveTarget(i, TRG.ID(i))         'IF target is founded THEN frmTrg.UPDATE (one record)
                Else
                    k = GetVectorIdx(1, TRG.ID(i), TRG.ID)
                    r = SaveTarget(i, TRG.ID(i))         'ELSE  Adding the record to the table
                End If
            End If
        Next i

    End Sub

    ''' <summary>
    ''' KeyChar is passed ByRef from e.KeyChar, and Visual Basic writes the changed character back
    ''' into the event argument, so the TextBox receives the replacement.
    ''' </summary>
    Private Sub Code_KeyPress(ByRef KeyChar As Char)
        ' Handles only characters in names of tagnames.
        'Called by: txtTable4_KeyPress, txtCode*_KeyPress.
        'Calls:     NameWithoutDelim.
        Dim i As Integer

        '1. Checkup of delimeters
        i = Asc(KeyChar)

        '2. Checkup pressed characters
        NameWithoutDelim(i)
        KeyChar = Chr(i)
    End Sub

    ''' <summary>
    ''' Index follows the order txtCode10 to txtCode112, the same order as the F arrays in
    ''' cmdExcel_Click and SetToolTips; keep all three in step.
    ''' </summary>
    Private Sub Code1_KeyUp(ByVal Index As Integer, ByVal strCode As String)
        ' Handles changes in variable flag.
        'Called by:  txtCode10_KeyUp ... txtCode112_KeyUp.
        Select Case Index
            Case 0
                TRG.MF(L_IdxT) = strCode
            Case 1
                TRG.C(L_IdxT) = strCode
            Case 2
                TRG.HF(L_IdxT) = strCode
            Case 3
                TRG.M(L_IdxT) = strCode
            Case 4
                TRG.T(L_IdxT) = strCode
            Case 5
                TRG.P(L_IdxT) = strCode
            Case 6
                TRG.X(L_IdxT) = strCode
            Case 7
                TRG.Eps(L_IdxT) = strCode
            Case 8
                TRG.A(L_IdxT) = strCode
            Case 9
                TRG.HTC(L_IdxT) = strCode
            Case 10
                TRG.Q(L_IdxT) = strCode
            Case 11
                TRG.Re(L_IdxT) = strCode
            Case 12
                TRG.QMIN(L_IdxT) = strCode
        End Select
    End Sub

    ''' <summary>
    ''' Index 0 to 2 matches txtCode20 to txtCode22 and the V array in cmdExcel_Click.
    ''' </summary>
    Private Sub Code2_KeyUp(ByVal Index As Integer, ByVal strCode As String)
        ' Handles changes in value flag.
        'Called by: txtCode20_KeyUp, txtCode21_KeyUp, txtCode22_KeyUp.
        Select Case Index
            Case 0
                TRG.Msrd(L_IdxT) = strCode
            Case 1
                TRG.CALC(L_IdxT) = strCode
            Case 2
                TRG.AbsErr(L_IdxT) = strCode
        End Select
    End Sub

    Private Sub txtTable4_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTable4.TextChanged
        'Handles changes in the name of the target table.
        'Calls:     Trim.
        If Trim(txtTable4.Text) = vbNullString Then Exit Sub
        ' A blank table name is not stored, so clearing the box keeps the previous VTAB in TRG.
        TRG.VTAB(L_IdxT) = Trim(txtTable4.Text)
    End Sub

    Private Sub txtTable4_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtTable4.KeyPress  ' Handles KeyPress event.
        'Called by: Form (automatic event).
        'Calls:     Code_KeyPress.
        Code_KeyPress(e.KeyChar)
    End Sub

    Private Sub txtCode10_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCode10.TextChanged
    End Sub
    Private Sub txtCode10_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCode10.KeyPress           ' Handles KeyPress event.
        'Called by: Form (automatic event).
        'Calls:     Code_KeyPress.
        Code_KeyPress(e.KeyChar)
    End Sub
    Private Sub txtCode10_KeyUp(sender As Object, e As KeyEventArgs) Handles txtCode10.KeyUp
        'Calls: Code1_KeyUp
        Code1_KeyUp(0, txtCode10.Text)
    End Sub
    Private Sub txtCode11_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCode11.KeyPress    ' Handles KeyPress event.
        'Called by: Form (automatic event).
        'Calls:     Code_KeyPress.
        Code_KeyPress(e.KeyChar)
    End Sub
    Private Sub txtCode11_KeyUp(sender As Object, e As KeyEventArgs) Handles txtCode11.KeyUp
        'Calls: Code1_KeyUp
        Code1_KeyUp(1, txtCode11.Text)
    End Sub

    Private Sub txtCode12_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCode12.KeyPress  ' Handles KeyPress event.
        'Called by: Form (automatic event).
        'Calls:     Code_KeyPress.
        Code_KeyPress(e.KeyChar)
    End Sub

    Private Sub txtCode12_KeyUp(sender As Object, e As KeyEventArgs) Handles txtCode12.KeyUp
        'Calls: Code1_KeyUp
        Code1_KeyUp(2, txtCode12.Text)
    End Sub

    Private Sub txtCode13_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCode13.KeyPress
        'Handles KeyPress event.

        'Calls: Code_KeyPress.
        Code_KeyPress(e.KeyChar)
    End Sub

    Private Sub txtCode13_KeyUp(sender As Object, e As KeyEventArgs) Handles txtCode13.KeyUp
        'Calls: Code1_KeyUp
        Code1_KeyUp(3, txtCode13.Text)
    End Sub

    Private Sub txtCode14_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCode14.KeyPress  ' Handles KeyPress event.
        'Called by: Form (automatic event).
        'Calls:     Code_KeyPress.
        Code_KeyPress(e.KeyChar)
    End Sub

    Private Sub txtCode14_KeyUp(sender As Object, e As KeyEventArgs) Handles txtCode14.KeyUp
        'Calls: Code1_KeyUp
        Code1_KeyUp(4, txtCode14.Text)
    End Sub

    Private Sub txtCode15_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCode15.KeyPress  ' Handles KeyPress event.
        'Called by: Form (automatic event).
        'Calls:     Code_KeyPress.
        Code_KeyPress(e.KeyChar)
    End Sub

    Private Sub txtCode15_KeyUp(sender As Object, e As KeyEventArgs) Handles txtCode15.KeyUp
        'Calls: Code1_KeyUp
        Code1_KeyUp(5, txtCode15.Text)
    End Sub
    Private Sub txtCode16_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCode16.KeyPress  ' Handles KeyPress event.
        'Called by: Form (automatic event).
        'Calls:     Code_KeyPress.
        Code_KeyPress(e.KeyChar)
    End Sub

    Private Sub txtCode16_KeyUp(sender As Object, e As KeyEventArgs) Handles txtCode16.KeyUp
        'Calls: Code1_KeyUp
        Code1_KeyUp(6, txtCode16.Text)
    End Sub

    Private Sub txtCode17_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCode17.KeyPress
        'Called by: Form (automatic event).
        'Calls:     Code_KeyPress.
        Code_KeyPress(e.KeyChar)
    End Sub

    Private Sub txtCode17_KeyUp(sender As Object, e As KeyEventArgs) Handles txtCode17.KeyUp
        'Calls: Code1_KeyUp
        Code1_KeyUp(7, txtCode17.Text)
    End Sub

    Private Sub txtCode18_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCode18.KeyPress  ' Handles KeyPress event.
        'Called by: Form (automatic event).
        'Calls:     Code_KeyPress.
        Code_KeyPress(e.KeyChar)
    End Sub

    Private Sub txtCode18_KeyUp(sender As Object, e As KeyEventArgs) Handles txtCode18.KeyUp
        'Calls: Code1_KeyUp
        Code1_KeyUp(8, txtCode18.Text)
    End Sub

    Private Sub txtCode19_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCode19.KeyPress  ' Handles KeyPress event.
        'Called by: Form (automatic event).
        'Calls:     Code_KeyPress.
        Code_KeyPress(e.KeyChar)
    End Sub

    Private Sub txtCode19_KeyUp(sender As Object, e As KeyEventArgs) Handles txtCode19.KeyUp
        'Calls: Code1_KeyUp
        Code1_KeyUp(9, txtCode19.Text)
    End Sub
    Private Sub txtCode110_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCode110.KeyPress  ' Handles KeyPress event.
        'Called by: Form (automatic event).
        'Calls:     Code_KeyPress.
        Code_KeyPress(e.KeyChar)
    End Sub

    Private Sub txtCode110_KeyUp(sender As Object, e As KeyEventArgs) Handles txtCode110.KeyUp
        'Calls: Code1_KeyUp
        Code1_KeyUp(10, txtCode110.Text)
    End Sub

    Private Sub txtCode111_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCode111.KeyPress  ' Handles KeyPress event.
        'Called by: Form (automatic event).
        'Calls:     Code_KeyPress.
        Code_KeyPress(e.KeyChar)
    End Sub

    Private Sub txtCode111_KeyUp(sender As Object, e As KeyEventArgs) Handles txtCode111.KeyUp
        'Calls: Code1_KeyUp
        Code1_KeyUp(11, txtCode111.Text)
    End Sub

    Private Sub txtCode112_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCode112.KeyPress  ' Handles KeyPress event.
        'Called by: Form (automatic event).
        'Calls:     Code_KeyPress.
        Code_KeyPress(e.KeyChar)
    End Sub

    Private Sub txtCode112_KeyUp(sender As Object, e As KeyEventArgs) Handles txtCode112.KeyUp
        'Calls: Code1_KeyUp
        Code1_KeyUp(12, txtCode112.Text)
    End Sub
    '---------------------Values------------------------------------------------
    Private Sub txtCode20_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCode20.TextChanged
    End Sub
    Private Sub txtCode20_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCode20.KeyPress            ' Handles KeyPress event.
        'Called by: Form (automatic event).
        'Calls:     Code_KeyPress.
        Code_KeyPress(e.KeyChar)
    End Sub
    Private Sub txtCode20_KeyUp(sender As Object, e As KeyEventArgs) Handles txtCode20.KeyUp
        'Calls: Code2_KeyUp
        Code2_KeyUp(0, txtCode20.Text)
    End Sub
    Private Sub txtCode21_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCode21.KeyPress     ' Handles KeyPress event.
        'Called by: Form (automatic event).
        'Calls:     Code_KeyPress.
        Code_KeyPress(e.KeyChar)
    End Sub
    Private Sub txtCode21_KeyUp(sender As Object, e As KeyEventArgs) Handles txtCode21.KeyUp
        'Calls: Code2_KeyUp
        Code2_KeyUp(1, txtCode21.Text)
    End Sub
    Private Sub txtCode22_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCode22.KeyPress   ' Handles KeyPress event.
        'Called by: Form (automatic event).
        'Calls:     Code_KeyPress.
        Code_KeyPress(e.KeyChar)
    End Sub
    Private Sub txtCode22_KeyUp(sender As Object, e As KeyEventArgs) Handles txtCode22.KeyUp
        'Calls: Code2_KeyUp
        Code2_KeyUp(2, txtCode22.Text)
    End Sub

    Protected Overrides Function ProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        ' Handles function keys in the forms.
        'Called by: Automatic event.
        'Calls:     *_Click(O)s.
        Select Case keyData
            Case Keys.Escape : Call cmdCancel.PerformClick()
            Case Keys.F1 : Call cmdHelp.PerformClick()
        End Select
        ' The base handler still runs, so other keys keep their normal dialog behaviour.
        Return MyBase.ProcessDialogKey(keyData)
    End Function

End Class
End Namespace
