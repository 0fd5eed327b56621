' A dialog for choosing the interface language, and for viewing the charset, font and ANSI code
' page held in the shared CFG settings. Load snapshots CFG into CFG_Old, then sets the radio
' buttons and the code page list from it. The radio buttons and the combo write straight into CFG
' while the dialog is open. OK copies the values into USR and/or ADM and saves them. Cancel puts
' the snapshot back into CFG. IgnoreClick is shared with the combo handler, so filling or
' selecting the combo from code does not overwrite CFG.Encoding.
Imports Torlafen.Net.M02_Declar
Imports Torlafen.Net.M03_Declar2
Imports Torlafen.Net.M07_Common3
Imports Torlafen.Net.M08_System
Imports Torlafen.Net.M10_Desc
Imports Torlafen.Net.M11_DESC2
Imports Torlafen.Net.M18_GUI
Imports Torlafen.Net.M96_CharSet
Namespace Torlafen.Net
Public Class frmLang
    ''' <summary>
    ''' Deep copy of CFG taken on load. cmdCancel_Click restores it, undoing every edit made while
    ''' the dialog was open, including language and encoding.
    ''' </summary>
    Private CFG_Old As M02_Declar.TypeCFG = Nothing
    '-------------------------------------------------------- frmLang_Load
    Private Sub frmLang_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' A successful run falls through into Err_ with Err.Number 0, so G_LoadErr is cleared. Any
        ' error jumps there, sets G_LoadErr and cancels the dialog.
        On Error GoTo Err_
        CursorWait2Current()
        Me.Font = GetFontObj(Me.Font, M02_Declar.CFG.Charset, M02_Declar.CFG.FName, 0)
        ' The snapshot is taken before any radio button is checked, because checking one runs its
        ' handler, which writes CFG.Lang.
        CFG_Old = CloneObj(M02_Declar.CFG)
        FrmChanged = False
        Select Case CFG.Lang
            Case 0
                optLang0.Checked = True
            Case 1
                optLang1.Checked = True
            Case 2
                optLang2.Checked = True
            Case 3
                optLang3.Checked = True
            Case 4
                optLang4.Checked = True
            ' An unknown language value shows the first option.
            Case Else
                optLang0.Checked = True
        End Select
        CurrentCharsetAndFont()
        ' Five rows by two columns: column 0 holds the code page number and column 1 its display
        ' name. The number becomes the item Value that cboCode_SelectedIndexChanged stores in
        ' CFG.Encoding.
        Dim sArr(4, 1) As String
        sArr(0, 0) = "1250"
        sArr(0, 1) = "Central European"
        sArr(1, 0) = "1251"
        sArr(1, 1) = "Cyrillic"
        sArr(2, 0) = "1252"
        sArr(2, 1) = "Western European"
        sArr(3, 0) = "1253"
        sArr(3, 1) = "Greek"
        sArr(4, 0) = "1254"
        sArr(4, 1) = "Turkish"
        ' The list is filled only while it has no DataSource. FormClosed clears it, so each new
        ' load fills it again.
        If Me.cboCode.DataSource Is Nothing Then
            IgnoreClick = True
            AddArrayItems2(Me.cboCode, sArr, 1, 0)
            IgnoreClick = False
        End If
        ' Keeps only the digits of the encoding name. For example, "windows-1251" gives "1251",
        ' which Val turns into 1251.
        Dim sTmp$ = System.Text.RegularExpressions.Regex.Replace(CFG.Encoding, "\D", "")
        Dim lCod% = Val(sTmp)
        ' A UTF-8 name reduces to 8, which is not in the list, so it is shown as 1252.
        lCod = IIf(lCod = 8, 1252, lCod)
        IgnoreClick = True : Me.cboCode.SelectedIndex = GetObjectIdx2(lCod.ToString(), Me.cboCode) : IgnoreClick = False
        ' Only the ADMIN user may change the code page.
        Me.cboCode.Enabled = USR.ID = "ADMIN"
        DescForm()
        CursorDefault2Current()
Err_:
        CursorDefault2Current()
        G_LoadErr = Err.Number <> 0
        If G_LoadErr Then
            ErrBeep()
            DialogResult = DialogResult.Cancel
        End If
    End Sub
    '------------------------------------------------- frmLang_FormClosed
    Private Sub frmLang_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        ' Set before the DataSource is cleared, so emptying the list does not write CFG.Encoding.
        ' It stays True until Load sets it again.
        IgnoreClick = True
        Me.cboCode.DataSource = Nothing
    End Sub
    '-------------------------------------------------------- optLang0_CheckedChanged
    Private Sub optLang0_CheckedChanged(sender As Object, e As EventArgs) Handles optLang0.CheckedChanged
        CFG.Lang = 0
    End Sub
    '-------------------------------------------------------- optLang1_CheckedChanged
    Private Sub optLang1_CheckedChanged(sender As Object, e As EventArgs) Handles optLang1.CheckedChanged
        CFG.Lang = 1
    End Sub
    '-------------------------------------------------------- optLang2_CheckedChanged
    Private Sub optLang2_CheckedChanged(sender As Object, e As EventArgs) Handles optLang2.CheckedChanged
        CFG.Lang = 2
    End Sub
    '-------------------------------------------------------- optLang3_CheckedChanged
    Private Sub optLang3_CheckedChanged(sender As Object, e As EventArgs) Handles optLang3.CheckedChanged
        CFG.Lang = 3
    End Sub
    '-------------------------------------------------------- optLang4_CheckedChanged
    Private Sub optLang4_CheckedChanged(sender As Object, e As EventArgs) Handles optLang4.CheckedChanged
        CFG.Lang = 4
    End Sub
    '----------------------------------------------------------- cmdOK_Click
    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        ' If any save below fails, the sub beeps and exits without setting DialogResult, so the
        ' dialog stays open with CFG unchanged.
        USR.Lang = CFG.Lang
        ' With AppVersion above zero, the user's settings are saved first. For ADMIN, RECON.CFG is
        ' then also written from ADM. Otherwise only ADM and RECON.CFG are written.
        If TSK.AppVersion > 0 Then
            USR.Lang = CFG.Lang
            USR.Debug = USR.Debug
            USR.VersionNum = G_VersionNum
            USR.Charset = CFG.Charset
            USR.FName = CFG.FName
            If Not CFG_ToWintis(USR.CFG) Then
                ErrBeep()
                Exit Sub
            Else
                If USR.ID = "ADMIN" Then
                    ADM.Lang = CFG.Lang
                    ADM.Debug = ADM.Debug
                    ADM.VersionNum = G_VersionNum
                    ADM.Charset = CFG.Charset
                    ADM.FName = CFG.FName
                    If Not CFG_ToWintis(PathTo.Conf & "RECON.CFG") Then
                        ErrBeep()
                        Exit Sub
                    End If
                    If Not CFG_ToText(PathTo.Conf & "RECON.CFG") Then
                        ErrBeep()
                        Exit Sub
                    End If
                End If
            End If
        Else
            ADM.Lang = CFG.Lang
            ADM.Debug = ADM.Debug
            ADM.VersionNum = G_VersionNum
            ADM.Charset = CFG.Charset
            ADM.FName = CFG.FName
            If Not CFG_ToWintis(PathTo.Conf & "RECON.CFG") Then
                ErrBeep()
                Exit Sub
            End If
            If Not CFG_ToText(PathTo.Conf & "RECON.CFG") Then
                ErrBeep()
                Exit Sub
            End If
        End If
        ' Reached only after every save in the chosen branch succeeded.
        ConfigHelper.AppCfg.DefaultEncoding = CFG.Encoding
        GUI_ModeMess()
        DialogResult = DialogResult.OK
    End Sub
    '---------------------------------------------------------- cmdCharset_Click
    Private Sub cmdCharset_Click(sender As Object, e As EventArgs) Handles cmdCharset.Click
        Dim FCharsetObj As New frmFonts2
        ' The values are kept so that a cancelled font dialog can put them back.
        Dim lCharset% = CFG.Charset, sFont$ = CFG.FName
        Select Case FCharsetObj.ShowDialog()
            Case DialogResult.OK
                ' Only the labels are refreshed here. CFG is read again as it stands after
                ' frmFonts2 closed.
                CurrentCharsetAndFont()
            Case DialogResult.Cancel
                ' Restores only the charset and font held before the dialog opened, so language
                ' and code page changes made here are kept.
                CFG.Charset = lCharset
                CFG.FName = sFont
        End Select
        FCharsetObj.Dispose()
    End Sub
    '------------------------------------------------------------ cmdCancel_Click
    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        CFG = CloneObj(CFG_Old)
        DialogResult = DialogResult.Cancel
    End Sub
    '------------------------------------------------------------ cmdHelp_Click
    Private Sub cmdHelp_Click(sender As Object, e As EventArgs) Handles cmdHelp.Click
        ' ToString is called on Me.Tag, so Tag must not be Nothing when Help is clicked.
        ShowHelpByID(Me, Me.Tag.ToString())
    End Sub
    '----------------------------------------------------------- DescForm
    Public Sub DescForm()
        Me.Text = UCase$(Msg(176, 0))
        Me.optLang0.Text = Msg(177, 0)
        Me.optLang1.Text = Msg(178, 0)
        Me.optLang2.Text = Msg(179, 0)
        Me.optLang3.Text = Msg(1768, 0)
        Me.optLang4.Text = Msg(1769, 0)
        Me.cmdOK.Text = Msg(616, 0)
        Me.cmdHelp.Text = Msg(643, 0)
        Me.cmdCancel.Text = Msg(619, 0)
        SetHelpID(Me, 32)
    End Sub
    '---------------------------------------------------------- CurrentCharsetAndFont font character set
    Public Sub CurrentCharsetAndFont()
        Dim lCharset% = CFG.Charset, sFont$ = CFG.FName
        ' A negative charset means none is set and is shown as the default. An empty font name is
        ' likewise replaced by the default font for that charset.
        If lCharset < 0 Then lCharset = GetDefaultCharset()
        If sFont = "" Then sFont = GetDefaultFont(lCharset)
        ' Str puts a leading space before non-negative numbers, so 238 is shown as " 238".
        Me.lblChSet2.Text = Str(lCharset)
        Me.lblFont2.Text = sFont
    End Sub
    '-------------------------------------------------------- frmLang_ProcessDialogKey
    Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean
        ' Esc, Enter and F1 click Cancel, OK and Help from any focused control. The key is still
        ' passed to the base handler afterwards.
        If (keyData = Keys.Escape) Then
            Me.cmdCancel.PerformClick()
        ElseIf (keyData = Keys.Enter) Then
            Me.cmdOK.PerformClick()
        ElseIf (keyData = Keys.F1) Then
            Me.cmdHelp.PerformClick()
        End If
        Return MyBase.ProcessDialogKey(keyData)
    End Function
    '----------------------------------------------------------- cboCode_SelectedIndexChanged
    Private Sub cboCode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboCode.SelectedIndexChanged
        If IgnoreClick Then Exit Sub
        ' Stores the code page number as a string, such as "1250". Load parses it back with the
        ' digit filter.
        CFG.Encoding = CType(cboCode.SelectedItem, clsItemMembers).Value.ToString()
    End Sub
    Private Sub ToolStrip1_ItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles ToolStrip1.ItemClicked
    End Sub
End Class
End Namespace
