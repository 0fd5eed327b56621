Namespace Torlafen.Net
''' <summary>
''' Manual update of guesses and measurements: lists the values that UpdateGuesses or
''' UpdateMeasurement could not take over (Grid2D, one row per variable: ID, symbol, import
''' reference, type, input value, error, VTP, i, j). The user may type an input value for each;
''' OK writes the edited values into BDT.
''' </summary>
Public Class frmUnapt
    Inherits Form

    ''' <summary>
    ''' Each row's Tag holds the index of its Grid2D row, because rows with a blank ID are skipped
    ''' and grid positions can differ from Grid2D indices.
    ''' </summary>
    Private WithEvents grdUnapt As New DataGridView
    Private WithEvents cmdOK As New Button
    Private WithEvents cmdCancel As New Button

    Public Sub New()
        Text = GetTaskCapt(True, False)
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(640, 360)
        MinimizeBox = False : MaximizeBox = False
        With grdUnapt
            .Location = New Point(8, 8)
            .Size = New Size(624, 308)
            ' All four anchors let the grid grow with the form, while the buttons stay fixed at
            ' the bottom right.
            .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .RowHeadersVisible = False
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        End With
        cmdOK.Text = Msg(616, -1) : cmdOK.Location = New Point(472, 326) : cmdOK.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        cmdCancel.Text = Msg(619, -1) : cmdCancel.Location = New Point(556, 326) : cmdCancel.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        AcceptButton = cmdOK : CancelButton = cmdCancel
        Controls.AddRange({grdUnapt, cmdOK, cmdCancel})
    End Sub

    Private Sub frmUnapt_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Font = M96_CharSet.GetFontObj(Font, CFG.Charset, CFG.FName, 0)
        With grdUnapt.Columns
            .Add("ID", Msg(781, -1))
            .Add("TP", Msg(121, -1))
            .Add("VAL", Msg(1626, -1))
            .Add("ERR", Msg(998, -1))
        End With
        For Each Col As DataGridViewColumn In grdUnapt.Columns
            ' Only the VAL column can be edited; the other columns are for display only.
            Col.ReadOnly = (Col.Name <> "VAL")
        Next
        ' OK reads Grid2D columns 6 to 8, so at least 9 columns are required; otherwise the grid
        ' stays empty and OK changes nothing.
        If Not IsArrayOK(Grid2D) OrElse UBound(Grid2D, 2) < 8 Then Exit Sub
        For i As Integer = 0 To UBound(Grid2D, 1)
            If Trim(Grid2D(i, 0) & "") = "" Then Continue For
            grdUnapt.Rows.Add(Grid2D(i, 0), Grid2D(i, 3), Trim(Grid2D(i, 4) & ""), Grid2D(i, 5))
            grdUnapt.Rows(grdUnapt.Rows.Count - 1).Tag = i
        Next i
    End Sub

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        Dim Value As Double
        For Each Row As DataGridViewRow In grdUnapt.Rows
            Dim i As Integer = CInt(Row.Tag)
            Dim Txt As String = Trim(Row.Cells("VAL").Value & "")
            ' Values compare trimmed, so an unchanged cell (" 12.5" against "12.5") is skipped: an
            ' original non-numeric value is not rejected, and TaskChanged stays untouched.
            If Txt = Trim(Grid2D(i, 4) & "") Then Continue For
            If Not IsAppDbl(Txt, Value) Then
                ' The loop stops at the first invalid value and the dialog stays open; rows before
                ' it have already been written.
                ErrBeep() : grdUnapt.CurrentCell = Row.Cells("VAL") : Exit Sub
            End If
            ' Val turns a blank or non-numeric index into 0.
            SetVarInpValue(Grid2D(i, 6), CInt(Val(Grid2D(i, 7))), CInt(Val(Grid2D(i, 8))), Value)
            TSK.TaskChanged = True
        Next Row
        ' Setting DialogResult closes the modal form.
        DialogResult = DialogResult.OK
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        DialogResult = DialogResult.Cancel
    End Sub

End Class
End Namespace
