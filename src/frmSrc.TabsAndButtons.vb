' Drives a form for editing data sources: window layout, tab switching, grid row selection, option
' buttons, a file or folder picker, and buttons that check, save, cancel or show stored values.
' PAR.VarTP holds the source type, taken from the selected tab page's Name. PAR.VarIdx holds the
' 1-based index of the current source in src, which is one more than the grid row. SRC_Old is a
' cloned snapshot of src: it is taken after loading or saving and cloned back by Cancel or after a
' check. IgnoreClick stops the option handlers from writing into src while code sets the option
' buttons.
Namespace Torlafen.Net
Partial Class frmSrc
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Lays out the controls for the new form size. The command buttons sit 1.5 button widths left
    ''' of the tab control's right edge, and both frames stretch to 3 pixels short of those buttons.
    ''' The free width of the source frame is split into four equal column slots.
    ''' </summary>
    Private Sub frmSrc_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Dim i As Integer
        Dim Delta As Integer
        Dim MinW As Integer
        Dim MinH As Integer

        ' Skips the layout while IsArrayOK rejects Grid2D, and while the form is minimized, when
        ' its size is not a usable layout size.
        If Not IsArrayOK(Grid2D) Then Exit Sub
        If _
           WindowState = System.Windows.Forms.FormWindowState.Minimized Then _
           Exit Sub

        MinW = 750
        MinH = 500
        ' Setting Width or Height raises Resize again. The nested call then passes these checks
        ' and does the layout itself, and the outer call repeats it.
        If Width < MinW Then Me.Width = MinW
        If Height < MinH Then Me.Height = MinH

        i = tabSource.TabPages.Count

        cmdPath.Left = tabSource.Left + tabSource.Width - CInt(1.5 * cmdPath.Width)
        cmdCheck.Left = cmdPath.Left
        cmdCancel.Left = cmdPath.Left
        fraSource.Width = cmdPath.Left - fraSource.Left - 3
        fraTimestamp.Width = cmdPath.Left - fraTimestamp.Left - 3

        ' Delta is the frame width minus a left margin at each side and minus the combo column.
        ' For example, width 600, margin 8 and combo 100 give Delta 484. Delta / 4 is a Double,
        ' rounded when stored as an Integer width, so each slot is 121.
        Delta = fraSource.Width - 2 * lblSource0.Left - cboSource1.Width
        txtSource10.Width = Delta / 4
        txtSource20.Width = txtSource10.Width
        txtSource30.Width = txtSource10.Width
        ' The first slot, from lblSource0.Left up to txtSource10, stays free. The three text
        ' columns take the other three slots.
        txtSource10.Left = lblSource0.Left + txtSource10.Width
        txtSource20.Left = txtSource10.Left + txtSource10.Width
        txtSource30.Left = txtSource20.Left + txtSource20.Width

        ' Rows 1 to 6 of each text column copy the left edge and width of row 0, so the rows stay
        ' aligned in a grid.
        txtSource11.Left = txtSource10.Left
        txtSource12.Left = txtSource10.Left
        txtSource13.Left = txtSource10.Left
        txtSource14.Left = txtSource10.Left
        txtSource15.Left = txtSource10.Left
        txtSource16.Left = txtSource10.Left
        txtSource11.Width = txtSource10.Width
        txtSource12.Width = txtSource10.Width
        txtSource13.Width = txtSource10.Width
        txtSource14.Width = txtSource10.Width
        txtSource15.Width = txtSource10.Width
        txtSource16.Width = txtSource10.Width

        txtSource21.Left = txtSource20.Left
        txtSource22.Left = txtSource20.Left
        txtSource23.Left = txtSource20.Left
        txtSource24.Left = txtSource20.Left
        txtSource25.Left = txtSource20.Left
        txtSource26.Left = txtSource20.Left
        txtSource21.Width = txtSource20.Width
        txtSource22.Width = txtSource20.Width
        txtSource23.Width = txtSource20.Width
        txtSource24.Width = txtSource20.Width
        txtSource25.Width = txtSource20.Width
        txtSource26.Width = txtSource20.Width
        lblQValue.Width = txtSource20.Width

        txtSource31.Left = txtSource30.Left
        txtSource32.Left = txtSource30.Left
        txtSource33.Left = txtSource30.Left
        txtSource34.Left = txtSource30.Left
        txtSource35.Left = txtSource30.Left
        txtSource36.Left = txtSource30.Left
        txtSource31.Width = txtSource30.Width
        txtSource32.Width = txtSource30.Width
        txtSource33.Width = txtSource30.Width
        txtSource34.Width = txtSource30.Width
        txtSource35.Width = txtSource30.Width
        txtSource36.Width = txtSource30.Width

        ' The combo column starts right after the third text column. It ends about one margin
        ' short of the frame's right edge.
        cboSource1.Left = txtSource30.Left + txtSource30.Width
        cboSource2.Left = cboSource1.Left
        cboSource3.Left = cboSource1.Left
        cboSource4.Left = cboSource1.Left
        cboSource5.Left = cboSource1.Left
        cboSource6.Left = cboSource1.Left

        lblValue.Left = txtSource10.Left
        lblTag.Left = txtSource20.Left
        lblUnit.Left = txtSource30.Left
        lblValueHdr.Left = txtSource10.Left
        lblTagHdr.Left = txtSource20.Left
        lblUnitHdr.Left = txtSource30.Left
        ' With its width equal to one column, this puts lblQValue exactly over the second
        ' (txtSource20) column.
        lblQValue.Left = txtSource30.Left - lblQValue.Width

        lblCurrent.Left = lblGrid0.Left
        dbgSource.Left = txtGrid0.Left
        ' The grid's right edge extends 17 pixels past cmdPath.Left.
        dbgSource.Width = cmdPath.Left - txtGrid0.Left + 16 + 1 '+16 for scrollbar

        ' DBGrid_Resize receives the current source type, so it can size the grid columns for that
        ' type before the repaint.
        DBGrid_Resize(PAR.VarTP)

        dbgSource.Refresh()

    End Sub

    Private Sub frmSrc_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        ' Closing the form in any way releases the sources through CloseSources.
        CloseSources()

    End Sub

    Private Sub tabSource_Selected(ByVal sender As Object, ByVal e As System.Windows.Forms.TabControlEventArgs) Handles tabSource.Selected

        ' A negative index means no tab page.
        If e.TabPageIndex < 0 Then Exit Sub

        ' The tab page's Name must be one of the type codes used in the Select Case blocks below,
        ' for example "MDB" or "XLS", since it is passed as the type everywhere.
        PAR.VarTP = tabSource.TabPages(tabSource.SelectedIndex).Name
        ReadSources(PAR.VarTP, "")
        ' VarIdx stays 0 when the type has no sources. FillGrid then receives row -1 and otherwise
        ' row 0.
        PAR.VarIdx = 0
        If src.n > 0 Then PAR.VarIdx = 1
        FillGrid(PAR.VarTP, PAR.VarIdx - 1)

        ' Snapshot of the freshly loaded sources, which Cancel restores later.
        SRC_Old = CType(M03_Declar2.CloneObj(src), TypeSRC)
        With dbgSource
            ' Highlights the first cell only when the grid has rows.
            If .Rows.Count > 0 Then .Rows(0).Cells(0).Selected = True
        End With
        FillBoxes(PAR.VarTP, PAR.VarIdx, True)
        SetControls(PAR.VarTP)

    End Sub

    ''' <summary>
    ''' Paints each tab header itself: the selected tab gets a light blue fill with dark blue text,
    ''' and the others get the system control colour with black text. Each text is centred in the
    ''' tab rectangle.
    ''' </summary>
    Private Sub tabSource_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles tabSource.DrawItem

        Dim grfx As Graphics = e.Graphics
        Dim pg As TabPage = tabSource.TabPages(e.Index)
        Dim rect As Rectangle = tabSource.GetTabRect(e.Index)

        If e.Index = tabSource.SelectedIndex Then
            Using br As New SolidBrush(Color.LightBlue)
                grfx.FillRectangle(br, rect)
            End Using
            TextRenderer.DrawText(grfx,
                pg.Text, e.Font, rect, Color.DarkBlue,
                TextFormatFlags.HorizontalCenter Or
                TextFormatFlags.VerticalCenter)
        Else
            Using br As New SolidBrush(SystemColors.Control)
                grfx.FillRectangle(br, rect)
            End Using
            TextRenderer.DrawText(grfx,
                pg.Text, e.Font, rect, Color.Black,
                TextFormatFlags.HorizontalCenter Or
                TextFormatFlags.VerticalCenter)
        End If

    End Sub

    Private Sub dbgSource_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dbgSource.CellClick

        ' A click on a column header (row -1) selects no source.
        If e.RowIndex < 0 Then Exit Sub
        ' L_RowIdx remembers the last handled row, so a second click on the same row does not
        ' reload the boxes and lose edits.
        If L_RowIdx = e.RowIndex Then Exit Sub
        L_RowIdx = e.RowIndex
        ' Grid row 0 maps to source 1.
        PAR.VarIdx = L_RowIdx + 1

        ' src.FMT, BASIS and STAMP are used directly as indexes into the option arrays, so they
        ' must lie within each array's range. IgnoreClick keeps the CheckedChanged handlers from
        ' writing these values back into src or refilling the boxes midway.
        IgnoreClick = True
        optFormat(src.FMT(PAR.VarIdx)).Checked = True
        optBasis(src.BASIS(PAR.VarIdx)).Checked = True
        optTimestamp(src.STAMP(PAR.VarIdx)).Checked = True
        IgnoreClick = False

        FillBoxes(PAR.VarTP, PAR.VarIdx, True)
        SetControls(PAR.VarTP)

    End Sub

    ''' <summary>
    ''' Repeats the row sync of dbgSource_CellClick for keyboard navigation, so a change to one
    ''' handler usually belongs in both. KeyUp runs after the grid has moved its current cell, so
    ''' CurrentCell already holds the new row.
    ''' </summary>
    Private Sub dbgSource_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles dbgSource.KeyUp

        Select Case e.KeyCode
            Case Keys.Return, Keys.Left, Keys.Up, Keys.Right, Keys.Down
            Case Else
                Exit Sub
        End Select
        If dbgSource.CurrentCell Is Nothing Then Exit Sub
        If L_RowIdx = dbgSource.CurrentCell.RowIndex Then Exit Sub
        L_RowIdx = dbgSource.CurrentCell.RowIndex
        PAR.VarIdx = L_RowIdx + 1

        IgnoreClick = True
        optFormat(src.FMT(PAR.VarIdx)).Checked = True
        optBasis(src.BASIS(PAR.VarIdx)).Checked = True
        optTimestamp(src.STAMP(PAR.VarIdx)).Checked = True
        IgnoreClick = False

        FillBoxes(PAR.VarTP, PAR.VarIdx, True)
        SetControls(PAR.VarTP)

    End Sub

    Private Sub dbgSource_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dbgSource.CellContentClick

    End Sub

    ''' <summary>
    ''' Lets the user pick the data file or folder for file-based types and writes the choice into
    ''' txtGrid1 and, for some types, txtSource10. WRK is cloned into tmpW first and cloned back at
    ''' the end. After a successful pick, the result is read from WRK's Path, JustName and Ext, so
    ''' WRK serves only as scratch space here.
    ''' </summary>
    Private Sub cmdPath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPath.Click

        Dim i As Integer
        Dim p As Integer
        Dim m As Boolean
        Dim strFile As String
        Dim strExt As String
        Dim strGridText As String
        Dim strPath As String
        Dim tmpDate As Date
        Dim strDate As String
        Dim blnDate As Boolean
        Dim tmpW As TypeWRK
        Dim tmpS As String

        tmpS = ""
        tmpW = CType(M03_Declar2.CloneObj(WRK), TypeWRK)
        With WRK
            ' p is the basis option index 0 to 4, which chooses the DBF file-name pattern below.
            p = GetOptIdx({optBasis(0), optBasis(1), optBasis(2), optBasis(3), optBasis(4)})
            strGridText = dbgSource.Columns(1).HeaderText
            If txtGrid0.Text <> "" Then _
               strGridText = Msg(719, -1) & " " & txtGrid0.Text & ": " & strGridText
            strPath = txtGrid1.Text
            ' Types served by a database or server connection have no file to pick, so the handler
            ' leaves without opening a dialog.
            Select Case PAR.VarTP
                Case "SQL", "ORA", "MSQL", "OPC", "PHD", "PIS", "INS"
                    'No source file needed
                    Exit Sub
                Case "IP21", "LIMS"
                    Exit Sub
                Case "OPH"
                    Exit Sub
                Case "MDB"
                    strGridText = Msg(1480, -1) 'Select MDB file with data
                    ' An existing entry is split so the dialog opens in its folder with the file
                    ' name preselected.
                    If Not String.IsNullOrEmpty(txtGrid1.Text) Then
                        strPath = IO.Path.GetDirectoryName(txtGrid1.Text)
                        tmpS = IO.Path.GetFileName(txtGrid1.Text)
                    End If
                    strExt = "*.ACCDB"
                    strExt = strExt & ";*.MDB"
                Case "XLS"
                    strGridText = Msg(1481, -1) 'Select Workbook file with data
                    If Not String.IsNullOrEmpty(txtGrid1.Text) Then
                        strPath = IO.Path.GetDirectoryName(txtGrid1.Text)
                        tmpS = IO.Path.GetFileName(txtGrid1.Text)
                    End If
                    strExt = "*.XLS"
                    strExt = strExt & ";*.XLSX"
                    strExt = strExt & ";*.XLSM"
                    strExt = strExt & ";*.XLSB"
                Case "DBF"
                    ' DBF format 0 picks one file of any name. Format 1 picks a folder, and the
                    ' pattern passed along depends on the basis. Basis 3 has no pattern and ends
                    ' the handler.
                    i = GetOptIdx({optFormat(0), optFormat(1)})
                    If i = 0 Then
                        strExt = "*.DBF"
                    Else
                        Select Case p
                            Case 0 'ITEM
                                strExt = "TD??????.DBF"
                            Case 1 'HOVER
                                strExt = "TH??????.DBF"
                            Case 2 'PBPK
                                strExt = "TP??????.DBF"
                            Case 3 'SERIES
                                Exit Sub
                            Case 4 'MASS
                                strExt = "TM??????.DBF"
                        End Select
                    End If
                Case "TXT"
                    strExt = "*.TXT;*.CSV"
                Case Else
            End Select

            ' An empty path, or one that PathPresent rejects, falls back to the default data
            ' folder. For XLS this is the Excel data folder.
            If strPath = "" Then
                If Not PAR.VarTP = "XLS" Then
                    strPath = PathTo.Data
                Else
                    strPath = PathTo.DataExcel
                End If
            End If
            If Not PathPresent(strPath) Then
                If Not PAR.VarTP = "XLS" Then
                    strPath = PathTo.Data
                Else
                    strPath = PathTo.DataExcel
                End If
            End If

            ' For a type not listed in either Select Case, m stays False and nothing is changed.
            Select Case PAR.VarTP
                Case "MDB", "XLS", "TXT"
                    m = IsFileSelected(strGridText, Msg(719, -1), tmpS, strPath, strExt)
                Case "DBF"
                    If i = 0 Then
                        m = IsFileSelected(strGridText, Msg(719, -1), tmpS, strPath, strExt)
                    Else
                        m = IsFolderSelected(strGridText, Msg(719, -1), tmpS, strPath, strExt, False)
                    End If
            End Select

            If m Then
                ' Full path in upper case, used as is for MDB and XLS.
                strPath = UCase(Trim(.Path & .JustName & .Ext))

                Select Case PAR.VarTP
                    Case "MDB"
                        txtGrid1.Text = strPath
                    Case "XLS"
                        txtGrid1.Text = strPath
                    Case "DBF"
                        If i = 0 Then 'file
                            txtSource10.Text = .JustName
                            txtGrid1.Text = .Path
                        Else 'path
                            strPath = .Path
                            ' In folder mode the path is cut right after the first "\T\" found
                            ' beyond position 2. For example, "D:\DATA\T\SUB\" finds it at
                            ' position 8 and keeps the first 10 characters, "D:\DATA\T\".
                            p = InStr(strPath, "\T\")
                            If p > 2 Then strPath = Strings.Left(strPath, p + 2)
                            txtGrid1.Text = strPath
                        End If
                    Case "TXT"
                        txtGrid1.Text = .Path
                        strFile = .JustName
                        ' In TXT format 1, a name longer than 8 characters is taken to end in an
                        ' 8-digit year-month-day stamp. The stamp is reordered to day.month.year
                        ' and passed to GetWinDate. The last 8 characters are dropped only if
                        ' blnDate is still True afterwards, so a 12-character name keeps its first
                        ' 4.
                        i = GetOptIdx({optFormat(0), optFormat(1)})
                        If i = 1 Then
                            blnDate = Len(strFile) > 8
                            If blnDate Then
                                strDate = Strings.Right(strFile, 8)
                                strDate = Strings.Right(strDate, 2) & "." &
                                    Mid(strDate, 5, 2) & "." &
                                    Strings.Left(strDate, 4)
                                tmpDate = GetWinDate(strDate, blnDate)
                            End If
                            If blnDate Then strFile = Strings.Left(strFile, Len(strFile) - 8)
                        End If
                        txtSource10.Text = strFile
                    Case Else
                End Select
            End If
        End With

        WRK = CType(M03_Declar2.CloneObj(tmpW), TypeWRK)

    End Sub

    Private Sub cmdPass_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPass.Click

        Dim strText As String

        ' Does nothing without data or when VarIdx lies outside 1 to src.n, since src.PSW is read
        ' at that index.
        If Grid2D(0, 0) = "" Then Exit Sub
        If PAR.VarIdx < 1 Then Exit Sub
        If PAR.VarIdx > src.n Then Exit Sub

        strText = src.PSW(PAR.VarIdx)
        MsgBox(Msg(1505, -1) & " " & strText, MsgBoxStyle.Information, Msg(719, -1) & " " & txtGrid0.Text & ":")

    End Sub

    ''' <summary>
    ''' Checks the values in the boxes without saving them. src is reduced to a single entry, filled
    ''' from the boxes by AcceptBoxes, and checked by AreSourceColumnsOK. src is then cloned back
    ''' from the snapshot, so the grid data and the edits stay untouched.
    ''' </summary>
    Private Sub cmdCheck_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCheck.Click

        Dim SourceName As String
        Dim strError As String
        Dim SourceIdx As Integer
        Dim strTitle As String
        Dim SrcAccessible As Boolean

        strError = ""
        SourceName = txtGrid0.Text
        SourceIdx = GetSourceIdx(SourceName)

        If IsSourceOK(PAR.VarTP) Then
            SRC_Old = CType(M03_Declar2.CloneObj(src), TypeSRC)
            src.n = 1
            UpdateArrays()
            AcceptBoxes(PAR.VarTP, 1)

            strTitle = Msg(719, -1) & " """ & SourceName & """:"

            If Not AreSourceColumnsOK(1, strError, SrcAccessible) Then
                ShowError(strError, strTitle)
            Else
                ' On success, the text returned by the check is shown with the Msg(1399) line
                ' appended.
                strError = strError & vbCr & vbLf &
                           Msg(1399, -1)
                ShowInfo(strError, strTitle)
            End If

            src = CType(M03_Declar2.CloneObj(SRC_Old), TypeSRC)

        End If

    End Sub

    Private Sub cmdOraInfo_Click(sender As Object, e As EventArgs) Handles cmdOraInfo.Click

        Dim i As Int32
        Dim strTNS As String
        Dim entry As ClsOraTnsHelper.clsTnsEntry

        i = 2
        ReDim Preserve G_BrowLines(i)
        G_BrowLines(i - 2) = "File ""TNSNAMES.ORA"": Contents"
        G_BrowLines(i - 1) = New String("-", G_BrowLines(i - 2).Length)

        Dim Entries As List(Of ClsOraTnsHelper.clsTnsEntry) = ClsOraTnsHelper.GetAllEntries()
        For Each tnsEntry As ClsOraTnsHelper.clsTnsEntry In Entries
            i = i + 1
            ReDim Preserve G_BrowLines(i)
            G_BrowLines(i) = tnsEntry.ToString()
        Next

        strTNS = txtGrid1.Text
        entry = ClsOraTnsHelper.GetEntry(strTNS)

        i = i + CInt(IIf(i = 2, 3, 4))
        ReDim Preserve G_BrowLines(i)
        G_BrowLines(i - 2) = "Alias """ & strTNS & """: "
        G_BrowLines(i - 1) = New String("-", G_BrowLines(i - 2).Length)

        If Not entry Is Nothing Then
            G_BrowLines(i - 0) = entry.ToString()
        Else
            G_BrowLines(i - 0) = "Not found."
        End If

        If i > 0 Then
            Dim f As frmBrow = New frmBrow()
            Dim result As DialogResult = f.ShowDialog()
        End If

        ' The shared buffer is dropped after the dialog closes.
        G_BrowLines = New String(0) {}
        G_BrowLines = Nothing

    End Sub

    Private Sub Formats_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles optFormat0.CheckedChanged, optFormat1.CheckedChanged

        Dim i As Integer
        Dim b As Integer

        ' Skipped while code sets the options itself.
        If IgnoreClick Then Exit Sub

        i = GetOptIdx(optFormat)
        b = GetOptIdx(optBasis)

        If Not IsArrayOK(Grid2D) Then Exit Sub
        ' With data present, the chosen format is stored in the current source. Otherwise VarIdx
        ' is set to 0, so the boxes are filled for no source.
        If Grid2D(0, 0) <> "" Then
            src.FMT(PAR.VarIdx) = i
        Else
            PAR.VarIdx = 0
        End If
        FillBoxes(PAR.VarTP, PAR.VarIdx, False)
        SetControls(PAR.VarTP)
        ' If filling the boxes or setting the controls moved the basis selection to a higher
        ' index, the boxes and controls are refreshed once more for the new basis.
        If b < GetOptIdx(optBasis) Then
            FillBoxes(PAR.VarTP, PAR.VarIdx, False)
            SetControls(PAR.VarTP)
        End If

    End Sub

    Private Sub Bases_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
        optBasis0.CheckedChanged, optBasis1.CheckedChanged, optBasis2.CheckedChanged _
        , optBasis3.CheckedChanged, optBasis4.CheckedChanged, optBasis5.CheckedChanged

        Dim i As Integer
        Dim j As Integer

        If IgnoreClick Then Exit Sub
        i = GetOptIdx(optFormat)
        j = GetOptIdx(optBasis)
        If Not IsArrayOK(Grid2D) Then Exit Sub
        ' The basis is stored in the current source only when the grid has data. Without data, the
        ' boxes are refilled only when format option 1 is selected.
        If Grid2D(0, 0) <> "" Then
            src.BASIS(PAR.VarIdx) = j
            FillBoxes(PAR.VarTP, PAR.VarIdx, False)
        Else
            PAR.VarIdx = 0
            If optFormat(1).Checked Then
                FillBoxes(PAR.VarTP, PAR.VarIdx, False)
            End If
        End If
        SetControls(PAR.VarTP)
    End Sub

    Private Sub Timestamps_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
        optTimestamp0.CheckedChanged, optTimestamp1.CheckedChanged, optTimestamp2.CheckedChanged

        ' A timestamp choice only re-enables controls. It is not written into src here.
        If IgnoreClick Then Exit Sub

        SetControls(PAR.VarTP)

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click

        If PAR.VarIdx < 0 Then Exit Sub
        ' Restores the last snapshot, then syncs the options and boxes from it just as a row click
        ' does. VarIdx 0 uses entry 0 of the FMT, BASIS and STAMP arrays.
        src = CType(M03_Declar2.CloneObj(SRC_Old), TypeSRC)

        IgnoreClick = True
        optFormat(src.FMT(PAR.VarIdx)).Checked = True
        optBasis(src.BASIS(PAR.VarIdx)).Checked = True
        optTimestamp(src.STAMP(PAR.VarIdx)).Checked = True
        IgnoreClick = False

        FillBoxes(PAR.VarTP, PAR.VarIdx, True)
        SetControls(PAR.VarTP)

    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        ' Setting DialogResult closes the form when it was opened with ShowDialog.
        Me.DialogResult = Windows.Forms.DialogResult.OK

    End Sub

    Private Sub cmdNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNew.Click

        Dim strMessage As String

        Dim SourceName As String
        Dim arrSources(,) As String
        Dim SourceIdx As Integer
        Dim strTitle As String
        Dim SrcAccessible As Boolean

        strMessage = ""
        ' Empty array, which FileToArray fills with the IDs from DSOURCES.ACCDB.
        ReDim arrSources(-1, -1)

        If Not IsSourceOK(PAR.VarTP) Then Exit Sub

        GridSQL = GetSourceSQL(0, "ID")
        FileToArray(PathTo.Conf, "DSOURCES.ACCDB", GridSQL, arrSources)

        SourceName = txtGrid0.Text
        ' A non-negative index means a source with this name already exists, so saving needs a yes
        ' from the user.
        SourceIdx = GetArrayIdx(0, SourceName, arrSources, 0)
        If SourceIdx >= 0 Then
            strMessage = _
                Msg(719, -1) & " '" & SourceName & "' " & _
                Msg(426, -1)
            strMessage = strMessage & vbCr & vbLf & _
                 Msg(892, -1)
            If MsgBox(strMessage, vbQuestion + vbYesNo) <> vbYes Then
                Exit Sub
            End If
        End If

        ' Same single-entry preparation as cmdCheck_Click. src is restored from SRC_Old on every
        ' path that does not save.
        SRC_Old = CType(M03_Declar2.CloneObj(src), TypeSRC)
        src.n = 1
        UpdateArrays()
        AcceptBoxes(PAR.VarTP, 1)

        ' Entry 1 is the only one AcceptBoxes filled.
        SourceIdx = 0 + 1
        If Not AreSourceColumnsOK(SourceIdx, strMessage, SrcAccessible) Then
            strTitle = Msg(719, -1) & " """ & SourceName & """:"
            ' If the source cannot be reached, the user may save anyway. Columns missing from a
            ' reachable source abort the save.
            If Not SrcAccessible Then
                strMessage = strMessage & vbCr & vbLf & vbCr & vbLf & _
                    Msg(162, -1)
                If MsgBox(strMessage, vbQuestion + vbYesNo, strTitle) <> vbYes Then
                    src = CType(M03_Declar2.CloneObj(SRC_Old), TypeSRC)
                    Exit Sub
                End If
            Else
                strMessage = strMessage & vbCr & vbLf & vbCr & vbLf & _
                    Msg(1507, -1)
                ShowError(strMessage, strTitle)
                src = CType(M03_Declar2.CloneObj(SRC_Old), TypeSRC)
                Exit Sub
            End If
        End If

        ' After saving, all sources of the type are reloaded and the new one is found by name in
        ' src.ID. The grid row VarIdx - 1 is then selected.
        SaveSourceNew(PAR.VarTP, 1)
        ReadSources(PAR.VarTP, "")
        PAR.VarIdx = GetVectorIdx(1, SourceName, src.ID)
        FillGrid(PAR.VarTP, PAR.VarIdx - 1)
        FillBoxes(PAR.VarTP, PAR.VarIdx, True)
        With dbgSource
            .Rows(PAR.VarIdx - 1).Cells(0).Selected = True
        End With
        SetControls(PAR.VarTP)

        ' A new snapshot, so Cancel returns to the saved state rather than the state before
        ' saving.
        SRC_Old = CType(M03_Declar2.CloneObj(src), TypeSRC)

    End Sub

End Class
End Namespace
