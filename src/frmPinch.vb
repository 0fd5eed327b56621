Namespace Torlafen.Net
Public Class frmPinch

    ''' <summary>
    ''' Snapshot of txtT taken on KeyDown; txtT_KeyUp passes it to Text_KeyUp and restores it when
    ''' the key value is 0.
    ''' </summary>
    Private L_KeyDownTxt As String
    Private L_KeyUpTxt As String

    ''' <summary>
    ''' Row tables filled once in Load; NetParams reads them and cmdStart copies them, so they are
    ''' not modified by the form after Load.
    ''' </summary>
    Private L_Exch2D(,) As String
    Private L_HNode2D(,) As String
    Private L_TUnit As String
    Private L_QUnit As String

    Private Sub frmPinch_Load(sender As Object, e As EventArgs) Handles Me.Load
        CursorWait2Current()

        L_TUnit = GetTaskUnit("T", True)
        L_QUnit = GetTaskUnit("Q", True)

        DescForm()

        ListOfProperExchangers(L_Exch2D)
        ListOfExchNodes(L_HNode2D)
        ' An empty first cell means no rows, so that network cannot be chosen.
        chkE.Enabled = L_Exch2D(0, 0) <> ""
        chkN.Enabled = L_HNode2D(0, 0) <> ""

        lblMinTE.Text = ""
        lblSumQE.Text = ""
        Dim OK As Boolean
        Dim DeltaT As Double
        Dim SumQ As Double
        If chkE.Enabled Then
            ' NetParams resets DeltaT, SumQ and OK itself, so the same variables can be reused for
            ' the node pass below.
            NetParams(L_Exch2D, DeltaT, SumQ, OK)
            If OK Then
                chkE.Checked = True
                lblMinTE.Text = Format(DeltaT, "0.0")
                lblSumQE.Text = Format(SumQ, "#,###0")
            ElseIf IsGEZero(SumQ) Then
                lblSumQE.Text = Format(SumQ, "#,###0")
            End If
        End If

        txtT.Text = CStr(10)
        lblMinTN.Text = ""
        lblSumQN.Text = ""
        chkN.Checked = False
        If chkN.Enabled Then
            NetParams(L_HNode2D, DeltaT, SumQ, OK)
            If OK Then
                chkN.Checked = True
                lblMinTN.Text = Format(DeltaT, "0.0")
                lblSumQN.Text = Format(SumQ, "#,###0")
            ElseIf IsGEZero(SumQ) Then
                ' Unlike exchangers, a node network with no paired row is disabled, so it cannot
                ' be started.
                chkN.Enabled = False
                lblSumQN.Text = Format(SumQ, "#,###0")
            End If
        End If

        cmdStart.Enabled = chkE.Enabled Or chkN.Enabled
        CursorDefault2Current()
    End Sub

    Private Sub frmPinch_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated

    End Sub

    Private Sub cmdStart_Click(sender As Object, e As EventArgs) Handles cmdStart.Click
        Dim ExNo2D(-1, -1) As String
        ' With both boxes checked, the exchanger rows are copied first and the node rows appended
        ' through MergeMatrices.
        If chkE.Checked And chkN.Checked Then
            Dim MergeOK As Boolean
            CopyMatr(L_Exch2D, ExNo2D)
            ExNo2D = MergeMatrices(ExNo2D, L_HNode2D, MergeOK)
        ElseIf chkE.Checked Then
            CopyMatr(L_Exch2D, ExNo2D)
        ElseIf chkN.Checked Then
            CopyMatr(L_HNode2D, ExNo2D)
        Else
            Exit Sub
        End If

        ' The dT must be non-empty, parse as a number and be strictly positive, otherwise nothing
        ' starts.
        Dim Temp As String = Trim(txtT.Text)
        If Temp = "" Then Exit Sub
        Dim DeltaT As Double
        If Not IsAppDbl(Temp, DeltaT) Then Exit Sub
        If (IsLEZero(DeltaT)) Then Exit Sub

        StartPinch(DeltaT, ExNo2D)
    End Sub

    Private Sub cmdHelp_Click(sender As Object, e As EventArgs) Handles cmdHelp.Click
        ShowHelpByID(Me, Me.Tag.ToString)
    End Sub

    Private Sub cmdClose_Click(sender As Object, e As EventArgs) Handles cmdClose.Click
        Me.DialogResult = DialogResult.Cancel
    End Sub

    Public Sub DescForm()
        lblT.Text = "Delta T at Pinch"
        lblU.Text = L_TUnit
        fraW.Text = "What network:"
        chkE.Text = "Heat &exchangers"
        chkN.Text = "Heat &nodes"
        lblMinT.Text = "Real dT " & L_TUnit
        lblSumQ.Text = "Sum Q " & L_QUnit
        SetHelpID(Me, 166)
    End Sub


    Public Sub NetParams(ByVal Exch2D As String(,), ByRef DeltaT As Double, ByRef SumQ As Double, ByRef blnSuccess As Boolean)
        DeltaT = 0
        SumQ = 0
        blnSuccess = False

        ' L runs over ids, i and C are the first and last rows of an id, j is the last filled row
        ' of New2D.
        Dim L, C, i, j, Last As Integer

        Dim CH As String
        Dim Lf(-1) As String
        Dim New2D(-1, -1) As String

        Last = UBound(Exch2D, 1)
        Dim Qe As Double, HT As Double, CT As Double
        For L = 0 To Last
            CH = Exch2D(L, 0)
            EnhanceVectorU(Lf, CH)
        Next

        Last = UBound(Lf)
        ' New2D columns: 1-2 hot temperatures, 3-4 cold temperatures, 5 Q, 6 flag "1" when the id
        ' has rows for both sides.
        ReDim New2D(Last, 6)
        j = -1
        For L = 0 To Last
            i = GetArrayIdx(0, Lf(L), Exch2D, 0)
            C = -1
            If i >= 0 Then
                j += 1
                CH = Exch2D(i, 1)
                New2D(j, 0) = Exch2D(i, 0)
                If CH = "HS" Then
                    New2D(j, 1) = Exch2D(i, 4) 'HТ
                    New2D(j, 2) = Exch2D(i, 5) 'HТ
                ElseIf CH = "CS" Then
                    New2D(j, 3) = Exch2D(i, 4) 'CТ
                    New2D(j, 4) = Exch2D(i, 5) 'CТ
                End If
                New2D(j, 5) = Exch2D(i, 6) 'Q
                New2D(j, 6) = "0"
                ' A later row with the same id supplies the other stream; only then is the id
                ' flagged as paired.
                C = GetArrayLastIdx(0, Lf(L), Exch2D, 0)
                If C > i Then
                    CH = Exch2D(C, 1)
                    If CH = "HS" Then
                        New2D(j, 1) = Exch2D(C, 4) 'HТ
                        New2D(j, 2) = Exch2D(C, 5) 'HТ
                    ElseIf CH = "CS" Then
                        New2D(j, 3) = Exch2D(C, 4) 'CТ
                        New2D(j, 4) = Exch2D(C, 5) 'CТ
                    End If
                    New2D(j, 6) = "1"
                End If
            End If
        Next
        ' Leaves SumQ at 0 and blnSuccess False when the first collected row has no id.
        If New2D(0, 0) = "" Then Exit Sub

        'Summa Qe
        DeltaT = 9999
        Last = j
        For L = 0 To Last
            Qe = Val(New2D(L, 5))
            SumQ += Qe
            If New2D(L, 6) = "1" Then
                ' Hot start minus cold end and hot end minus cold start; e.g. hot 150 to 90 and
                ' cold 40 to 120 give HT 30 and CT 50.
                HT = Val(New2D(L, 1)) - Val(New2D(L, 4))
                CT = Val(New2D(L, 2)) - Val(New2D(L, 3))
                ' Sign(Q) flips the differences for negative duty, so Q 200 with the values above
                ' yields min(9999, 30, 50) = 30. Rows with zero Q leave DeltaT untouched, so it
                ' can stay 9999 while blnSuccess is True.
                If IsNonZero(Qe) Then DeltaT = GetMin({DeltaT, HT * Math.Sign(Qe), CT * Math.Sign(Qe)})
                blnSuccess = True
            End If
        Next
    End Sub


    Private Sub txtT_TextChanged(sender As Object, e As EventArgs) Handles txtT.TextChanged

    End Sub


    Private Sub txtT_KeyDown(sender As Object, e As KeyEventArgs) Handles txtT.KeyDown
        ' Saves the text before the key changes it.
        L_KeyDownTxt = txtT.Text
    End Sub

    Private Sub txtT_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtT.KeyPress
        Dim KeyAscii As Integer = Asc(e.KeyChar)
        ' AllowedKeys may rewrite KeyAscii, and the result is written back into the key event.
        AllowedKeys("V", KeyAscii)
        e.KeyChar = Chr(KeyAscii)
    End Sub

    Private Sub txtT_KeyUp(sender As Object, e As KeyEventArgs) Handles txtT.KeyUp
        L_KeyUpTxt = If(txtT.Text, "").Trim
        Text_KeyUp(txtT, L_KeyDownTxt, CInt(e.KeyCode))
        ' A key value of 0 makes the field revert to the text saved on KeyDown.
        If e.KeyValue = 0 Then L_KeyUpTxt = L_KeyDownTxt
        txtT.Text = L_KeyUpTxt
    End Sub
End Class
End Namespace
