' A dialog that repoints imported data: the user picks an old and a new data source through the
' frmSelec picker, and can also pick an Excel workbook, a sheet and two columns. Loading closes
' any Excel session and opens a new one in G_Excel, and closing the form quits it. SetControls
' runs after every choice and decides whether OK is enabled. On OK, the filled fields decide which
' update routine runs. BDT is snapshotted first and put back if that routine does not return 0.
Namespace Torlafen.Net
Public Class frmImpST

    Private L_Activated As Boolean
    ''' <summary>
    ''' Folder and base name of the chosen workbook, set by cmdPath_Click and read when the sheet
    ''' changes and on OK; both are blank until a file is picked.
    ''' </summary>
    Private L_BookPath As String
    Private L_JustBook As String


    Private Sub frmImpST_Load(sender As Object, e As EventArgs) Handles Me.Load
        'INIZIALIZZAZIONI
        '   FONT    '
        CursorWait2Current()
        ' L_Activated stays False until initialization finishes, and is set True below.
        L_Activated = False

        Me.Font = GetFontObj(Me.Font, CFG.Charset, CFG.FName, 0)  '   Imposta il Font del form    '
        FrmChanged = False                                  '   Inizializza il flag che indica la modifica del form    '
        txtOldSource.Text = ""
        txtNewSource.Text = ""
        txtFile.Text = ""
        cboSheet.Items.Clear()
        cboOldColumn.Items.Clear()
        cboNewColumn.Items.Clear()
        '   Apre connessione a EXCEL    '
        QuitExcel()
        ' Any earlier Excel session is closed before a new one is created into G_Excel, so only
        ' the session this form opens is live while it runs.
        CreateExcel(G_Excel, "")

        SetHelpID(Me, 111)

        '   Compila i campi del form    '
        SetControls()
        DescForm()

        L_Activated = True
        Me.CenterToParent()     '   Mette il form al centro della pagina contenitore    '
        CursorDefault2Current()                    '   Rende normale il puntatore del mouse    '

        ' The legacy Err object is checked after setup; a nonzero error number beeps and makes the
        ' dialog return Cancel.
        G_LoadErr = (Err.Number <> 0)
        If G_LoadErr Then
            ErrBeep()
            Me.DialogResult = DialogResult.Cancel
        End If
        ' If CreateExcel left G_Excel empty, an error is shown and the dialog is cancelled, since
        ' the workbook features depend on it.
        If IsNothing(G_Excel) Then
            ShowError(Msg(802, -1), GetTaskCapt(False, True))
            Me.DialogResult = DialogResult.Cancel
        End If

    End Sub

    Private Sub frmImpST_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        QuitExcel()

    End Sub

    '----------------------------------------------------------------------------------
    '   COMANDI DI CONTROLLO DEL FORM SUL TOOLBAR    '
    '----------------------------------------------------------------------------------
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        '   ACTIONS: OK (eXit)  '
        Dim ok As Boolean
        Dim DstIdx1 As Integer
        Dim DstIdx2 As Integer

        Dim SavedBDT As TypeBDT = Nothing
        Dim MisTagNm() As String = {}

        CursorWait2Current()
        ' Snapshot of BDT taken before any update, so a failed update can restore it at the end.
        SavedBDT = CloneObj(BDT)
        ' Branch choice: old source plus file runs the full parameter update, which also passes
        ' the new source and column choices; old source alone only replaces the source; file alone
        ' only updates tags. For example, Old="A", New="B" and no file takes the second branch.
        If txtOldSource.Text <> "" And txtFile.Text <> "" Then
            ok = (UpdateImportParams(WRK.Path, WRK.JustName, txtOldSource.Text, txtNewSource.Text, L_BookPath, L_JustBook, cboSheet.Text, cboOldColumn.Text, cboNewColumn.Text, MisTagNm) = 0)
        ElseIf txtOldSource.Text <> "" Then

            ok = (UpdateImportSource(WRK.Path, WRK.JustName, txtOldSource.Text, txtNewSource.Text) = 0)

        ElseIf txtFile.Text <> "" Then
            '   Updating tags
            ErrBeep()
            ' In this branch txtOldSource is empty, so the update receives an empty old source.
            ok = (UpdateImportTags(WRK.Path, WRK.JustName, txtOldSource.Text, L_BookPath, L_JustBook, cboSheet.Text, cboOldColumn.Text, cboNewColumn.Text) = 0)

        End If

        If SRC.n = 0 Then ReadSources("", "") ' Solo alla prima chiamata

        ' Both source texts are looked up in SRC.ID; if they resolve to different indexes the form
        ' is marked changed. Two equal or both-empty texts give the same index, so FrmChanged is
        ' left as it is.
        DstIdx1 = GetVectorIdx(1, txtOldSource.Text, SRC.ID)    '   Original index
        DstIdx2 = GetVectorIdx(1, txtNewSource.Text, SRC.ID)    '   New location

        If DstIdx1 <> DstIdx2 Then FrmChanged = True

        CursorDefault2Current()
        If ok Then ShowInfo(Msg(2071, -1), GetTaskCapt(False, True))  '   Setup has been successfully updated ...
        If Not ok Then


            ShowError(Msg(1163, -1) + vbCrLf + Msg(422, -1), GetTaskCapt(False, True))  '   Updating has been cancelled ...
            ' On failure BDT is rebuilt from the snapshot taken before the update.
            BDT = DirectCast(CloneObj(SavedBDT), TypeBDT)

        End If

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        '   ACTIONS: CANCEL (eXit)  '
        DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub
    Private Sub cmdHelp_Click(sender As Object, e As EventArgs) Handles cmdHelp.Click
        '   ACTIONS: HELP   '
        ShowHelpByID(Me, Me.Tag.ToString())
    End Sub


    Private Sub cmdOldSource_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOldSource.Click
        Dim Risp As DialogResult

        '   Azzera le variabili della DB grid   '
        SEL.DstTP = "TDS"
        SEL.SelID = txtOldSource.Text

        Dim DSform As New frmSelec
        Risp = DSform.ShowDialog()
        DSform.Dispose()

        ' A cancelled picker leaves the textbox unchanged; otherwise the ID the picker wrote back
        ' to SEL.SelID is used.
        If Risp = DialogResult.Cancel Then Exit Sub

        txtOldSource.Text = SEL.SelID
        SetControls()

    End Sub

    Private Sub cmdNewSource_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdNewSource.Click
        Dim Risp As DialogResult

        '   Azzera le variabili della DB grid   '

        SEL.DstTP = "DS"
        SEL.SelID = txtNewSource.Text

        Dim DSform As New frmSelec
        Risp = DSform.ShowDialog()
        DSform.Dispose()

        If Risp = DialogResult.Cancel Then Exit Sub

        txtNewSource.Text = SEL.SelID
        SetControls()

    End Sub
    Private Sub cmdPath_Click(sender As Object, e As EventArgs) Handles cmdPath.Click

        Dim path As String
        Dim justfname As String

        ' The workbook fields are cleared before the dialog opens, so a cancelled or empty
        ' selection leaves them blank.
        L_BookPath = ""
        L_JustBook = ""

        '----------------------------------------------------------------------------------------------
        Dim titolo As String = Msg(2063, -1) ' Select an Excel file
        Dim tipi As String = "*.XLS"
        Dim PathIniz As String = SlashAddition(PathTo.Data)

        Dim d As New OpenFileDialog
        With d
            .Title = titolo + " [" + tipi + "]"
            .Filter = "Files (" + tipi + ") |" + tipi
            .InitialDirectory = PathIniz
            .Multiselect = False
        End With

        Dim selectedFile = d.ShowDialog
        If selectedFile = DialogResult.OK Then

            Dim s = d.FileName

            If s <> "" Then
                path = Trim(IO.Path.GetDirectoryName(d.FileName))

                If path <> "" Then
                    justfname = Trim(IO.Path.GetFileName(d.FileName))
                    If justfname <> "" Then
                        L_BookPath = SlashAddition(path)
                        L_JustBook = Trim(IO.Path.GetFileNameWithoutExtension(d.FileName))
                        ' Rebuilds the full name upper-cased with a ".XLS" extension, whatever
                        ' extension was picked: folder "c:\data" and file "book.xlsx" give a name
                        ' ending in "BOOK.XLS".
                        PathIniz = UCase(L_BookPath + L_JustBook + ".XLS")

                        txtFile.Text = PathIniz

                        MessBar(Me, Msg(1947, -1) + " ...", 4)
                        ' Sheet names are read from that workbook, sorted and loaded; the status
                        ' bar message shows while they are read.
                        Dim CurSheets = GetSheetVector(PathIniz)
                        cboSheet.Items.Clear()
                        If Not IsNothing(CurSheets) Then
                            SortAndOrderVector(0, CurSheets)
                            AddVectorItems(cboSheet, CurSheets)
                        End If

                        MessBar(Me, "", 4)
                        ' Selection and column lists are reset for the new workbook. A single
                        ' sheet is selected automatically, which raises SelectedIndexChanged and
                        ' loads its columns.
                        cboSheet.SelectedIndex = -1
                        cboOldColumn.Items.Clear()
                        cboNewColumn.Items.Clear()
                        If cboSheet.Items.Count = 1 Then
                            cboSheet.SelectedIndex = 0
                        End If

                    End If

                End If

            End If
        End If
        SetControls()

    End Sub

    Private Sub cboSheet_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboSheet.SelectedIndexChanged

        Dim ColNames() As String = Nothing

        ' Column names come from the selected sheet; nothing is added if none are returned or the
        ' first name is blank. The same names fill both column lists.
        ReadColNamesFromExcel(L_BookPath, L_JustBook, cboSheet.Text, ColNames)
        If IsNothing(ColNames) Then Exit Sub
        If ([Trim](ColNames(0)) = "") Then Exit Sub

        AddVectorItems(cboOldColumn, ColNames)
        AddVectorItems(cboNewColumn, ColNames)

        SetControls()
    End Sub
    Private Sub cboSheet_Click(sender As Object, e As EventArgs) Handles cboSheet.Click

    End Sub

    Private Sub cboOldColumn_Click(sender As Object, e As EventArgs) Handles cboOldColumn.Click

        SetControls()

    End Sub

    Private Sub cboOldColumn_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboOldColumn.SelectedIndexChanged

    End Sub


    Private Sub cboNewColumn_Click(sender As Object, e As EventArgs) Handles cboNewColumn.Click
        SetControls()
    End Sub


    Private Sub cboNewColumn_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboNewColumn.SelectedIndexChanged

    End Sub

    '----------------------------------------------------------------------------------
    '   FUNZIONI DI VALIDAZIONE DEI CONTROLLI   '
    '----------------------------------------------------------------------------------
    Private Sub txtOldSource_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtOldSource.KeyPress
        '   I caratteri inseriti non devono essere validi   '
        '   (solo scelta da DATASOURCE)     '
        ErrBeep()
        ' Setting KeyChar to Chr(0) swallows the keystroke, so this box can only be filled through
        ' the picker.
        e.KeyChar = Chr(0)
    End Sub
    Private Sub txtOldSource_TextChanged(sender As Object, e As EventArgs) Handles txtOldSource.TextChanged

    End Sub

    Private Sub txtNewSource_TextChanged(sender As Object, e As EventArgs) Handles txtNewSource.TextChanged

    End Sub
    Private Sub txtNewSource_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtNewSource.KeyPress
        '   I caratteri inseriti non devono essere validi   '
        ErrBeep()
        ' Typed keys are discarded here too; the new source comes only from the picker.
        e.KeyChar = Chr(0)

    End Sub
    Private Sub txtFile_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtFile.KeyPress
        '   I caratteri inseriti non devono essere validi   '
        ErrBeep()
        ' Typed keys are discarded; the path is filled only by the file dialog.
        e.KeyChar = Chr(0)

    End Sub
    Private Sub txtFile_TextChanged(sender As Object, e As EventArgs) Handles txtFile.TextChanged

    End Sub
    '----------------------------------------------------------------------------------
    '   FUNZIONI GENERICHE AL FORM  '
    '----------------------------------------------------------------------------------
    Public Sub DescForm()

        '   FORM CAPT   '
        Me.Text = GetTaskCapt(False, True) + " [" + Msg(2066, -1) + "]"
        '   LABELS  '
        lblTitle.Text = Msg(72, -1)
        ' Every caption is a localized message fetched by number through Msg.
        lblOldSource.Text = Msg(2064, -1)
        lblNewSource.Text = Msg(2065, -1)
        lblTitle2.Text = Msg(2067, -1)
        lblFile.Text = Msg(1283, -1)
        lblSheet.Text = Msg(1918, -1)
        lblblOldColumn.Text = Msg(1565, -1) + " - " + LCase(Msg(2068, -1))
        lblNewColumn.Text = Msg(1565, -1) + " - " + LCase(Msg(2069, -1))

        '   TOOLBARS    '
        lblOK.Text = Msg(616, -1).Replace("&", "")
        lblCancel.Text = Msg(619, -1).Replace("&", "")
        lblHelp.Text = Msg(643, -1).Replace("&", "")

    End Sub

    ''' <summary>
    ''' OK is enabled when both sources are set. Otherwise it needs a file, a sheet and both
    ''' columns, and then also an old source. For example, file, sheet and columns with no old
    ''' source leave OK disabled.
    ''' </summary>
    Public Sub SetControls()


        cmdOK.Enabled = False

        If txtOldSource.Text <> "" And txtNewSource.Text <> "" Then
            '   Updating  source
            cmdOK.Enabled = True
            Exit Sub
        End If


        If txtFile.Text <> "" Then
            '   If no sheet, exit
            If cboSheet.Text = "" Then
                Exit Sub
            End If
            If cboOldColumn.Text = "" Then
                Exit Sub
            End If
            If cboNewColumn.Text = "" Then
                Exit Sub
            End If
        Else
            Exit Sub
        End If

        cmdOK.Enabled = (txtOldSource.Text <> "")

    End Sub

    Protected Overrides Function ProcessDialogKey(keyData As Keys) As Boolean

        ' Esc and F1 trigger the Cancel and Help buttons; the key is then still passed to the base
        ' handler.
        If keyData = Keys.Escape Then
            cmdCancel.PerformClick()

        ElseIf keyData = System.Windows.Forms.Keys.F1 Then
            cmdHelp.PerformClick()
        End If

        Return MyBase.ProcessDialogKey(keyData)
    End Function

End Class
End Namespace
