' Lets the user browse the documents folder (PathTo.Docs), filter its files by extension with
' radio buttons, and open the chosen file. Load checks the folder, then checks the second radio
' button; that fires CheckedChanged, which refills List1 through NaplnListBox and enables Show
' through NastavButtony. Show, double-click and Enter all go through cmdOK_Click. L_DocExt holds
' the current filter between calls.
Namespace Torlafen.Net
Public Class frmDocs
    Dim L_DocExt As String
    Dim L_DocName As String
    Dim Option2() As RadioButton
    ' ------------------------------------------------------------
    '   FORM :  frmDocs - Prehled dostupnych dokumentu
    '   BAS  :  Base76
    ' ------------------------------------------------------------
    '
    Private Sub frmDocs_Load(ByVal sender As Object, e As System.EventArgs) Handles MyBase.Load
        On Error GoTo Error_Renamed
        '
        Call CursorWait2Current()
        ' Only the second array element is checked below, so the initial listing is filtered to
        ' PDF files.
        Font = GetFontObj(Font, CFG.Charset, CFG.FName, 0)
        '
        Option2 = New RadioButton() {Option20, Option21, Option22, Option23, Option24, Option25, Option26}
        '
        ' zjisteni, zda existuje cesta na dokumenty
        If CreatePath(PathTo.Docs) = False Then
            Call CursorDefault2Current()
            DialogResult = Windows.Forms.DialogResult.Cancel
            Exit Sub
        End If
        '
        Option2(1).Checked = True
        List1.TabIndex = 1
        If List1.Items.Count > 0 Then
            List1.SelectedIndex = 0
        End If
        Call DescForm()
        Call SetHelpID(Me, 108)
        '
Error_Renamed:
        Call CursorDefault2Current()
        ' The success path also falls through into this label. There Err.Number is 0, so G_LoadErr
        ' becomes False.
        G_LoadErr = (Err.Number <> 0)
        If G_LoadErr Then
            Call ErrBeep()
            DialogResult = Windows.Forms.DialogResult.Cancel
        End If
    End Sub
    '
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Command1.Click
        '
        On Error GoTo Error_Renamed
        ' If nothing is selected, SelectedIndex is -1 and the lookup raises an error. Control then
        ' jumps to the label, which beeps.
        L_DocName = List1.Items(List1.SelectedIndex).ToString
        If L_DocName <> "" Then
            Call CursorWait2Current()
            ' The name is appended directly to PathTo.Docs with no separator added. Process.Start
            ' then opens the file with the program associated with its type.
            Process.Start(PathTo.Docs & L_DocName)
            Call CursorDefault2Current()
            Exit Sub
        Else
            Call ErrBeep3()
            Exit Sub
        End If
Error_Renamed:
        Call CursorDefault2Current()
        Call ErrBeep3()
        Exit Sub
        '
    End Sub
    '
    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHelp.Click
        Call ShowHelpByID(Me, Me.Tag.ToString)
    End Sub
    '
    Private Sub cmdCancel_Click(ByVal sender As System.Object, e As System.EventArgs) Handles Command2.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub
    '
    Private Sub List1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles List1.DoubleClick
        ' A double-click opens the selected document the same way as the Show button.
        Call cmdOK_Click(Nothing, Nothing)
    End Sub
    '
    Private Sub List1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles List1.KeyPress
        Select Case Asc(e.KeyChar)
            Case 13 : Call cmdOK_Click(Nothing, Nothing)
        End Select
    End Sub
    '
    Private Sub Option20_CheckedChanged(sender As Object, e As EventArgs) Handles Option20.CheckedChanged
        ' Radio CheckedChanged also fires when a button is cleared, so each selection change can
        ' call CheckedChanged for both the old and the new index.
        Call CheckedChanged(0)
    End Sub
    '
    Private Sub Option21_CheckedChanged(sender As Object, e As EventArgs) Handles Option21.CheckedChanged
        Call CheckedChanged(1)
    End Sub
    '
    Private Sub Option22_CheckedChanged(sender As Object, e As EventArgs) Handles Option22.CheckedChanged
        Call CheckedChanged(2)
    End Sub
    '
    Private Sub Option23_CheckedChanged(sender As Object, e As EventArgs) Handles Option23.CheckedChanged
        Call CheckedChanged(3)
    End Sub
    '
    Private Sub Option24_CheckedChanged(sender As Object, e As EventArgs) Handles Option24.CheckedChanged
        Call CheckedChanged(4)
    End Sub
    '
    Private Sub Option25_CheckedChanged(sender As Object, e As EventArgs) Handles Option25.CheckedChanged
        Call CheckedChanged(5)
    End Sub
    '
    Private Sub Option26_CheckedChanged(sender As Object, e As EventArgs) Handles Option26.CheckedChanged
        Call CheckedChanged(6)
    End Sub
    '
    Private Sub Option27_CheckedChanged(sender As Object, e As EventArgs) Handles Option27.CheckedChanged
        ' Option27 is handled here, but it is not in the Option2 array, so DescForm and Load never
        ' reach it through that array.
        Call CheckedChanged(7)
    End Sub
    '
    '
    ' ************************************************************
    '   PROCEDURA:  NastavButtony - nastaveni tlacitek
    ' ------------------------------------------------------------
    '   Parametry:  pocetSoub
    ' ************************************************************
    '
    Private Sub NastavButtony(ByVal pocetSoub As Integer)

        ' Show is usable only when the current filter found at least one file. Close stays enabled
        ' in every case.
        Command1.Enabled = (pocetSoub > 0)
        Command2.Enabled = True

    End Sub
    '
    '
    ' ************************************************************
    '   PROCEDURA:  DescForm - popisy
    ' ************************************************************
    '
    Private Sub DescForm()
        '
        Text = Msg(2008, -1) ' "Přehled dokumentů ve složce "
        ' The window title ends with the folder path in brackets, for example "… [C:\Docs\]".
        Me.Text = Me.Text & " [" & PathTo.Docs & "]"
        Frame2.Text = Msg(2007, -1)  ' "Formát"
        ' Only the "all" option gets a translated caption; the other radio buttons keep their
        ' designer text.
        Option2(0).Text = Msg(2006, -1) ' "Vše"
        Command1.Text = Msg(2005, -1) ' "Zobrazit"
        Command2.Text = Msg(619, -1) ' "Zavřít"
        '
    End Sub
    '
    '
    ' ************************************************************
    '   PROCEDURA:  NaplnListBox - naplnuje list boxy
    ' ------------------------------------------------------------
    '   Parametry:  Cesta seznamu
    ' ************************************************************
    '
    Private Sub NaplnListBox(ByVal Cesta As String, ByVal Maska As String)
        '
        Dim j As Integer, i As Integer
        Dim sdir() As Integer, Adresare(0) As String
        '
        ' reset listboxu
        List1.Items.Clear()
        '
        ' nacte nazvy souboru ve stromu objektu
        Call SpecDir(Cesta, Maska, Adresare, 0)  ' nacte nazvy ADRESARU
        ' SpecDir seems to store results from index 1, so an upper bound below 1 means no match
        ' and leaves the list empty.
        If UBound(Adresare) < 1 Then
            Exit Sub
        End If
        Call SortVector(1, Adresare, sdir)       ' setridi nazvy ADRESARU
        ' sdir holds indexes into Adresare, and entries are added in the order sdir gives them.
        ' For example, Adresare = {"", "b.pdf", "a.pdf"} with sdir(1)=2 and sdir(2)=1 lists a.pdf,
        ' then b.pdf.
        For j = 1 To UBound(Adresare)
            i = sdir(j)
            List1.Items.Add(Adresare(i))
        Next j
        '
    End Sub
    '
    '
    ' ************************************************************
    '   PROCEDURA:  CheckedChanged - radio buttony
    ' ------------------------------------------------------------
    '   Parametry:
    '       Index (0-Vsechny, varianty: 1-7)
    ' ************************************************************
    '
    Public Sub CheckedChanged(ByVal Index As Integer)
        '
        Select Case Index
            ' Index 0 gives the mask "*.*", which matches every file. An index outside 0–7 leaves
            ' L_DocExt unchanged; while L_DocExt is still Nothing, the mask is just "*".
            Case 0 : L_DocExt = ".*"
            Case 1 : L_DocExt = ".PDF"
            Case 2 : L_DocExt = ".DOC"
            Case 3 : L_DocExt = ".TXT"
            Case 4 : L_DocExt = ".XLS"
            Case 5 : L_DocExt = ".HTML"
            Case 6 : L_DocExt = ".HLP"
            Case 7 : L_DocExt = ".CHM"
        End Select
        Call CursorWait2Current()
        Call NaplnListBox(PathTo.Docs, "*" & L_DocExt)
        ' Show is enabled or disabled from the fresh item count.
        Call NastavButtony(List1.Items.Count)
        Call CursorDefault2Current()
        '
    End Sub
    '
    Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean
        ' Escape triggers Close, which sets DialogResult to Cancel. Enter triggers Show, and F1
        ' triggers Help.
        Select Case keyData
            Case Keys.Escape : Me.Command2.PerformClick()
            Case Keys.Enter : Me.Command1.PerformClick() : Return True
            Case Keys.F1 : Me.cmdHelp.PerformClick()
            Case Else
        End Select
        ' Enter is consumed here. For the other keys the base call still runs, so they keep their
        ' default dialog handling after the buttons are clicked.
        Return MyBase.ProcessDialogKey(keyData)
    End Function
    '
End Class
End Namespace
