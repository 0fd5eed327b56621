' Shows one stream's measured value, its error and its unit, read from the global BDT at index
' PAR.VarIdx; after a solve it also shows the output value and absolute error, and warns when the
' stream is suspect. Load fills the fields and then calls FormDesc, which sets the captions and
' the help ID. Escape and F1 are routed to the cancel and help buttons. A load error sets
' G_LoadErr and closes the dialog with Cancel.
Namespace Torlafen.Net
Public Class frmProd2
    Private Sub frmProd2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Any error jumps to L0, which restores the cursor and records the failure.
        On Error GoTo L0
        Call CursorWait2Current()
        Me.Font = GetFontObj(Me.Font, CFG.Charset, CFG.FName)
        Dim Idx, FlowBas As Integer
        Dim Value, Value1, TVal As Double
        Dim Unit, Symbol As String
        Dim BDT_BEFORE As New TypeBDT
        Frame1.Enabled = False

        Idx = PAR.VarIdx
        Symbol = GetStrmSymbol(Idx)
        FlowBas = BDT.FlowBas(Idx)
        Unit = GetStreamUnit(Symbol, FlowBas)

        Text111.Text = Round4(BDT.Strm.InV(Idx))
        ' Each branch sets TVal with the same RecalcERR call, and only TVal is displayed.
        If BDT.EnS(Idx) = 1 Then
            TVal = RecalcERR(BDT.Strm.MErr(Idx), BDT.Strm.Tp(Idx), BDT.Strm.InV(Idx), 1.0, True, True)
        Else
            If BDT.StS(Idx) = 1 Then
                Value = GetStreamFact("M", Idx)
                TVal = RecalcERR(BDT.Strm.MErr(Idx), BDT.Strm.Tp(Idx), BDT.Strm.InV(Idx), 1.0, True, True)
            Else
                Value1 = GetStreamFact("MF", Idx) * BDT.StockFact
                TVal = RecalcERR(BDT.Strm.MErr(Idx), BDT.Strm.Tp(Idx), BDT.Strm.InV(Idx), 1.0, True, True)
            End If
        End If
        Text121.Text = ""
        ' The error box stays blank when TVal is zero.
        If IsNonZero(TVal) Then Text121.Text = Round4(TVal)
        Text131.Text = Unit
        Text112.Text = ""
        Text122.Text = ""
        Text132.Text = ""
        Label2.Text = ""
        Label3.Text = BDT.Strm.Comm(Idx)
        If BDT.Solved Then
            Text112.Text = Round4(BDT.Strm.OutV(Idx))
            Text122.Text = Round4(BDT.Strm.AbsErr(Idx))
            Text132.Text = Text131.Text
            ' IsStrmSuspect reads the global BDT, so the solved data BDT_Solv is swapped in for
            ' the check and the original is restored afterwards.
            BDT_BEFORE = CloneObj(BDT)
            BDT = CloneObj(BDT_Solv)
            If IsStrmSuspect(Idx) Then
                Text111.ForeColor = Label2.ForeColor
                Label2.Text = Msg(2191)
            End If
            BDT = CloneObj(BDT_BEFORE)
        End If

        FormDesc()
L0:
        Call CursorDefault2Current()
        ' The normal path also falls into L0, where Err.Number is zero, so G_LoadErr is False.
        G_LoadErr = (Err.Number <> 0)
        If G_LoadErr Then
            Call ErrBeep()
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End If
    End Sub

    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHelp.Click
        ShowHelpByID(Me, Me.Tag.ToString)
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Sub FormDesc()
        Me.Text = Msg(132) & " " & BDT.Strm.ID(PAR.VarIdx)
        If BDT.Strm.Desc(PAR.VarIdx) <> "" Then Me.Text = Me.Text & " (" & BDT.Strm.Desc(PAR.VarIdx) & ")"
        Me.Text = Me.Text & ": " & Msg(2193)
        Label10.Text = ""
        Label11.Text = Msg(2189)
        Label12.Text = Msg(2190)
        Label110.Text = Msg(1626)
        Label120.Text = Msg(1303)
        Label130.Text = Msg(205)
        ' The "&" mnemonic markers are removed because this text goes on labels.
        lblCancel.Text = Msg(619).Replace("&", "")
        lblHelp.Text = Msg(643).Replace("&", "")
        cmdCancel.ToolTipText = Msg(23)
        cmdHelp.ToolTipText = Msg(962)
        SetHelpID(Me, 140)
    End Sub

    Protected Overrides Function ProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        If keyData = Keys.Escape Then
            cmdCancel.PerformClick()
        ElseIf keyData = Keys.F1 Then
            cmdHelp.PerformClick()
        End If
        ' The base call still runs, so default dialog key handling continues after the redirect.
        Return MyBase.ProcessDialogKey(keyData)
    End Function
End Class
End Namespace
