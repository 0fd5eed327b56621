' A dialog where a composite unit of the form heat/time/length^2/temperature is picked from four
' combo boxes. On load the lists are filled and preselected, either from the unit already held in
' SEL.SelID or from the default units in BDT.U. The assembled unit is then shown in txtHRate. The
' shared IgnoreClick flag stops the combo handlers from rebuilding the text during that
' preselection. Any combo change rebuilds the text, keyboard edits to it are undone, and OK writes
' its short form back to SEL.SelID.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Namespace Torlafen.Net
Public Class frmHTC
    ''' <summary>
    ''' Holds the text box contents captured on KeyDown so KeyUp can restore them.
    ''' </summary>
    Dim L_KeyDownText As String

    Private Sub frmHTC_Load(eventSender As Object, eventArgs As EventArgs) Handles Me.Load


        ' Any failure jumps to L0. A clean run also falls through to L0, where Err.Number is then
        ' 0.
        On Error GoTo L0
        CursorWait2Current()

        Me.Font = GetFontObj(Me.Font, CFG.Charset, CFG.FName, 0.0F)

        Set_Units()

        DescForm()

L0:
        CursorDefault2Current()

        ' A load error is published through G_LoadErr and closes the dialog as cancelled.
        G_LoadErr = (Err.Number <> 0)
        If G_LoadErr Then
            ErrBeep()
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End If
    End Sub
    Private Sub cmdOK_Click(eventSender As Object, eventArgs As EventArgs) Handles cmdOK.Click


        ' Converts the displayed long unit to its short form before the dialog closes with OK.
        SEL.SelID = GetShortUnitJ(txtHRate.Text)

        Me.DialogResult = Windows.Forms.DialogResult.OK

    End Sub
    Private Sub cmdCancel_Click(eventSender As Object, eventArgs As EventArgs) Handles cmdCancel.Click


        Me.DialogResult = Windows.Forms.DialogResult.Cancel

    End Sub
    Private Sub cmdHelp_Click(eventSender As Object, eventArgs As EventArgs) Handles cmdHelp.Click


        ShowHelpByID(Me, CStr(Me.Tag))

    End Sub
    Private Sub cboHeat_SelectedIndexChanged(eventSender As Object, eventArgs As EventArgs) Handles cboHeat.SelectedIndexChanged

        If IgnoreClick Then Exit Sub
        ' Each of the four combo handlers rebuilds the full unit from all current selections, not
        ' only the one that changed.
        txtHRate.Text = CompleteHtcUnit(cboHeat.Text, cboTime.Text, cboLeng.Text, cboTemp.Text)

    End Sub
    Private Sub cboTime_SelectedIndexChanged(eventSender As Object, eventArgs As EventArgs) Handles cboTime.SelectedIndexChanged

        If IgnoreClick Then Exit Sub
        txtHRate.Text = CompleteHtcUnit(cboHeat.Text, cboTime.Text, cboLeng.Text, cboTemp.Text)

    End Sub
    Private Sub cboLeng_SelectedIndexChanged(eventSender As Object, eventArgs As EventArgs) Handles cboLeng.SelectedIndexChanged

        If IgnoreClick Then Exit Sub
        txtHRate.Text = CompleteHtcUnit(cboHeat.Text, cboTime.Text, cboLeng.Text, cboTemp.Text)

    End Sub
    Private Sub cboTemp_SelectedIndexChanged(eventSender As Object, eventArgs As EventArgs) Handles cboTemp.SelectedIndexChanged

        If IgnoreClick Then Exit Sub
        txtHRate.Text = CompleteHtcUnit(cboHeat.Text, cboTime.Text, cboLeng.Text, cboTemp.Text)

    End Sub
    Private Sub txtHRate_KeyDown(eventSender As Object, eventArgs As KeyEventArgs) Handles txtHRate.KeyDown
        L_KeyDownText = txtHRate.Text
    End Sub
    Private Sub txtHRate_KeyPress(eventSender As Object, eventArgs As KeyPressEventArgs) Handles txtHRate.KeyPress
        ' Swallowing every typed character and restoring the KeyDown snapshot on KeyUp makes the
        ' box effectively read-only from the keyboard, including Delete, which raises no KeyPress.
        eventArgs.KeyChar = Chr(0)
        ErrBeep()
    End Sub
    Private Sub txtHRate_KeyUp(eventSender As Object, eventArgs As KeyEventArgs) Handles txtHRate.KeyUp

        txtHRate.Text = L_KeyDownText
    End Sub
    Private Sub txtHRate_TextChanged(eventSender As Object, eventArgs As EventArgs) Handles txtHRate.TextChanged

    End Sub
    Public Sub Set_Units()

        Call FillUnits(cboHeat, "H")
        Call FillUnits(cboTime, "TM")
        Call FillUnits(cboTemp, "T")
        Call FillUnits(cboLeng, "L")

        Dim s1 As String = BDT.U.Flow
        Dim s2 As String = "/"
        Dim sLeft As String = ""
        Dim s3 As String
        ' The part of the flow unit returned in s3 after the "/" serves as the default time unit.
        LineSplitting(s1, s2, sLeft, s3)

        ' Blocks the SelectedIndexChanged handlers until the selections below are complete.
        IgnoreClick = True

        If SEL.SelID = "" Then

            cboHeat.SelectedIndex = GetObjectIdx(BDT.U.Heat, cboHeat)
            cboTime.SelectedIndex = GetObjectIdx(s3, cboTime)
            cboLeng.SelectedIndex = GetObjectIdx(BDT.U.Leng, cboLeng)
            cboTemp.SelectedIndex = GetObjectIdx(BDT.U.Temp, cboTemp)

        Else

            Dim LongUnit As String = GetLongUnit(SEL.SelID)
            Dim TheUnits As String() = Nothing
            LineDemount(LongUnit, TheUnits, "/", "")

            ' Fields 1 to 4 are used below, so a shorter split leaves the combos unselected and
            ' exits early.
            If UBound(TheUnits) < 4 Then
                IgnoreClick = False
                Exit Sub
            End If

            ' The length field arrives as e.g. "m^2". Dropping the last character and the "^"
            ' leaves "m" to match a plain list entry.
            TheUnits(3) = TheUnits(3).Substring(0, TheUnits(3).Length - 1)
            TheUnits(3) = MinusChar(TheUnits(3), "^")

            cboHeat.SelectedIndex = GetObjectIdx(TheUnits(1), cboHeat)
            cboTime.SelectedIndex = GetObjectIdx(TheUnits(2), cboTime)
            cboLeng.SelectedIndex = GetObjectIdx(TheUnits(3), cboLeng)
            cboTemp.SelectedIndex = GetObjectIdx(TheUnits(4), cboTemp)

            txtHRate.Text = SEL.SelID

        End If

        ' An unmatched unit leaves a combo empty, so it falls back to the first entry. This
        ' requires each list to be non-empty.
        If cboHeat.Text = "" Then cboHeat.SelectedIndex = 0
        If cboTime.Text = "" Then cboTime.SelectedIndex = 0
        If cboLeng.Text = "" Then cboLeng.SelectedIndex = 0
        If cboTemp.Text = "" Then cboTemp.SelectedIndex = 0

        txtHRate.Text = CompleteHtcUnit(cboHeat.Text, cboTime.Text, cboLeng.Text, cboTemp.Text)

        IgnoreClick = False

    End Sub
    Sub FillUnits(TheList As ComboBox, ByVal TheType As String)

        Dim TheData As String(,) = Nothing

        UnitsArray(TheType, TheData)

        TheList.Items.Clear()
        ' Only column 0 of each row from UnitsArray is listed, across the rows of the first
        ' dimension.
        For i As Integer = LBound(TheData) To UBound(TheData)
            TheList.Items.Add(TheData(i, 0))
        Next i

    End Sub
    Function CompleteHtcUnit(ByVal HeatUt As String, ByVal TimeUt As String, ByVal LengUt As String, ByVal TempUt As String) As String

        Dim RetVal As String
        ' For example, "W", "s", "m", "K" gives "W/s/m^2/K", the format Set_Units later splits on
        ' "/".
        RetVal = HeatUt & "/" & TimeUt & "/" & LengUt & "^2/" & TempUt
        CompleteHtcUnit = RetVal

    End Function
    Sub DescForm()

        Me.Text = Msg(154, -1)
        Me.Text = Me.Text & ": " & Msg(1583, -1)
        Me.lblHRate.Text = Msg(1290, -1)
        Me.lblHeat.Text = Msg(819, -1)
        Me.lblTime.Text = Msg(813, -1)
        Me.lblLeng.Text = Msg(763, -1)
        Me.lblTemp.Text = Msg(760, -1)
        Me.cmdOK.ToolTipText = Msg(22, -1)
        Me.cmdCancel.ToolTipText = Msg(23, -1)
        Me.cmdHelp.ToolTipText = Msg(962, -1)
        ' The "&" access-key markers are stripped because these texts appear in plain labels.
        Me.lblOK.Text = Msg(616, -1).Replace("&", "")
        Me.lblCancel.Text = Msg(619, -1).Replace("&", "")
        Me.lblHelp.Text = Msg(643, -1).Replace("&", "")

    End Sub
    Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean

        ' Escape and F1 act as the Cancel and Help buttons, and the key is still passed to the
        ' base handling afterwards.
        If keyData = Keys.Escape Then
            cmdCancel.PerformClick()
        ElseIf keyData = Keys.F1 Then
            cmdHelp.PerformClick()
        End If

        Return MyBase.ProcessDialogKey(keyData)

    End Function

End Class
End Namespace
