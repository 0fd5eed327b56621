Namespace Torlafen.Net
''' <summary>
''' Builds the equation of exchanger G_ExchID (at G_ExchPos) for the user-equation editor:
''' G_ExchTP "HTC" gives HTC = Q / (A * LMTD), "Q" gives Q = HTC * A * LMTD, with the LMTD of the
''' hot inlet, hot outlet, cold inlet and cold outlet temperatures. The equation comes in and goes
''' out through TE slot 1 (ID, Desc, UDE with references as positions); TE.Pos(1) gives back the
''' position of an equation of that name, 0 for a new one.
''' </summary>
Public Class frmHTC3
    Inherits System.Windows.Forms.Form

    Friend WithEvents txtName As New TextBox
    Friend WithEvents txtDesc As New TextBox
    Friend cboTemp() As ComboBox = {New ComboBox, New ComboBox, New ComboBox, New ComboBox}
    Friend WithEvents cmdOK As New Button
    Friend WithEvents cmdCancel As New Button

    Public Sub New()
        Text = G_ExchTP & ": " & G_ExchID
        ClientSize = New Size(420, 230)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False : MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        Dim Capts() As String = {Msg(229, -1), Msg(124, -1), "T hot in", "T hot out", "T cold in", "T cold out"}
        Dim Boxes() As Control = {txtName, txtDesc, cboTemp(0), cboTemp(1), cboTemp(2), cboTemp(3)}
        For i As Integer = 0 To Boxes.Length - 1
            Controls.Add(New Label With {.Text = Capts(i), .AutoSize = True, .Location = New Point(10, 14 + i * 28)})
            Boxes(i).SetBounds(130, 10 + i * 28, 280, 22)
            Controls.Add(Boxes(i))
        Next
        For Each Cbo As ComboBox In cboTemp
            Cbo.DropDownStyle = ComboBoxStyle.DropDownList
            For t As Integer = 1 To BDT.T.n
                Cbo.Items.Add(BDT.T.ID(t))
            Next
        Next
        cmdOK.SetBounds(220, 194, 90, 28) : cmdOK.Text = "OK"
        cmdCancel.SetBounds(320, 194, 90, 28) : cmdCancel.Text = Msg(619, -1).Replace("&", "")
        cmdCancel.DialogResult = DialogResult.Cancel
        AcceptButton = cmdOK : CancelButton = cmdCancel
        Controls.AddRange({cmdOK, cmdCancel})
    End Sub

    Private Sub frmHTC3_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        txtName.Text = If(TE.ID(1) <> "", TE.ID(1), G_ExchTP & "_" & G_ExchID)
        txtDesc.Text = TE.Desc(1)
        If G_ExchPos < 1 Then Exit Sub
        ' The exchanger's own inlet and outlet temperatures come first.
        Dim TPos() As Integer = {BDT.Exch.HI(G_ExchPos, 1), BDT.Exch.HO(G_ExchPos, 1), BDT.Exch.CI(G_ExchPos, 1), BDT.Exch.CO(G_ExchPos, 1)}
        For i As Integer = 0 To 3
            If TPos(i) > 0 AndAlso TPos(i) <= BDT.T.n Then cboTemp(i).SelectedIndex = TPos(i) - 1
        Next
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim Area As Double = If(G_ExchPos > 0, BDT.Exch.Area(G_ExchPos), 0)
        If Trim(txtName.Text) = "" Then ErrBeep() : txtName.Focus() : Exit Sub
        For Each Cbo As ComboBox In cboTemp
            If Cbo.SelectedIndex < 0 Then ErrBeep() : Cbo.Focus() : Exit Sub
        Next
        If Not IsGTZero(Area) Then ErrBeep() : ShowError(Msg(214, -1) & " = 0", Text) : Exit Sub
        Dim LMTD As String = "[LMTD<" & cboTemp(0).Text & ":" & cboTemp(1).Text & ":" & cboTemp(2).Text & ":" & cboTemp(3).Text & ">]"
        Dim A As String = PutDot(Trim(Str(Area)))
        Dim Body As String
        If G_ExchTP = "Q" Then
            Body = "[Q<" & G_ExchID & ">]-[HTC<" & G_ExchID & ">]*" & A & "*" & LMTD
        Else
            Body = "[HTC<" & G_ExchID & ">]-[Q<" & G_ExchID & ">]/(" & A & "*" & LMTD & ")"
        End If
        TE.ID(1) = UCase(Trim(txtName.Text))
        TE.Desc(1) = txtDesc.Text
        TE.UDE(1) = ConvertReferences(Body, True)
        TE.Pos(1) = GetVectorIdx(1, TE.ID(1), BDT.UDE.ID)
        DialogResult = DialogResult.OK
    End Sub
End Class
End Namespace
