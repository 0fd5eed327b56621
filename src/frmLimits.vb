' Shows and edits solver limits and related settings, either for the current task's own .CFG file
' or for the shared RECON.CFG. On load it clones the global CFG and picks task or common mode. In
' common mode it loads RECON.CFG into CFG while keeping PrevTasks unchanged. DescForm and then
' LoadConfLimits fill the controls. OK runs SaveConfLimits, which copies control values into CFG
' and writes them to the config files. The history server and backup target travel in
' L_HServer/L_Target2 and in the Tag of their labels, which is what the save reads.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic

Namespace Torlafen.Net
Public Class frmLimits
    ''' <summary>
    ''' L_TaskOnly selects task mode for the whole form; L_NoTaskCFG records that the task .CFG was
    ''' absent on opening; L_KeyDownText holds txtStatusMax's text as it was before the current key.
    ''' </summary>
    Dim L_Title As String, L_LightGray As Long, L_Activated As Boolean, L_TaskOnly As Boolean, L_NoTaskCFG As Boolean
    Dim L_HServer As String = "", L_Target2 As String, L_KeyDownText As String
    ''' <summary>
    ''' Snapshot of the global CFG taken on load; in common mode it is copied back into CFG when the
    ''' form closes, so values read from RECON.CFG do not stay in the global.
    ''' </summary>
    Dim CFG_Old As TypeCFG 'CFG data structure

    Private Sub frmLimits_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        On Error GoTo PROC_ERR
        CursorWait2Current()
        ' Cloned before RECON.CFG is read into CFG below, so the snapshot holds the caller's
        ' values.
        CFG_Old = CloneObj(CFG)
        L_LightGray = RGB(225, 225, 225)

        FrmChanged = False
        L_Activated = False
        FrmCanceled = False

        ' Expert mode needs both app version 3 or later and the ADMIN user; LoadConfLimits and
        ' SaveConfLimits repeat the same test.
        Dim IsExpertMode As Boolean = (TSK.AppVersion >= 3) And (USR.ID = "ADMIN")
        ' Task mode only when a task name exists and the current tab tag equals it; an empty
        ' JustName always gives common mode.
        L_TaskOnly = (PAR.TabTag = WRK.JustName) And (WRK.JustName <> "")
        Dim CfgFile As String = WRK.Path & WRK.JustName & ".CFG"

        lblHistTp.Text = "" : lblTargTp.Text = ""
        If L_TaskOnly Then
            ' Checked before anything can write the file, so FormClosed knows whether the file was
            ' created while the form was open.
            L_NoTaskCFG = Not (FilePresent(CfgFile))
            L_HServer = CFG.HServer : L_Target2 = CFG.Target2
        Else
            ' PrevTasks is cloned before RECON.CFG is loaded and restored afterwards, so only CFG
            ' keeps the loaded settings.
            Dim PrevTasks_Bak As TypePrevTasks = CloneObj(PrevTasks)
            If MainCFG_From(PathTo.Conf & "RECON.CFG") Then
            End If
            PrevTasks = CloneObj(PrevTasks_Bak)
            ' The backup target is a per-task setting, so common mode starts without one;
            ' SaveConfLimits also blanks CFG.Target2 for RECON.CFG.
            L_HServer = CFG.HServer : L_Target2 = ""
        End If
        L_HServer = Trim(L_HServer)

        'Font
        Me.Font = GetFontObj(Me.Font, CFG.Charset, CFG.FName, 0)

        'Language
        DescForm()

        'Load config settings
        LoadConfLimits()

        Dim ProcStorType As String = "", Mess As String = ""
        ' Both checks run after LoadConfLimits and override the label states it set.
        ' IsTarget2Defined also writes lblTrgError's text as a side effect.
        Dim HServer_OK As Boolean = IsHistStorageDefined("SQL", L_HServer, Mess), Target2_OK As Boolean = IsTarget2Defined(L_Target2, ProcStorType, Mess)
        ' An error is shown only for a name that is set but cannot be resolved; an empty server
        ' means the local MS Access history.
        lblError.Visible = (L_HServer <> "") And Not (HServer_OK)
        lblTrgError.Visible = (L_Target2 <> "") And Not (Target2_OK)
        If HServer_OK Then
            lblHistTp.Text = "SQL Server"
        End If
        lblTargTp.Text = ProcStorType

        Refresh()
        CenterToParent()

' Reached both by normal flow and through On Error, so Err.Number separates the two; the wait
' cursor is reset in either case.
PROC_ERR:
        If Err.Number <> 0 Then
            ErrBeep()
        End If
        CursorDefault2Current()
    End Sub
    Private Sub frmLimits_FormClosed(sender As System.Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' In task mode, a .CFG file that did not exist when the form opened is deleted on close,
        ' whichever button closed the form.
        If L_TaskOnly Then
            If L_NoTaskCFG Then
                KillFile(WRK.Path & WRK.JustName & ".CFG")
            End If
        Else
            ' In common mode, the solver section is written from the current CFG before CFG is
            ' reset from the snapshot.
            CFG_ToSolver(WRK.Path & "RECON.CFG")
            CFG = CloneObj(CFG_Old)
        End If
    End Sub

    Private Sub cmdHistorian_Click(sender As System.Object, e As System.EventArgs) Handles cmdHistorian.Click
        ' frmSelec reads the storage type and current selection from SEL and returns the chosen ID
        ' in SEL.SelID; the label Tag, not L_HServer, supplies the starting selection.
        SEL.DstTP = "SQL"
        SEL.SelID = lblHistorian2.Tag.ToString
        Dim M As New frmSelec
        Dim reply As DialogResult = M.ShowDialog()
        If reply <> Windows.Forms.DialogResult.OK Then Exit Sub

        Dim ErrMess As String = ""
        lblError.Visible = False
        ' A status-bar message is shown only when a different, non-empty server was picked; every
        ' path below clears it.
        If (SEL.SelID <> "") And (L_HServer <> SEL.SelID) Then HDB.Accessible = True : GUI_MessBar(Msg(779, -1) & " ...", 4)
        ' An empty selection switches history back to MS Access by clearing both the field and the
        ' Tag that SaveConfLimits reads.
        If SEL.SelID = "" Then
            L_HServer = ""
            lblHistorian2.Tag = ""
        Else
            If L_HServer = SEL.SelID Then Exit Sub
            If IsHistStorageDefined(SEL.DstTP, SEL.SelID, ErrMess) Then
                L_HServer = SEL.SelID
                lblHistorian2.Tag = L_HServer
            Else
                ErrBeep()
                ErrMess = ErrMess & vbCrLf & Msg(326, -1)
                ' The default button is No. Yes keeps a server that cannot be verified; No keeps
                ' the previous server and shows its error flag if one was set.
                Dim reply2 As DialogResult = MessageBox.Show(ErrMess, Msg(1799, -1), MessageBoxButtons.YesNo, MessageBoxIcon.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2)
                If reply2 = Windows.Forms.DialogResult.Yes Then
                    L_HServer = SEL.SelID
                    lblHistorian2.Tag = L_HServer
                    lblHistTp.Text = "SQL Server"
                Else
                    SEL.SelID = ""
                    lblError.Visible = (L_HServer <> "")
                    GUI_MessBar("", 4)
                    Exit Sub
                End If
            End If
        End If

        ' The labels default to MS Access with no type and are overwritten when a server name is
        ' set.
        lblHistorian2.Text = "MS Access" : lblHistTp.Text = ""
        If L_HServer <> "" Then lblHistorian2.Text = L_HServer : lblHistTp.Text = "SQL Server"
        GUI_MessBar("", 4)
    End Sub
    Private Sub cmdTarget_Click(sender As System.Object, e As System.EventArgs) Handles cmdTarget.Click
        ' A backup target makes sense only when the task has a primary export target; without one,
        ' the dialog is refused with an explanation.
        If BDT.ExpTarget = "" Then
            Dim ErrText As String = UCase(Msg(800, -1)) & vbCrLf & vbCrLf
            ErrText = ErrText & GetTaskCapt(False, False) & vbCrLf
            ErrText = ErrText & Msg(1145, -1) & "." & vbCrLf & vbCrLf
            ErrText = ErrText & Msg(1507, -1)
            ErrBeep()
            MsgBox(ErrText, MsgBoxStyle.Critical, lblTarget.Text)
            Exit Sub
        End If
        SEL.DstTP = "ET*"
        SEL.SelID = L_Target2
        Dim M As New frmSelec
        Dim reply As DialogResult = M.ShowDialog()
        If reply <> Windows.Forms.DialogResult.OK Then Exit Sub

        Dim SrcTp As String = "", Mess As String = ""
        lblTrgError.Visible = False
        lblTargTp.Text = ""
        ' Any entry wrapped in angle brackets counts as "no target" and clears the setting.
        If SEL.SelID Like "<*>" Then SEL.SelID = ""
        If SEL.SelID = "" Then
            L_Target2 = ""
            lblTarget2.Tag = ""
            lblTarget2.Text = Msg(2138, -1)
        Else
            ' Choosing the current target again changes nothing.
            If L_Target2 = SEL.SelID Then Exit Sub
            If IsTarget2Defined(SEL.SelID, SrcTp, Mess) Then
                L_Target2 = SEL.SelID
                lblTarget2.Tag = L_Target2
                lblTargTp.Text = SrcTp
            Else
                ' An unresolvable target is rejected outright, unlike the historian, and the
                ' previous target stays in place.
                SEL.SelID = ""
                ErrBeep()
                lblTrgError.Visible = (L_Target2 <> "")
                Mess = UCase(Msg(800, -1)) & vbCrLf & Mess
                MsgBox(Mess, MsgBoxStyle.Critical, lblTarget.Text)
                Exit Sub
            End If
        End If

        ' After clearing, the "none" caption is already set, so the check against the primary
        ' target is skipped.
        If L_Target2 = "" Then Exit Sub

        lblTarget2.Text = L_Target2

        ' The backup target must differ from the primary export target; a duplicate is reported
        ' and reset to none.
        If L_Target2 = BDT.ExpTarget Then
            ErrBeep()
            Mess = UCase(Msg(800, -1)) & vbCrLf
            Mess = Mess & Msg(1510, -1) & "  =  " & Msg(1510, -1) & " 2  !"
            MsgBox(Mess, MsgBoxStyle.Critical, lblTarget.Text)
            L_Target2 = ""
            lblTarget2.Tag = ""
            lblTarget2.Text = Msg(2138, -1)
            lblTargTp.Text = ""
        End If
    End Sub

    Private Sub txtExport_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtExport.TextChanged
    End Sub
    Private Sub txtExport_KeyPress(sender As System.Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtExport.KeyPress
        Dim KeyAscii As Integer = Asc(e.KeyChar)
        ' Codes 3, 22, 24 and 8 (Ctrl+C, Ctrl+V, Ctrl+X, Backspace) pass through unchanged so
        ' editing still works.
        If KeyAscii = 3 Then Exit Sub
        If KeyAscii = 22 Then Exit Sub
        If KeyAscii = 24 Then Exit Sub
        If KeyAscii = 8 Then Exit Sub

        ' Letters are upper-cased before checking, so typing "a" enters "A". A comma is turned
        ' into a dot, so "," enters ".".
        Dim KeyChar As String = VB.Chr(KeyAscii).ToString.ToUpper
        If KeyChar Like "[A-Z]" Or KeyChar Like "[0-9]" Then
        ElseIf (KeyChar = ":") Or (KeyChar = ".") Then
        ElseIf KeyChar = "," Then
            KeyChar = "."
        ElseIf KeyChar = "_" Or KeyChar = "\" Or KeyChar = "/" Then
        ElseIf KeyChar = "-" Or KeyChar = "+" Then
        ElseIf KeyChar = "$" Then
        Else
            ' Any character outside the allowed set is dropped with a beep; setting Handled stops
            ' it from reaching the text box.
            ErrBeep()
            KeyAscii = 0
            e.Handled = True
            Exit Sub
        End If
        KeyAscii = Asc(KeyChar)
        e.KeyChar = VB.Chr(KeyAscii)
    End Sub
    Private Sub cmdOK_Click(sender As System.Object, e As System.EventArgs) Handles cmdOK.Click
        ' SaveConfLimits runs before the dialog result is set, so the caller sees OK only after
        ' the save attempt.
        SaveConfLimits() : Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub
    Private Sub cmdHelp_Click(sender As System.Object, e As System.EventArgs) Handles cmdHelp.Click
        ShowHelpByID(Me, Tag.ToString)
    End Sub
    Private Sub cmdCancel_Click(sender As System.Object, e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub
    Private Sub VScroll00_ValueChanged(sender As System.Object, e As System.EventArgs) Handles VScroll00.ValueChanged
    End Sub
    Private Sub VScroll01_ValueChanged(sender As System.Object, e As System.EventArgs) Handles VScroll01.ValueChanged
    End Sub
    Private Sub VScroll02_ValueChanged(sender As System.Object, e As System.EventArgs) Handles VScroll02.ValueChanged
    End Sub
    Private Sub VScroll03_ValueChanged(sender As System.Object, e As System.EventArgs) Handles VScroll03.ValueChanged
    End Sub
    Private Sub VScroll04_ValueChanged(sender As System.Object, e As System.EventArgs) Handles VScroll04.ValueChanged
        ' The scroll value is the decimal exponent of the tolerance, so a value of 14 shows
        ' "1E-14".
        Label04E.Text = "1E-" & VScroll04.Value.ToString("00")
    End Sub
    Private Sub VScroll05_ValueChanged(sender As System.Object, e As System.EventArgs) Handles VScroll05.ValueChanged
        Label05E.Text = "1E-" & VScroll05.Value.ToString("00")
    End Sub
    ''' <summary>
    ''' cboQXB, cboQEB and chkSQP have no live handlers; their values are read only in
    ''' SaveConfLimits.
    ''' </summary>
    Private Sub cboQXB_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cboQXB.SelectedIndexChanged
    End Sub
    Private Sub cboQEB_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cboQEB.SelectedIndexChanged
    End Sub
    Private Sub chkSQP_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkSQP.CheckedChanged
    End Sub
    Public Sub DescForm()
        ' The form Tag holds the help ID that cmdHelp_Click passes to ShowHelpByID.
        Tag = MsgText(3, 169)
        If L_TaskOnly Then
            Text = GetTaskCapt(True, False)
            lblLimits.Text = Msg(954, -1) & " (" & WRK.JustName & ".CFG)"
        Else
            Text = "RECON"
            lblLimits.Text = Msg(942, -1) & " (RECON.CFG)"
        End If
        lblNNmax1.Text = Trim(Max.NN.ToString)
        lblNEmax1.Text = Trim(Max.NE.ToString)
        lblNAmax1.Text = Trim(Max.NA.ToString)
        lblNUEmax1.Text = Trim(Max.NUE.ToString)

        lblNNmax.Text = Msg(180, -1)
        lblNEmax.Text = Msg(181, -1)
        lblNAmax.Text = Msg(182, -1)
        lblNUEmax.Text = Msg(185, -1)

        Label00.Text = Msg(171, -1)
        Label01.Text = Msg(172, -1)
        Label02.Text = Msg(173, -1)
        Label03.Text = Msg(2010, -1)
        ' The default exponent is worked out from the default tolerance: log10(1E-14) = -14, so
        ' the label reads "EpsA (1E- 14)", with the leading space that Str adds to positive
        ' numbers.
        Label04.Text = "EpsA (1E-" & Str(Math.Abs(Math.Log10(1.0E-14))) & ")"
        Label05.Text = "EpsR (1E-" & Str(Math.Abs(Math.Log10(0.0001))) & ")"
        chkSQP.Text = Msg(2014, -1)

        lblQXB.Text = Msg(174, -1)
        lblQEB.Text = Msg(175, -1)

        Dim M As Form = Me : SetHelpID(M, 20)
        cmdOK.ToolTipText = Msg(22, -1)
        cmdCancel.ToolTipText = Msg(23, -1)
        cmdHelp.ToolTipText = Msg(962, -1)
        cmdOK.Text = Msg(616, -1).Replace("&", "")
        cmdCancel.Text = Msg(619, -1).Replace("&", "")
        cmdHelp.Text = Msg(643, -1).Replace("&", "")

        'History settings
        lblHistorian.Text = Msg(2254, -1) & ":" 'History of tasks save to ...
        ' The caption shows the server name, or MS Access when none is set. The Tag holds the raw
        ' name (empty for Access) and is the value SaveConfLimits stores.
        lblHistorian2.Text = "MS Access"
        If L_HServer <> "" Then lblHistorian2.Text = L_HServer
        lblHistorian2.Tag = L_HServer
        lblError.Text = Msg(1303, -1)
        SetTooltipText(cmdHistorian, Msg(1310, -1), True)


        Dim Mess As String = "", StrgTp As String = ""
        lblTarget2.Text = Msg(2138, -1)
        ' The target name is shown only if it can be resolved; otherwise the "none" caption stays,
        ' while the Tag keeps the unresolved name.
        If IsTarget2Defined(L_Target2, StrgTp, Mess) Then lblTarget2.Text = L_Target2
        lblTargTp.Text = StrgTp
        SetTooltipText(cmdTarget, Msg(1571, -1), True)
        lblTarget2.Tag = L_Target2
        lblTarget.Text = Msg(1510, -1) & " 2: " : SetTooltipText(lblTarget, "(back-up)", True)
        lblExport.Text = Msg(2259, -1) & ":"
        lblFLimit.Text = Msg(2329, -1)
    End Sub

    Private Sub SetVScroll(ByVal Index As Integer, ByVal K As Integer, ByVal MaxVal As Integer, ByVal MinVal As Integer)
        ' K is clamped into [MinVal, MaxVal] before assignment, since a ScrollBar throws when
        ' Value is outside its range. For example, SetVScroll(4, 0, 18, 10) sets the value to 10.
        If K < MinVal Then K = MinVal
        If K > MaxVal Then K = MaxVal
        Select Case Index
            Case 0
                VScroll00.Maximum = MaxVal : VScroll00.Minimum = MinVal : VScroll00.Value = K
            Case 1
                VScroll01.Maximum = MaxVal : VScroll01.Minimum = MinVal : VScroll01.Value = K
            Case 2
                VScroll02.Maximum = MaxVal : VScroll02.Minimum = MinVal : VScroll02.Value = K
            Case 3
                VScroll03.Maximum = MaxVal : VScroll03.Minimum = MinVal : VScroll03.Value = K
            Case 4
                VScroll04.Maximum = MaxVal : VScroll04.Minimum = MinVal : VScroll04.Value = K
            Case 5
                VScroll05.Maximum = MaxVal : VScroll05.Minimum = MinVal : VScroll05.Value = K
            ' An index outside 0 to 5 is silently ignored.
            Case Else
        End Select
    End Sub
    ''' <summary>
    ''' Reloads the target list on every call. It returns True only when a storage type is found for
    ''' SrcID. An empty ID, or an empty target list, gives False with no message. An unknown ID
    ''' (index 0) also sets a message and shows the error label.
    ''' </summary>
    Function IsTarget2Defined(ByVal SrcID As String, Optional ByRef SrcTp As String = "", Optional ByRef Mess As String = "") As Boolean
        SrcTp = "" : Mess = ""
        ReadTargets("")
        If TRG.n > 0 Then
            Dim TrgIdx As Integer = GetTargetIdx(SrcID)
            If SrcID = "" Then
            ElseIf TrgIdx = 0 Then
                lblTrgError.Visible = True
                Mess = SrcID & ": " & Msg(1146, -1)
            Else
                SrcTp = GetStorageType(TRG.TRG(TrgIdx))
            End If
        End If
        ' The label text is always overwritten, so every call also clears an earlier message.
        lblTrgError.Text = Mess
        Return (SrcTp <> "")
    End Function
    Protected Overrides Function ProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        ' Escape and F1 are mapped to the Cancel and Help buttons; the key is still passed to the
        ' base class afterwards.
        If keyData = Keys.Escape Then
            cmdCancel.PerformClick()
        ElseIf keyData = Keys.F1 Then
            cmdHelp.PerformClick()
        End If
        Return MyBase.ProcessDialogKey(keyData)
    End Function
    Private Sub txtStatusMax_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtStatusMax.TextChanged
    End Sub
    Private Sub txtStatusMax_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles txtStatusMax.KeyDown
        ' Captures the text before the character is inserted, so NumberWithDot judges the key
        ' against the text as it was.
        L_KeyDownText = txtStatusMax.Text
    End Sub
    Private Sub txtStatusMax_KeyPress(sender As System.Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtStatusMax.KeyPress
        Dim KeyAscii As Integer = Asc(e.KeyChar)
        ' The possibly changed KeyAscii is written back into the event after NumberWithDot has
        ' checked it.
        NumberWithDot(KeyAscii, L_KeyDownText) : e.KeyChar = VB.Chr(KeyAscii)
    End Sub
    Public Sub LoadConfLimits()
        Dim i As Integer, SQP As Integer, SQPD As Integer
        Dim MaxNN As Integer, MaxNE As Integer, Kmax As Integer, EpsA As Double, EpsR As Double
        Dim QXB As Double, QEB As Double, FLimit0 As Double, StatusMax0 As Double
        Dim V() As String

        Dim IsExpertMode As Boolean = (TSK.AppVersion >= 3) And (USR.ID = "ADMIN")

        ' Sets the default ranges: fractions, incidences and iterations 1 to 254; SQP 1 to 3; EpsA
        ' exponent 10 to 18; EpsR exponent 1 to 9.
        For i = 0 To 2
            SetVScroll(i, 254, 254, 1)
        Next
        SetVScroll(3, 1, 3, 1)
        SetVScroll(4, 0, 18, 10)
        SetVScroll(5, 0, 9, 1)

        MaxNN = 0 : MaxNE = 0
        If L_TaskOnly Then
            ' In task mode, the smallest allowed maxima come from the task's own data. When that
            ' data gives 0, or in common mode, the floors are 20 and 50.
            MaxNN = GetVectMaxInt(1, GUI.PPL, 0)
            MaxNE = GetVectMaxInt(1, BDT.Node.nInS, 0)
        End If
        If MaxNN = 0 Then MaxNN = 20
        If MaxNE = 0 Then MaxNE = 50

        If MaxNN > 0 Then VScroll00.Minimum = MaxNN
        If MaxNE > 0 Then VScroll01.Minimum = MaxNE
        ' The floor is lowered to the stored value so the assignment cannot fall below Minimum.
        ' For example, a floor of 20 with FractMax 15 gives a minimum of 15 and a value of 15.
        If VScroll00.Minimum > CFG.FractMax Then VScroll00.Minimum = CFG.FractMax
        VScroll00.Value = CFG.FractMax
        If VScroll01.Minimum > CFG.IncidMax Then VScroll01.Minimum = CFG.IncidMax
        VScroll01.Value = CFG.IncidMax

        ' The fraction and incidence maxima apply to RECON as a whole, so they are read-only in
        ' task mode.
        VScroll00.Enabled = Not (L_TaskOnly) : VScroll01.Enabled = VScroll00.Enabled

        SQP = CFG.SQP : SQPD = CFG.SQPD : QXB = CFG.QXB : QEB = CFG.QEB : Kmax = CFG.IterMax
        EpsA = CFG.EpsA : EpsR = CFG.EpsR

        'Task limits
        If L_TaskOnly Then
            ' FLimit is parsed only in task mode; otherwise FLimit0 stays 0 and its combo is
            ' disabled.
            If IsAppDbl(CFG.FLimit, FLimit0) Then
            End If
        End If
        If IsAppDbl(Str(CFG.StatusMax), StatusMax0) Then
        End If
        cboFLimit.Enabled = (L_TaskOnly)

        VScroll02.Value = Kmax

        ' SQP is clamped to the scroll range 1 to 3 instead of relying on SetVScroll.
        If SQP < VScroll03.Minimum Then SQP = VScroll03.Minimum
        If SQP > VScroll03.Maximum Then SQP = VScroll03.Maximum
        VScroll03.Value = SQP

        ' A tolerance that is zero or negative falls back to the default, and the scroll stores
        ' the exponent's magnitude. For example, an EpsA of 1E-12 becomes 12, and a missing EpsR
        ' becomes 4.
        If IsLEZero(EpsA) Then EpsA = (1.0E-14)
        If IsLEZero(EpsR) Then EpsR = (0.0001)
        VScroll04.Value = Math.Abs(Math.Log10(EpsA))
        VScroll05.Value = Math.Abs(Math.Log10(EpsR))
        VScroll04.Enabled = IsExpertMode : VScroll05.Enabled = VScroll04.Enabled
        If IsExpertMode Then
            ' In expert mode the solver tolerances in SLV take the scroll values as soon as the
            ' form loads.
            SLV.EpsA = (10 ^ (-CInt(VScroll04.Value))) : SLV.EpsR = (10 ^ (-CInt(VScroll05.Value)))
            VScroll04.Enabled = True : VScroll05.Enabled = VScroll04.Enabled
        End If

        ' SQPD is forced to 0 or 1, which maps onto the check box's two states.
        If SQPD < 0 Then SQPD = 0
        If SQPD > 1 Then SQPD = 1
        If SQPD = 0 Then
            chkSQP.CheckState = System.Windows.Forms.CheckState.Unchecked
        Else
            chkSQP.CheckState = System.Windows.Forms.CheckState.Checked
        End If


        ReDim V(8)
        V(0) = "100" : V(1) = "10" : V(2) = "1" : V(3) = "0.1" : V(4) = "0.01"
        V(5) = "0.001" : V(6) = "0.0001" : V(7) = "0.00001" : V(8) = "0.000001"
        AddVectorItems(cboQXB, V) : AddVectorItems(cboQEB, V)
        ' The lookup copy is normalized through Str(Val()), so list entries are compared in the
        ' same textual form as the stored value passed through Str.
        For i = 0 To UBound(V) : V(i) = Str(Val(V(i))) : Next
        cboQXB.SelectedIndex = GetVectorIdx(0, PutDot(Str(QXB)), V) : cboQEB.SelectedIndex = GetVectorIdx(0, PutDot(Str(QEB)), V)
        ' A stored value that matches no list entry is added at the end of the list and selected,
        ' so it is kept unchanged.
        If cboQXB.SelectedIndex < 0 Then cboQXB.Items.Add(QXB.ToString.Trim) : cboQXB.SelectedIndex = cboQXB.Items.Count - 1
        If cboQEB.SelectedIndex < 0 Then cboQEB.Items.Add(QEB.ToString.Trim) : cboQEB.SelectedIndex = cboQEB.Items.Count - 1

        'Task limits
        txtStatusMax.Text = ""
        cboFLimit.Items.Clear()
        If L_TaskOnly Then
            ReDim V(8)
            V(0) = "0" : V(1) = "1E-03" : V(2) = "1E-04" : V(3) = "1E-05" : V(4) = "1E-06"
            V(5) = "1E-07" : V(6) = "1E-08" : V(7) = "1E-09" : V(8) = "1E-10"
            AddVectorItems(cboFLimit, V)
            For i = 0 To UBound(V) : V(i) = Str(Val(V(i))).Trim : Next
            ' Same matching as for QXB, but both sides are trimmed. An FLimit that is not in the
            ' list is appended and selected.
            cboFLimit.SelectedIndex = GetVectorIdx(0, PutDot(Str(FLimit0)).Trim, V) : If cboFLimit.SelectedIndex < 0 Then cboFLimit.Items.Add(PutDot(Str(FLimit0))) : cboFLimit.SelectedIndex = cboFLimit.Items.Count - 1
            ' A StatusMax of zero or less leaves the field empty.
            txtStatusMax.Text = "" : If StatusMax0 > 0 Then txtStatusMax.Text = Trim(Str(StatusMax0))
        End If
        Erase V

        ' Disabled controls take lblNNmax1's background so they look read-only.
        If Not (VScroll00.Enabled) Then VScroll00.BackColor = lblNNmax1.BackColor
        If Not (VScroll01.Enabled) Then VScroll01.BackColor = lblNNmax1.BackColor
        If Not (VScroll04.Enabled) Then Label04E.BackColor = lblNNmax1.BackColor
        If Not (VScroll05.Enabled) Then Label05E.BackColor = lblNNmax1.BackColor

        'Export prefix
        txtExport.Text = ""
        ' The export prefix exists only per task, and only expert mode can edit it.
        If L_TaskOnly Then txtExport.Text = SQL.EPrefix : txtExport.Enabled = IsExpertMode Else txtExport.Text = "" : txtExport.Enabled = False


        ' cmdTarget follows txtExport's enabled state, so a backup target can be picked only in
        ' task mode with expert rights.
        cmdHistorian.Enabled = IsExpertMode : txtStatusMax.Enabled = IsExpertMode And L_TaskOnly : cmdTarget.Enabled = txtExport.Enabled
        txtExport.BackColor = lblNNmax1.BackColor : txtStatusMax.BackColor = lblNNmax1.BackColor
        If txtExport.Enabled Then txtExport.BackColor = Color.White
        If txtStatusMax.Enabled Then txtStatusMax.BackColor = Color.White
        If Not (IsExpertMode) Then lblHistorian2.BackColor = lblNNmax1.BackColor : lblTarget2.BackColor = lblHistorian2.BackColor
        ' Below app version 3, the history, target, export and status fields are blanked.
        If TSK.AppVersion < 3 Then lblHistorian2.Text = "" : lblTarget2.Text = "" : txtExport.Text = "" : txtStatusMax.Text = ""
        lblHistorian2.Enabled = False : lblTarget2.Enabled = False
        lblError.Visible = False
        lblTrgError.Visible = False
        lblTargTp.Text = ""
        ' The error flags and storage-type label are rebuilt from the current values;
        ' frmLimits_Load checks them again afterwards.
        If L_HServer <> "" Then
            Dim Dummy As String = ""
            If Not IsHistStorageDefined("SQL", L_HServer, Dummy) Then
                lblError.Visible = True
            Else
                lblTargTp.Text = "SQL Server"
            End If
        End If
        Dim SrcTp As String = ""
        If L_Target2 <> "" Then
            Dim Dummy As String = ""
            If Not IsTarget2Defined(L_Target2, SrcTp, Dummy) Then lblTrgError.Visible = True
        End If
        lblTargTp.Text = SrcTp
    End Sub

    Public Sub SaveConfLimits()
        Dim ConfFile As String = WRK.Path & WRK.JustName & ".CFG"
        Dim IsExpertMode As Boolean = (TSK.AppVersion >= 3) And (USR.ID = "ADMIN")
        Dim Kmax As Integer = VScroll02.Value
        ' VScroll03.Text is converted implicitly under Option Strict Off; values below 1 are
        ' raised to 1.
        Dim SQP As Integer = VScroll03.Text : If SQP < 1 Then SQP = 1
        Dim SQPD As Integer : If chkSQP.CheckState = System.Windows.Forms.CheckState.Unchecked Then SQPD = 0 Else SQPD = 1
        Dim QXB As Double, QEB As Double
        ' If parsing fails, the variable keeps its default 0, and that 0 is stored in CFG.
        If Not (IsAppDbl(cboQXB.Text, QXB)) Then
        End If
        If Not (IsAppDbl(cboQEB.Text, QEB)) Then
        End If

        CFG.IterMax = Kmax : CFG.SQP = SQP : CFG.SQPD = SQPD : CFG.QXB = QXB : CFG.QEB = QEB

        If IsExpertMode Then
            ' The tolerances are rebuilt from the scroll exponents, so 14 becomes 1E-14; outside
            ' expert mode, the existing CFG values stay.
            CFG.EpsA = (10 ^ (-CInt(VScroll04.Value))) : CFG.EpsR = (10 ^ (-CInt(VScroll05.Value)))
        End If


        '**********************************************************************************
        '   Limits for task
        Dim StatusMax As Double
        ' StatusMax is stored only when it parses and is above zero; otherwise 0 is written.
        CFG.StatusMax = 0.0# : If IsAppDbl(txtStatusMax.Text, StatusMax) Then If IsGTZero(StatusMax) Then CFG.StatusMax = StatusMax
        If L_TaskOnly Then
            ' The task file is written section by section. The first failure reports an error and
            ' skips the remaining steps, while sections already written stay changed.
            If Not (CFG_ToSolver(ConfFile)) Then ShowError(Msg(790, -1), "") : Exit Sub

            SQL.EPrefix = txtExport.Text : CFG.EPrefix = SQL.EPrefix
            If Not (CFG_ToExport(ConfFile)) Then ShowError(Msg(790, -1), "") : Exit Sub

            CFG.FLimit = cboFLimit.Text : If Not (TaskCFG_ToFLimit(ConfFile)) Then ShowError(Msg(790, -1), "") : Exit Sub

            ' Reading the task file back after writing loads the saved values into the running
            ' state.
            If Not (TaskCFG_From(ConfFile)) Then ShowError(Msg(406, -1) & " """ & WRK.JustName & ".CFG""", "") : Exit Sub
        End If

        '**********************************************************************************
        '   Limits for RECON
        If Not (L_TaskOnly) Then
            ' The maxima are written to the common section first. RedimPresGUI then resizes to the
            ' new sizes before the solver section is written.
            CFG.FractMax = VScroll00.Value : CFG.IncidMax = VScroll01.Value
            If Not (CFG_ToCommon(PathTo.Conf & "RECON.CFG")) Then ShowError(Msg(790, -1), "") : Exit Sub
            RedimPresGUI(CFG.IncidMax, CFG.FractMax)
            If Not (CFG_ToSolver(PathTo.Conf & "RECON.CFG")) Then ShowError(Msg(790, -1), "") : Exit Sub
        End If
        '**********************************************************************************
        '   SQL Server settings for history
        If IsExpertMode Then
            ' The label Tags set by the selection buttons supply the saved values, so expert-mode
            ' changes to server and target persist only here.
            L_HServer = lblHistorian2.Tag.ToString : CFG.HServer = L_HServer

            L_Target2 = lblTarget2.Tag.ToString : CFG.Target2 = L_Target2

            Dim CfgFile As String
            If L_TaskOnly Then
                CfgFile = ConfFile : SQL.HServer = CFG.HServer
                CFG.Target2 = L_Target2
            Else
                ' RECON.CFG never keeps a backup target, so CFG.Target2 is blanked before writing
                ' the common file.
                CfgFile = (PathTo.Conf & "RECON.CFG") : CFG.Target2 = ""
            End If
            If Not (CFG_ToHistory(CfgFile)) Then ShowError(Msg(790, -1), "") : Exit Sub
            If Not (TaskCFG_ToTarget(CfgFile)) Then ShowError(Msg(790, -1), "") : Exit Sub
        End If
    End Sub
End Class
End Namespace
