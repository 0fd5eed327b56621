Namespace Torlafen.Net
Public Class frmUsers
    'Declarations
    Dim filePath As String = PathTo.User & "RUSERS.XML"
    Dim messTitle As String = "Saving user's chararacteristics"
    ''' <summary>
    ''' Index of the selected grid row, or -1 when none is known. FillEditArea and cell clicks set
    ''' it, and Load uses it to reselect the row after the first fill.
    ''' </summary>
    Dim rowIndex As Integer = -1

    Private Sub frmUsers_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        'Initialize
        Me.Text = "RECON: " & Msg(1476, -1) & " (RUSERS.XML)"
        ' Each language entry starts with its digit code. IsEditAreaOK keeps only that first
        ' character, and FillEditArea finds the entry by the stored LNG value as a prefix.
        ComboBox3.Items.Clear()
        ComboBox3.Items.Add("0 (English)")
        ComboBox3.Items.Add("1 (Czech)")
        ComboBox3.Items.Add("2 (German)")
        ComboBox3.Items.Add("3 (Spanish)")

        ' The rights list holds only the codes 1, 3, 5 and 7. IsEditAreaOK reads the first
        ' character of the chosen text as the rank, and FillEditArea finds entries by the RNK
        ' value as a prefix.
        ComboBox4.Items.Clear()
        ComboBox4.Items.Add(GetRightDesc("1"))
        ComboBox4.Items.Add(GetRightDesc("3"))
        ComboBox4.Items.Add(GetRightDesc("5"))
        ComboBox4.Items.Add(GetRightDesc("7"))


        'Control Security administrator
        If IsWholeAdminSaved() Then
        End If

        ' The grid must be bound before FillEditArea can copy its current row. FillEditArea also
        ' sets rowIndex, so the reselection below runs only when the file produced rows.
        FillGrid()
        FillEditArea()
        If rowIndex >= 0 Then
            DataGridView1.CurrentCell = DataGridView1.Rows(rowIndex).Cells(0)
            DataGridView1.Rows(rowIndex).Cells(0).Selected = True
        End If

        Call DescForm()
    End Sub

    Private Sub frmUsers_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' Keeps the form at least 560 by 400 so the edit row and grid columns that ResizeGrid
        ' scales stay usable.
        If Me.Width < 560 Then Me.Width = 560
        If Me.Height < 400 Then Me.Height = 400

        ResizeGrid()
    End Sub
    Private Sub frmUsers_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd
        ResizeGrid()
    End Sub

    Private Sub dgvUsers_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellClick
        Dim strValue As String = ""

        Try
            ' rowIndex is set before anything can fail. A click on the column header gives
            ' RowIndex -1, so the indexing throws and the empty Catch drops it. FillEditArea then
            ' reads the grid's current row and resets rowIndex.
            rowIndex = e.RowIndex
            strValue = DataGridView1.CurrentRow.Cells(e.ColumnIndex).Value
            DataGridView1.Rows(e.RowIndex).Selected = True
            'Remove highlight from the selected cell
            DataGridView1.CurrentRow.Cells(e.ColumnIndex).Selected = False
        Catch
        End Try

        FillEditArea()
    End Sub

    Private Sub DropButton107_Click(sender As Object, e As EventArgs) Handles DropButton107.Click
        If DataGridView1.Rows.Count = 0 Then Exit Sub
        ' PSW is the hidden column holding the encoded password. It is decoded with mode "D" and
        ' shown in the drop-down item that has DownTextBox1's name.
        Dim strPas As String = DataGridView1.CurrentRow.Cells("PSW").Value

        DropButton107.DropDownItems(DownTextBox1.Name).Text = GetCodedBF("BLOWFISH_KEY_PLACEHOLDER", strPas, "D")

    End Sub
    Private Sub DownTextBox1_Click(sender As Object, e As EventArgs) Handles DownTextBox1.Click

    End Sub
    Private Sub DownMenuItem1_Click(sender As Object, e As EventArgs) Handles DownMenuItem1.Click

    End Sub

    ''' <summary>
    ''' Puts the current user's ID into DownTextBox2. DownMenuItem2 then encodes whatever that box
    ''' holds as the new password.
    ''' </summary>
    Private Sub DropButton108_Click(sender As Object, e As EventArgs) Handles DropButton108.Click
        If DataGridView1.Rows.Count = 0 Then Exit Sub
        Dim strId As String = CStr(DataGridView1.CurrentRow.Cells("ID").Value).Trim
        If strId = "" Then Exit Sub
        DownTextBox2.Text = strId
    End Sub
    Private Sub Button114_Click(sender As Object, e As EventArgs)
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        ' Whitespace keys are replaced by Chr(0) so they are not typed, and other keys are
        ' upper-cased. Enter counts as whitespace, so it types nothing, but the KeyUp handlers
        ' below still move focus with it.
        If e.KeyChar.ToString.Trim = "" Then e.KeyChar = ChrW(0)
        e.KeyChar = e.KeyChar.ToString.ToUpper
    End Sub
    Private Sub DownMenuItem2_Click(sender As Object, e As EventArgs) Handles DownMenuItem2.Click
        ' Upper-cased like the IDs from TextBox1, because the default passwords made in FillGrid
        ' come from the ID.
        Dim strNewPass As String = DownTextBox2.Text.Trim.ToUpper
        If strNewPass = "" Then Exit Sub

        Dim strEncodedPass As String = GetCodedBF("BLOWFISH_KEY_PLACEHOLDER", strNewPass, "E")
        ' Only the bound row in dsUsers changes here. The value reaches the file when cmdSave runs
        ' UpdateRecord, which copies this cell into USR.Pass. A reload through FillGrid before
        ' that drops the change.
        DataGridView1.CurrentRow.Cells("PSW").Value = strEncodedPass
    End Sub

    Private Sub DownTextBox2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles DownTextBox2.KeyPress
        If e.KeyChar.ToString.Trim = "" Then e.KeyChar = ChrW(0)
    End Sub
    Private Sub TextBox1_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyUp
        ' Enter moves focus in a loop: TextBox1, TextBox2, ComboBox3, ComboBox4, then back to
        ' TextBox1.
        If e.KeyCode = Keys.Enter Then TextBox2.Focus()
    End Sub
    Private Sub TextBox2_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox2.KeyUp
        If e.KeyCode = Keys.Enter Then ComboBox3.Focus()
    End Sub
    Private Sub ComboBox3_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ComboBox3.KeyUp
        If e.KeyCode = Keys.Enter Then ComboBox4.Focus()
    End Sub
    Private Sub ComboBox4_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ComboBox4.KeyUp
        If e.KeyCode = Keys.Enter Then TextBox1.Focus()
    End Sub

    Sub FillGrid()
        CursorWait2Current()
        DataGridView1.Enabled = False
        ' Clearing first makes ReadXml replace the rows rather than append to them.
        dsUsers.Clear()
        dsUsers.ReadXml(filePath)

        Dim dr As DataRow
        For Each dr In dsUsers.Tables(0).Rows
            Dim strUsr As String = CStr(dr.Item("ID"))
            Dim strFullName As String = CStr(dr.Item("DSC"))
            Dim strLang As String = CStr(dr.Item("LNG"))
            Dim strRank As String = CStr(dr.Item("RNK"))
            Dim strPass As String = dr.Item("PSW").ToString

            ' When a row has no password, or its password decodes to empty, the row gets rank "1"
            ' and a password made of the ID's first six characters, trimmed. For example
            ' "ADMINISTRATOR" gives "ADMINI" and "BOB" gives "BOB". The repair is made only in
            ' dsUsers, not in the file.
            Dim strDecrPass As String = GetCodedBF("BLOWFISH_KEY_PLACEHOLDER", strPass, "D").Trim
            If strPass = "" OrElse strDecrPass = "" Then
                dr.Item("RNK") = "1"
                strDecrPass = (strUsr & New String(" "c, 6)).Substring(0, 6).Trim
                Dim strEnrPass As String = GetCodedBF("BLOWFISH_KEY_PLACEHOLDER", strDecrPass, "E").Trim
                dr.Item("PSW") = strEnrPass
            End If
        Next

        'Empty value is not allowed in Field ID
        'Duplicite value is not allowed in Field ID
        'Do not check whether the file contains any duplicite records
        'Because if the file does not contain any duplicite records
        'than adding a new record to the file could not create duplicite record
        dsUsers.Tables(0).Columns("ID").Unique = True
        ' These constraints are set after loading. From here on, grid edits that give a row an
        ' empty or repeated ID are rejected by the table.
        dsUsers.Tables(0).Columns("ID").AllowDBNull = False

        DataGridView1.DataSource = dsUsers
        ' "User" has to be the table name read from the XML, or the grid binds no rows.
        DataGridView1.DataMember = "User"
        'Output
        DataGridView1.Columns("PSW").Visible = False

        ' ResizeGrid and DescribeGrid run after binding because the grid's columns exist only
        ' then.
        DataGridView1.Enabled = True
        CursorDefault2Current()

        ResizeGrid()
        DescribeGrid()
    End Sub
    Sub FillEditArea()
        ' Without rows there is no current row to copy, so the edit controls keep their old
        ' contents.
        If DataGridView1.RowCount = 0 Then Exit Sub
        rowIndex = DataGridView1.CurrentRow.Index
        DataGridView1.Rows(rowIndex).Selected = True
        ' Works on the underlying DataRow, whose item 0 is ID and item 1 is DSC.
        Dim dr As DataRow = CType(DataGridView1.CurrentRow.DataBoundItem, DataRowView).Row
        TextBox1.Text = dr.Item(0).ToString
        TextBox2.Text = dr.Item(1).ToString
        ' FindString matches by prefix and ignores case, so LNG "2" finds "2 (German)". An unknown
        ' code gives -1, which falls back to the first entry.
        Dim lngLng As Integer = Me.ComboBox3.FindString(dr.Item("LNG").ToString)
        Dim lngRnk As Integer = Me.ComboBox4.FindString(dr.Item("RNK").ToString)
        If lngLng < 0 Then lngLng = 0
        If lngRnk < 0 Then lngRnk = 0
        ComboBox3.SelectedIndex = lngLng
        ComboBox4.SelectedIndex = lngRnk
    End Sub

    Sub AddRecord()
        Dim strUsr As String = ""
        Dim strFullName As String = ""
        Dim strLang As String = ""
        Dim strRank As String = ""
        ' IsEditAreaOK returns the four validated values through its ByRef arguments.
        If Not IsEditAreaOK(strUsr, strFullName, strLang, strRank) Then Exit Sub
        Dim strMess As String
        If IsUserPresent(strUsr) Then
            strMess = "User's ID " & strUsr & " already exists." & vbCrLf
            strMess = strMess & "Overwrite this user ?"""
            If MsgBox(strMess, MsgBoxStyle.Question + MsgBoxStyle.YesNo, messTitle) <> MsgBoxResult.Yes Then Exit Sub
        End If

        ' USR is filled with the edited user because IsWholeUserSaved takes a TypeUsr. A clone
        ' taken before and restored after leaves USR as it was.
        Dim tmpUSR As New TypeUsr
        tmpUSR = CType(CloneObj(USR), TypeUsr)
        USR.ID = strUsr
        USR.Desc = strFullName
        ' Val turns the one-digit code into a number, so "3" becomes 3.
        USR.Lang = Val(strLang)
        USR.Rank = strRank
        ' A new or overwritten user gets the whole ID as the password, encoded with mode "E". This
        ' is not cut to six characters as in FillGrid.
        Dim strPass As String = GetCodedBF("BLOWFISH_KEY_PLACEHOLDER", strUsr, "E")
        USR.Pass = strPass
        If Not IsWholeUserSaved(PathTo.User & "RUSERS.XML", USR) Then
        End If
        USR = CType(CloneObj(tmpUSR), TypeUsr)
    End Sub
    Sub UpdateRecord()
        Dim strUsr As String = ""
        Dim strFullName As String = ""
        Dim strLang As String = ""
        Dim strRank As String = ""
        If Not IsEditAreaOK(strUsr, strFullName, strLang, strRank) Then Exit Sub

        ' The original ID and encoded password are read from the grid before any file change. This
        ' keeps a password set through DownMenuItem2.
        Dim strUsrOrig As String = DataGridView1.CurrentRow.Cells("ID").Value.ToString
        Dim strPassOrig As String = DataGridView1.CurrentRow.Cells("PSW").Value.ToString

        ' When the ID changed and the new ID is free, the stored record is renamed after
        ' confirmation. When the new ID is taken, the original record is deleted and the save
        ' below goes to the existing ID.
        If strUsr <> strUsrOrig Then
            'Changing ID
            If Not IsUserPresent(strUsr) Then
                Dim strMess As String
                strMess = "User's ID changed from '" & strUsrOrig & "' to '" & strUsr & "'." & vbCrLf
                strMess = strMess & "Accept new ID ?"""
                If MsgBox(strMess, MsgBoxStyle.Question + MsgBoxStyle.YesNo, messTitle) <> MsgBoxResult.Yes Then Exit Sub
                If Not IsUserParSaved2(strUsrOrig, "ID", strUsr) Then Exit Sub
                'Changing ID
            Else
                Dim strMess As String
                strMess = "User's ID " & strUsr & " already exists." & vbCrLf
                strMess = strMess & "Update this user ?"""
                If MsgBox(strMess, MsgBoxStyle.Question + MsgBoxStyle.YesNo, messTitle) <> MsgBoxResult.Yes Then Exit Sub
                If Not IsWholeUserDeleted(strUsrOrig, False) Then Exit Sub
            End If
        End If

        Dim tmpUSR As New TypeUsr
        tmpUSR = CType(CloneObj(USR), TypeUsr)
        USR.ID = strUsr
        USR.Desc = strFullName
        USR.Lang = Val(strLang)
        USR.Rank = strRank
        USR.Pass = strPassOrig
        If Not IsWholeUserSaved(PathTo.User & "RUSERS.XML", USR) Then
        End If
        USR = CType(CloneObj(tmpUSR), TypeUsr)
    End Sub
    ''' <summary>
    ''' Fails only on an empty ID. Language and rights always get a value, so a combo with blank
    ''' text falls back to a default instead of blocking the save.
    ''' </summary>
    Function IsEditAreaOK(ByRef strUsr As String, ByRef strFullName As String, ByRef strLang As String, ByRef strRank As String) As Boolean
        'Input ID of user
        strUsr = TextBox1.Text.Trim.ToUpper
        If strUsr = "" Then
            MsgBox("Missing user's ID !", MsgBoxStyle.Exclamation, messTitle)
            Return False
        End If

        'Input full name of user
        strFullName = TextBox2.Text.Trim

        'Take language part from combobox3.text
        'Example combo text = "0 (English)", the substring(0,1) is "0"
        strLang = Microsoft.VisualBasic.Strings.Left(ComboBox3.Text.Trim, 1)
        ' With blank combo text, the language of the user currently held in USR is used.
        If strLang = "" Then
            'Set default language
            strLang = USR.Lang.ToString
        End If

        'Take rights part from combobox4.text
        strRank = Microsoft.VisualBasic.Strings.Left(ComboBox4.Text.Trim, 1)
        ' Blank rights text falls back to rank "1", the same rank FillGrid gives rows it repairs.
        If strRank = "" Then
            'Set default rights
            strRank = "1"
        End If

        Return True
    End Function
    Sub ResizeGrid()

        If DataGridView1.Columns.Count = 0 Then Exit Sub
        ' The edit row takes 99% of the grid width, split 20/40/20/20 across the four controls.
        ' The grid columns copy these widths so each box sits above its column. For a grid 800
        ' wide, 792 gives 158, 317, 158 and 158.
        Dim lngWidth As Integer = DataGridView1.Width * 0.99
        TextBox1.Left = DataGridView1.Left
        TextBox1.Width = lngWidth * 0.2

        TextBox2.Left = TextBox1.Left + TextBox1.Width
        TextBox2.Width = lngWidth * 0.4

        ComboBox3.Left = TextBox2.Left + TextBox2.Width
        ComboBox3.Width = lngWidth * 0.2

        ComboBox4.Left = ComboBox3.Left + ComboBox3.Width
        ComboBox4.Width = lngWidth * 0.2

        ' Hiding row headers makes column 0 start at the grid's left edge, where TextBox1 is
        ' placed.
        DataGridView1.RowHeadersVisible = False
        DataGridView1.Columns(0).Width = TextBox1.Width
        DataGridView1.Columns(1).Width = TextBox2.Width
        DataGridView1.Columns(2).Width = ComboBox3.Width
        DataGridView1.Columns(3).Width = ComboBox4.Width

    End Sub
    Sub DescribeGrid()
        ' These captions are also the column headers that cmdExcel exports.
        DataGridView1.Columns(0).HeaderText = "ID"
        DataGridView1.Columns(1).HeaderText = "Full name"
        DataGridView1.Columns(2).HeaderText = "Language"
        DataGridView1.Columns(3).HeaderText = "Rights"
    End Sub
    Sub UpdateGrid()
        ' The index and row count are stored before the reload. After deleting the last of 5 rows,
        ' index 4 is clamped to 3. After an add makes the count grow, the new last row is
        ' selected.
        Dim lngIndex As Integer = DataGridView1.CurrentRow.Index
        Dim lngCount As Integer = DataGridView1.Rows.Count
        ' Clears the old selection so the reload does not leave two highlighted rows.
        DataGridView1.Rows(0).Selected = False
        DataGridView1.Rows(lngIndex).Selected = False
        FillGrid()
        If DataGridView1.Rows.Count = 0 Then Exit Sub
        If lngIndex > DataGridView1.Rows.Count - 1 Then lngIndex = DataGridView1.Rows.Count - 1
        If DataGridView1.Rows.Count > lngCount Then lngIndex = DataGridView1.Rows.Count - 1
        DataGridView1.CurrentCell = DataGridView1.Rows(lngIndex).Cells(0)
        DataGridView1.Rows(lngIndex).Selected = True
    End Sub
    Sub SetControls()
        Dim lngRank As Integer
        lngRank = CInt(0 & USR.Rank)
    End Sub

    Private Sub cmdNew_Click(sender As Object, e As System.EventArgs) Handles cmdNew.Click
        ' The grid is reloaded from the file, so the saved state is shown rather than the
        ' in-memory edits.
        AddRecord()
        UpdateGrid()
    End Sub
    Private Sub cmdSave_Click(sender As Object, e As System.EventArgs) Handles cmdSave.Click
        UpdateRecord()
        UpdateGrid()
    End Sub
    Private Sub cmdDelete_Click(sender As Object, e As System.EventArgs) Handles cmdDelete.Click
        If DataGridView1.Rows.Count = 0 Then Exit Sub
        Dim strUsr As String = DataGridView1.CurrentRow.Cells("ID").Value
        ' The grid is reloaded only if the delete reports success.
        If Not IsWholeUserDeleted(strUsr, True) Then Exit Sub
        UpdateGrid()
    End Sub
    Private Sub cmdExcel_Click(sender As Object, e As System.EventArgs) Handles cmdExcel.Click
        Dim i As Integer
        Dim strHead As String = Msg(1477, 0)
        Dim strSheet As String = "Users"

        'Preparation for sending to Excel
        Dim lngRows As Integer = DataGridView1.Rows.Count
        Dim lngCols As Integer = 4
        ' Headers and formats are indexed from 1. Slots 1 to 4 hold the four grid columns with the
        ' "@" text format, and slot 0 stays empty.
        Dim strHeaders(lngCols) As String
        Dim strFormats(lngCols) As String
        For i = 1 To UBound(strFormats)
            strHeaders(i) = DataGridView1.Columns.Item(i - 1).HeaderText
            strFormats(i) = "@"
        Next
        ' The first four grid columns are copied as text, one array row per grid row.
        ' GetTranspArray's result, stored in G_Exc.Arr, is what SaveExcelSheets receives.
        Dim arrSheet(lngRows - 1, lngCols - 1) As String
        For i = 0 To lngRows - 1
            For u As Integer = 0 To 3
                arrSheet(i, u) = DataGridView1.Rows(i).Cells(u).Value.ToString
            Next
        Next

        'Send to Excel
        G_Exc.Arr = GetTranspArray(arrSheet)
        PrepareExcelPath("PRINT")
        SaveExcelSheets(Me, {strHead}, {strSheet}, {strHeaders}, {strFormats}, {G_Exc.Arr}, 7)
    End Sub
    Private Sub cmdHelp_Click(sender As Object, e As System.EventArgs) Handles cmdHelp.Click
        ShowHelpByID(Me, Me.Tag.ToString)
    End Sub
    Private Sub cmdOK_Click(sender As Object, e As System.EventArgs) Handles cmdOK.Click
        ' Setting DialogResult closes the form when it is shown modally.
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel

    End Sub
    ''' <summary>
    ''' Called at the end of Load. It sets the button captions from the message table and the help
    ''' ID 72.
    ''' </summary>
    Sub DescForm()
        cmdNew.Text = Msg(1382, 0)
        cmdSave.Text = Msg(624, 0)
        cmdDelete.Text = Msg(621, 0)
        cmdHelp.Text = Msg(643, 0)
        cmdOK.Text = Msg(183, 0)
        cmdExcel.Text = "Excel"
        SetHelpID(Me, 72)
    End Sub

End Class
End Namespace
