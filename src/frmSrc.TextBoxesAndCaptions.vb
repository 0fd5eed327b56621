' Manages the source-settings form: its Save and Delete buttons, per-field keystroke filtering and
' the localized captions of tabs, frames, labels, grid columns and buttons. Save first backs up
' the in-memory src into SRC_Old, then reads the edit boxes into src and checks the columns. It
' calls SaveSourceOld, may rename the target, and finally reloads the sources and redraws the grid
' and boxes from memory. Delete removes the stored source and then its target, then shrinks Grid2D
' and the grid's data source and reselects the nearest remaining row. DescForm sets the fixed
' captions and combo items; DBGrid_Desc picks column headers by source-type code and mirrors them
' into the lblGrid labels.
Option Strict Off
Option Explicit On 

Namespace Torlafen.Net
Partial Public Class frmSrc
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The handler runs guard checks first and changes nothing until the backup into SRC_Old is
    ''' taken, so every early exit before that leaves src untouched. After SaveSourceOld the display
    ''' is rebuilt from ReadSources and not from the boxes.
    ''' </summary>
    Private Sub cmdSave_Click(sender As System.Object, e As System.EventArgs) Handles cmdSave.Click
        'Save new copy (old has been deleted already if renamed)
        Dim Idx As Integer = 0
        Dim StrMsg As String = ""
        ' Starts as an empty two-dimensional array; FileToArray fills it only when the typed name
        ' differs from the selected row's name.
        Dim Arr2D(,) As String = New String(-1, -1) {}
        ' Stops before any state changes when IsSourceOK rejects the current source type.
        If Not IsSourceOK(PAR.VarTP) Then Exit Sub

        ' The typed name is captured before AcceptBoxes runs. It drives both the duplicate check
        ' and the search that relocates the saved row after ReadSources.
        Dim LitG0 As String = txtGrid0.Text
        ' PAR.VarIdx is used as a 1-based position and Ind as the 0-based Grid2D row, e.g. VarIdx
        ' 3 gives row 2.
        Dim Ind As Integer = PAR.VarIdx - 1
        ' An empty first cell means the grid holds no sources; Ind is forced to 0 so Grid2D(Ind,
        ' 0) is never read at row -1.
        If Trim(Grid2D(0, 0)) = "" Then Ind = 0 ' No Sources at all

        'Check if rename => sources exists?
        If LitG0 <> Grid2D(Ind, 0) Then
            ' Only for a changed name: the IDs are loaded from DSOURCES.ACCDB into Arr2D and
            ' column 0 is searched for the new name. A hit means another source already has it, so
            ' the user must confirm.
            GridSQL = GetSourceSQL(0, "ID")
            FileToArray(PathTo.Conf, "DSOURCES.ACCDB", GridSQL, Arr2D)
            If GetArrayIdx(0, LitG0, Arr2D, 0) >= 0 Then
                StrMsg = Msg(719, -1) & " '" & LitG0 & "' " & Msg(426, -1)
                StrMsg = StrMsg & vbCrLf & Msg(892, -1) ' Want to Save?
                ' Any answer but Yes leaves before the backup, so nothing needs restoring.
                If MsgBox(StrMsg, vbYesNo + vbQuestion) <> vbYes Then Exit Sub
            End If
        End If

        'Make backup: So we can "undo"...
        SRC_Old = CloneObj(src)
        ' The clone is taken before src is changed, so the abandon paths below can put back the
        ' exact previous state, including n.
        src.n = src.n + 1                   ' Mark as changed
        UpdateArrays()

        ' Q starts at 1 and is passed to AcceptBoxes, AreSourceColumnsOK and SaveSourceOld.
        ' Afterwards src.ID(Q) is taken as the source's new name.
        Dim Q = 1
        AcceptBoxes(PAR.VarTP, Q)           ' Modify by reading boxes

        Dim SrcAccessible As Boolean
        If Not AreSourceColumnsOK(Q, StrMsg, SrcAccessible) Then
            ' --- WARNING or ERROR TO HANDLE -----------------
            Dim Chapt As String = Msg(719, -1) & " " & Chr(34) & LitG0 & Chr(34) & ":"
            ' A failed check has two outcomes. When SrcAccessible is False the user may accept the
            ' warning and the save continues. When it is True the result is treated as an error
            ' and the save is always abandoned. Both abandon paths restore src from SRC_Old.
            If Not SrcAccessible Then
                StrMsg = StrMsg & vbCrLf & vbCrLf & Msg(162, -1)
                If MsgBox(StrMsg, vbYesNo + vbQuestion, Chapt) <> vbYes Then
                    src = CloneObj(SRC_Old)
                    Exit Sub
                End If
            Else
                StrMsg = StrMsg & vbCrLf & vbCrLf & Msg(1507, -1)
                ' ShowError offers no choice, so this branch always restores and leaves.
                ShowError(StrMsg, Chapt)
                src = CloneObj(SRC_Old)
                Exit Sub
            End If
        End If
        'Renamed? Try to rename target
        Idx = SaveSourceOld(PAR.VarTP, Q, Grid2D(Ind, 0))
        ' The target rename is attempted only when SaveSourceOld returns 0. Any other result skips
        ' it, but the display is still refreshed below.
        If Idx = 0 Then
            ' The old name from the selected grid row is compared with the saved ID.
            ' RenameTarget's result overwrites Idx and is not examined afterwards.
            If Grid2D(Ind, 0) <> src.ID(Q) Then Idx = RenameTarget(Grid2D(Ind, 0), src.ID(Q), False)
        End If
        'Display Source-Data from memory!
        ReadSources(PAR.VarTP, "")

        ' ReadSources has reloaded src, so the saved source is found again by its typed name in
        ' src.ID. Its position becomes the new VarIdx, and FillGrid receives it as a 0-based row.
        PAR.VarIdx = GetVectorIdx(1, LitG0, src.ID)
        FillGrid(PAR.VarTP, PAR.VarIdx - 1)
        FillBoxes(PAR.VarTP, PAR.VarIdx, True)
        Ind = PAR.VarIdx - 1
        dbgSource.Rows(Ind).Cells(0).Selected = True ' Then cmdSAVE grayed out!
        SetControls(PAR.VarTP)

        ' The backup is refreshed to the reloaded state, so a later save or undo starts from what
        ' is now shown.
        SRC_Old = CloneObj(src)

    End Sub

    ''' <summary>
    ''' Asks for confirmation, deletes the source and then its target, and updates Grid2D and the
    ''' grid only when DeleteSource returned 0.
    ''' </summary>
    Private Sub cmdDelete_Click(sender As System.Object, e As System.EventArgs) Handles cmdDelete.Click
        Dim Idx As Integer = PAR.VarIdx - 1
        ' A VarIdx of 0 means no row is selected.
        If Idx < 0 Then ErrBeep() : Exit Sub

        Dim Litera As String = Grid2D(Idx, 0)
        Dim StrMsg As String = Msg(719, -1) & " '" & Litera & "' " & Msg(1968, -1) & vbCrLf
        StrMsg = StrMsg & Msg(1016, -1)
        If MsgBox(StrMsg, vbOKCancel Or vbQuestion) <> vbOK Then Exit Sub

        ' A nonzero result exits before Grid2D is touched, so the grid keeps showing the source
        ' that was not deleted. DeleteTarget's result is not checked.
        Dim Ret As Integer = DeleteSource((Litera))
        If Ret = 0 Then
            Ret = DeleteTarget(Litera, False)
        Else
            Exit Sub
        End If

        ' DelDataSource is given the 1-based position, one more than the Grid2D row.
        DelRowsArray2D(Grid2D, Idx, 1)
        DelDataSource((Idx + 1))
        'Last one removed?
        If Idx > UBound(Grid2D, 1) Then Idx = UBound(Grid2D, 1)
        ' When the last row was deleted, Idx has just been clamped to the new last row. E.g. with
        ' three rows, deleting row 2 leaves UBound 1, so Idx becomes 1 and VarIdx 2.
        PAR.VarIdx = Idx + 1
        ' An empty first cell is taken to mean the list is now empty.
        If Grid2D(0, 0) = "" Then ' No Sources at all
            PAR.VarIdx = 0
            Call tabSource.Select()
            'Clear the grid data
            Dim tabPage As Integer
            ' Setting SelectedIndex to -1 and then back to the same page makes the tab control
            ' raise a selection change although the visible page stays the same.
            tabPage = tabSource.SelectedIndex
            tabSource.SelectedIndex = -1
            tabSource.SelectedIndex = tabPage
        Else
            ' With rows remaining, the grid is refilled and the row at Idx is selected before the
            ' boxes and controls are refreshed for it.
            FillRows()
            dbgSource.Rows(Idx).Cells(0).Selected = True
            FillBoxes(PAR.VarTP, PAR.VarIdx, True)
            SetControls(PAR.VarTP)
        End If
    End Sub

    Private Sub cmdExcel_Click(sender As System.Object, e As System.EventArgs) Handles cmdExcel.Click
        ErrBeep()
    End Sub

    Private Sub cmdHelp_Click(sender As System.Object, e As System.EventArgs) Handles cmdHelp.Click
        ' Uses the form's Tag as help key; DescForm sets it from MsgText(3, 967).
        ShowHelpByID(Me, Tag.ToString)
    End Sub

    Private Sub Sources_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cboSource6.SelectedIndexChanged, cboSource5.SelectedIndexChanged, cboSource4.SelectedIndexChanged, cboSource3.SelectedIndexChanged, cboSource2.SelectedIndexChanged, cboSource1.SelectedIndexChanged
        If IgnoreClick Then Exit Sub
    End Sub

    Private Sub txtGrid0_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtGrid0.TextChanged

    End Sub

    Private Sub txtGrid0_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtGrid0.KeyPress
        ' TextGrid_KeyPress receives the column number so each grid box is filtered by its own
        ' column's rule.
        TextGrid_KeyPress(0, e)
    End Sub

    Private Sub txtGrid1_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtGrid1.TextChanged

    End Sub

    Private Sub txtGrid1_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtGrid1.KeyPress
        ' The filter depends on the active tab's Name. MDB and XLS tabs check against
        ' L_InvalidFileChars, DBF and TXT tabs against L_InvalidPathChars, and every other tab
        ' uses the column-1 rule.
        Dim TabIdx As Integer = tabSource.SelectedIndex
        Dim StrTab As String = tabSource.TabPages(TabIdx).Name
        If StrTab = "MDB" OrElse StrTab = "XLS" Then
            TextGrid_KeyPress2(e, L_InvalidFileChars)
        ElseIf StrTab = "DBF" OrElse StrTab = "TXT" Then
            TextGrid_KeyPress2(e, L_InvalidPathChars)
        Else
            TextGrid_KeyPress(1, e)
        End If

    End Sub

    Private Sub txtGrid2_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtGrid2.TextChanged

    End Sub

    Private Sub txtGrid2_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtGrid2.KeyPress
        TextGrid_KeyPress(2, e)

    End Sub

    Private Sub txtGrid3_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtGrid3.TextChanged

    End Sub

    Private Sub txtGrid3_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtGrid3.KeyPress
        TextGrid_KeyPress(3, e)

    End Sub

    Private Sub txtGrid4_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtGrid4.TextChanged

    End Sub

    Private Sub txtGrid4_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtGrid4.KeyPress
        TextGrid_KeyPress(4, e)
    End Sub

    Private Sub txtSource10_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtSource10.KeyPress
        ' All txtSource boxes except txtSource36 share the column-1 keystroke rule.
        TextGrid_KeyPress(1, e)
    End Sub

    Private Sub txtSource11_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtSource11.KeyPress
        TextGrid_KeyPress(1, e)
    End Sub

    Private Sub txtSource12_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtSource12.KeyPress
        TextGrid_KeyPress(1, e)
    End Sub

    Private Sub txtSource13_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtSource13.KeyPress
        TextGrid_KeyPress(1, e)
    End Sub

    Private Sub txtSource14_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtSource14.KeyPress
        TextGrid_KeyPress(1, e)
    End Sub

    Private Sub txtSource15_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtSource15.KeyPress
        TextGrid_KeyPress(1, e)
    End Sub

    Private Sub txtSource16_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtSource16.KeyPress
        TextGrid_KeyPress(1, e)
    End Sub

    Private Sub txtSource20_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtSource20.KeyPress
        TextGrid_KeyPress(1, e)
    End Sub

    Private Sub txtSource21_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtSource21.KeyPress
        TextGrid_KeyPress(1, e)
    End Sub

    Private Sub txtSource22_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtSource22.KeyPress
        TextGrid_KeyPress(1, e)
    End Sub

    Private Sub txtSource23_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtSource23.KeyPress
        TextGrid_KeyPress(1, e)
    End Sub

    Private Sub txtSource24_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtSource24.KeyPress
        TextGrid_KeyPress(1, e)
    End Sub

    Private Sub txtSource25_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtSource25.KeyPress
        TextGrid_KeyPress(1, e)
    End Sub

    Private Sub txtSource26_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtSource26.KeyPress
        TextGrid_KeyPress(1, e)
    End Sub

    Private Sub txtSource30_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtSource30.KeyPress
        TextGrid_KeyPress(1, e)
    End Sub

    Private Sub txtSource31_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtSource31.KeyPress
        TextGrid_KeyPress(1, e)
    End Sub

    Private Sub txtSource32_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtSource32.KeyPress
        TextGrid_KeyPress(1, e)
    End Sub

    Private Sub txtSource33_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtSource33.KeyPress
        TextGrid_KeyPress(1, e)
    End Sub

    Private Sub txtSource34_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtSource34.KeyPress
        TextGrid_KeyPress(1, e)
    End Sub

    Private Sub txtSource35_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtSource35.KeyPress
        TextGrid_KeyPress(1, e)
    End Sub

    Private Sub txtSource36_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtSource36.KeyPress
        ' KeyAscii is handed to AllowedKeys or NameWithoutDelim and written back to e.KeyChar
        ' afterwards, so any change they make to it reaches the text box.
        Dim KeyAscii As Integer = Asc(e.KeyChar) ' Do Unit always ...
        ' Index 0 of cboSource6 is the "Number" item, given the order in which DescForm adds the
        ' items.
        If cboSource6.SelectedIndex = 0 Then 'Numbers: "long unit"
            AllowedKeys("I", KeyAscii)
        Else
            NameWithoutDelim(KeyAscii)
        End If
        e.KeyChar = Chr(KeyAscii)

    End Sub

    Public Sub DescForm()

        ' Captions come from Msg lookups; the Tag set here is the key cmdHelp_Click passes to
        ' ShowHelpByID.
        Me.Text = "RECON: " & Msg(1388, -1) & " (DSOURCES.ACCDB)" ' Settings # Source
        Me.Tag = MsgText(3, 967)
        'Switch Sources quickly:
        tabSource.TabPages(0).Text = Msg(1309, -1)
        tabSource.TabPages(1).Text = Msg(1310, -1)
        tabSource.TabPages(2).Text = Msg(1311, -1)
        tabSource.TabPages(3).Text = Msg(1374, -1)
        tabSource.TabPages(4).Text = Msg(1312, -1)
        tabSource.TabPages(5).Text = Msg(1313, -1)
        tabSource.TabPages(6).Text = Msg(1375, -1)
        tabSource.TabPages(7).Text = Msg(1376, -1)
        tabSource.TabPages(8).Text = Msg(2085, -1)
        tabSource.TabPages(9).Text = Msg(2243, -1)
        tabSource.TabPages(10).Text = Msg(2255, -1)
        tabSource.TabPages(11).Text = Msg(2256, -1)
        tabSource.TabPages(12).Text = Msg(2310, -1)
        tabSource.TabPages(13).Text = Msg(2313, -1)
        '
        fraFormat.Text = Msg(699, -1)
        optFormat(0).Text = Msg(700, -1)
        optFormat(1).Text = Msg(701, -1)
        '
        fraBasis.Text = Msg(1293, -1)
        optBasis(0).Text = Msg(1294, -1)
        optBasis(1).Text = Msg(1295, -1)
        optBasis(2).Text = Msg(1297, -1)
        optBasis(3).Text = Msg(1298, -1)
        optBasis(4).Text = " " & Msg(1299, -1)
        optBasis(5).Text = " 5 min"

        '
        fraSource.Text = Msg(1335, -1)
        lblValue.Text = Msg(1336, -1)
        lblTag.Text = Msg(1337, -1)
        lblUnit.Text = Msg(1338, -1)

        lblValueHdr.Text = Msg(2304, -1)
        lblTagHdr.Text = Msg(2304, -1)
        lblUnitHdr.Text = Msg(2304, -1)

        lblSource0.Text = Msg(1339, -1)
        lblSource1.Text = Msg(1340, -1)
        lblSource2.Text = Msg(1341, -1)
        lblSource3.Text = Msg(1342, -1)
        lblSource4.Text = Msg(1343, -1)
        lblSource5.Text = Msg(1344, -1)
        lblSource6.Text = Msg(1362, -1)
        lblQValue.Text = Msg(1363, -1) & "  "
        '
        fraTimestamp.Text = Msg(2086, -1)
        optTimestamp(0).Text = Msg(511, -1)
        optTimestamp(1).Text = Msg(2098, -1)
        optTimestamp(2).Text = Msg(512, -1)
        '
		lblCurrent.Text = Msg(949, -1)
        '
        SetTooltipText(dbgSource, Msg(698, -1), True)
        SetTooltipText(cmdPath, Msg(1414, -1), True)
        SetTooltipText(cmdPass, Msg(1415, -1), True)
        SetTooltipText(cmdCheck, Msg(1386, -1), True)
        SetTooltipText(cmdCancel, Msg(1387, -1), True)
        SetTooltipText(cmdOraInfo, "Oracle - Info", True)
        '
        cmdOK.ToolTipText = Msg(577, -1)
        cmdNew.ToolTipText = Msg(1383, -1)
        cmdSave.ToolTipText = Msg(1384, -1)
        cmdDelete.ToolTipText = Msg(1385, -1)
        cmdHelp.ToolTipText = Msg(962, -1)
        cmdOK.Text = Msg(183, -1)
        cmdNew.Text = Msg(1382, -1)
        cmdSave.Text = Msg(624, -1)
        cmdDelete.Text = Msg(621, -1)
        cmdHelp.Text = Msg(643, -1)

        'Items of combo boxes
        cboSource1.Items.Clear()
        cboSource2.Items.Clear()
        cboSource3.Items.Clear()
        cboSource4.Items.Clear()
        cboSource5.Items.Clear()
        cboSource6.Items.Clear()
        ' The lists are cleared first, so repeated calls do not duplicate items. The add order
        ' puts "Number" at index 0 and "Text" at index 1 in cboSource3 and cboSource6, which
        ' txtSource36_KeyPress depends on.
        cboSource1.Items.Add("Text")
        cboSource2.Items.Add("Date")
        cboSource3.Items.Add("Number")
        cboSource6.Items.Add("Number")
        cboSource3.Items.Add("Text")
        cboSource6.Items.Add("Text")

        'Help for Date ...
        SetTooltipText(txtSource10, Msg(1469, -1), True)
        SetTooltipText(txtSource11, Msg(1469, -1), True)
        SetTooltipText(txtSource12, Msg(1469, -1), True)
        SetTooltipText(txtSource13, Msg(1469, -1), True)

        ' After the captions are set, ClearBoxes empties the edit boxes, MessBar clears the
        ' message bar, and help ID 29 is registered.
        ClearBoxes()

        MessBar(Me, "", 4)                      'Clear

        SetHelpID(Me, 29)
    End Sub

    Public Sub DBGrid_Prop(Arr2D(,) As String)

    End Sub
    ''' <summary>
    ''' Column 0's header is the same for every type. Columns 1 to 4 are chosen by the source-type
    ''' code, and the lblGrid labels copy whatever headers result.
    ''' </summary>
    Public Sub DBGrid_Desc(strVarTP As String)
        'Titles for Columns
        dbgSource.Columns(0).HeaderText = Msg(781, -1)
        SetTooltipText(txtGrid0, Msg(1469, -1), True)
        ' The two controls exclude each other: lblOra0 shows for ORA without G_OraClient,
        ' cmdOraInfo for ORA with it, and neither shows for other types.
        lblOra0.Visible = strVarTP = "ORA" And G_OraClient = False
        cmdOraInfo.Visible = strVarTP = "ORA" AndAlso G_OraClient

        Select Case strVarTP
            Case "ORA"
                dbgSource.Columns(1).HeaderText = "Host"
                ' Without G_OraClient, column 1's header becomes "Host IP /SID" instead of "Host".
                If G_OraClient = False Then dbgSource.Columns(1).HeaderText = "Host IP /SID"
                dbgSource.Columns(2).HeaderText = Msg(1483, -1)
                dbgSource.Columns(3).HeaderText = Msg(1482, -1)
                dbgSource.Columns(4).HeaderText = Msg(1484, -1)
            Case "SQL", "INS"
                dbgSource.Columns(1).HeaderText = Msg(1485, -1)
                dbgSource.Columns(2).HeaderText = Msg(1483, -1)
                dbgSource.Columns(3).HeaderText = Msg(1486, -1)
                dbgSource.Columns(4).HeaderText = Msg(1484, -1)
            Case "MSQL"
                dbgSource.Columns(1).HeaderText = Msg(719, -1) & "|DSN"
                dbgSource.Columns(2).HeaderText = Msg(1483, -1)
                dbgSource.Columns(3).HeaderText = Msg(1524, -1) & " |" ' The pipe-character need to have one space before ...
                dbgSource.Columns(4).HeaderText = Msg(1484, -1)
            Case "PIS", "PHD"
                SetTooltipText(txtGrid1, Msg(1468, -1), True)
                dbgSource.Columns(1).HeaderText = Msg(1479, -1)
                dbgSource.Columns(2).HeaderText = Msg(1483, -1)
                dbgSource.Columns(3).HeaderText = Msg(1486, -1)
                dbgSource.Columns(4).HeaderText = Msg(1484, -1)
            Case "OPC"
                dbgSource.Columns(1).HeaderText = Msg(2244, -1)
                ' OPC leaves columns 2 and 4 without a header, so their labels come out blank too.
                dbgSource.Columns(2).HeaderText = ""
                dbgSource.Columns(3).HeaderText = Msg(1523, -1)
                dbgSource.Columns(4).HeaderText = ""

                SetTooltipText(txtGrid2, Msg(1875, -1), True)
                SetTooltipText(txtGrid4, Msg(1875, -1), True)

            Case "IP21"
                dbgSource.Columns(1).HeaderText = ""
                dbgSource.Columns(2).HeaderText = ""
                dbgSource.Columns(3).HeaderText = Msg(1486, -1)
                dbgSource.Columns(4).HeaderText = Msg(1484, -1)
                SetTooltipText(txtGrid4, Msg(1468, -1), True)

            Case "LIMS"
                dbgSource.Columns(1).HeaderText = Msg(1479, -1)
                dbgSource.Columns(2).HeaderText = Msg(1483, -1)
                dbgSource.Columns(3).HeaderText = Msg(1486, -1)
                dbgSource.Columns(4).HeaderText = Msg(1484, -1)

            Case "OPH"
                dbgSource.Columns(1).HeaderText = Msg(719, -1)
                dbgSource.Columns(2).HeaderText = Msg(1483, -1)
                dbgSource.Columns(3).HeaderText = Msg(1524, -1)
                dbgSource.Columns(4).HeaderText = Msg(1484, -1)

            ' The file types set only column 1. Columns 2 to 4 keep their previous headers unless
            ' the grid has two columns or fewer.
            Case "MDB"
                dbgSource.Columns(1).HeaderText = Msg(1480, -1) & " " & Msg(1314, -1)
            Case "XLS"
                dbgSource.Columns(1).HeaderText = Msg(1481, -1) & " " & Msg(1314, -1)
            Case "DBF"
                dbgSource.Columns(1).HeaderText = Msg(98, -1)
            Case "TXT"
                dbgSource.Columns(1).HeaderText = Msg(98, -1) & " ( *.TXT / *.CSV)"
        End Select

        lblGrid0.Text = dbgSource.Columns(0).HeaderText
        lblGrid1.Text = dbgSource.Columns(1).HeaderText
        ' With two columns or fewer, labels 2 to 4 are blanked instead of read, since Columns(2)
        ' to Columns(4) would not exist.
        If dbgSource.Columns.Count <= 2 Then ' for files ...
            lblGrid2.Text = ""
            lblGrid3.Text = ""
            lblGrid4.Text = ""
        Else
            lblGrid2.Text = dbgSource.Columns(2).HeaderText
            lblGrid3.Text = dbgSource.Columns(3).HeaderText
            lblGrid4.Text = dbgSource.Columns(4).HeaderText
        End If

    End Sub
End Class
End Namespace
