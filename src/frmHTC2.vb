Namespace Torlafen.Net
''' <summary>
''' Builds the equation of heat-flux stream G_StrmID for the user-equation editor: its heat flow
''' equals the duty of the exchanger chosen here, [S&lt;stream&gt;]-[Q&lt;exchanger&gt;]. The
''' equation comes in and goes out through TE slot 1 as in frmHTC3.
''' </summary>
Public Class frmHTC2
    Inherits System.Windows.Forms.Form

    Friend WithEvents txtName As New TextBox
    Friend WithEvents txtDesc As New TextBox
    Friend WithEvents cboExch As New ComboBox
    Friend WithEvents cmdOK As New Button
    Friend WithEvents cmdCancel As New Button

    ''' <summary>
    ''' Three labelled rows are laid out 28 px apart, and the exchanger list is filled from
    ''' exchanger 1 up, so list index i - 1 stands for exchanger i.
    ''' </summary>
    Public Sub New()
        Text = "HF: " & G_StrmID
        ClientSize = New Size(420, 150)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False : MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        Dim Capts() As String = {Msg(229, -1), Msg(124, -1), Msg(376, -1)}
        Dim Boxes() As Control = {txtName, txtDesc, cboExch}
        For i As Integer = 0 To Boxes.Length - 1
            Controls.Add(New Label With {.Text = Capts(i), .AutoSize = True, .Location = New Point(10, 14 + i * 28)})
            Boxes(i).SetBounds(130, 10 + i * 28, 280, 22)
            Controls.Add(Boxes(i))
        Next
        cboExch.DropDownStyle = ComboBoxStyle.DropDownList
        For i As Integer = 1 To BDT.Exch.n
            cboExch.Items.Add(BDT.Exch.ID(i))
        Next
        cmdOK.SetBounds(220, 114, 90, 28) : cmdOK.Text = "OK"
        ' Removing "&" drops the accelerator mark from the message text used as the caption.
        cmdCancel.SetBounds(320, 114, 90, 28) : cmdCancel.Text = Msg(619, -1).Replace("&", "")
        ' Cancel closes the dialog through its DialogResult alone; OK sets DialogResult only after
        ' its checks pass, so a failed check keeps the dialog open.
        cmdCancel.DialogResult = DialogResult.Cancel
        AcceptButton = cmdOK : CancelButton = cmdCancel
        Controls.AddRange({cmdOK, cmdCancel})
    End Sub

    Private Sub frmHTC2_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' An existing name is kept; a new equation gets HF_ plus the stream ID, e.g. HF_S7 for
        ' stream S7.
        txtName.Text = If(TE.ID(1) <> "", TE.ID(1), "HF_" & G_StrmID)
        txtDesc.Text = TE.Desc(1)
        ' An exchanger that already takes this stream is offered first.
        For i As Integer = 1 To BDT.Exch.n
            ' Matching is on either the hot or the cold stream position; with no match nothing is
            ' selected, and OK refuses until the user picks an exchanger.
            If BDT.Exch.HS(i) = G_StrmPos OrElse BDT.Exch.CS(i) = G_StrmPos Then cboExch.SelectedIndex = i - 1 : Exit For
        Next
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        If Trim(txtName.Text) = "" Then ErrBeep() : txtName.Focus() : Exit Sub
        If cboExch.SelectedIndex < 0 Then ErrBeep() : cboExch.Focus() : Exit Sub
        ' Names are stored trimmed and upper-cased, so the lookup below compares the same form.
        TE.ID(1) = UCase(Trim(txtName.Text))
        TE.Desc(1) = txtDesc.Text
        ' The text names the stream and exchanger by ID in angle brackets; ConvertReferences turns
        ' it into the stored form before it goes back through TE.
        TE.UDE(1) = ConvertReferences("[S<" & G_StrmID & ">]-[Q<" & cboExch.Text & ">]", True)
        TE.Pos(1) = GetVectorIdx(1, TE.ID(1), BDT.UDE.ID)
        DialogResult = DialogResult.OK
    End Sub
End Class
End Namespace
