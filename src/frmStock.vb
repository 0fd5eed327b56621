Namespace Torlafen.Net
''' <summary>
''' Values entered by hand for the rows of Grid2D (columns: 0 name, 1 value, 2 label and unit,
''' 3 value type, 4 value, 5 error, 6 variable type, 7 position, 8 component): the opening stocks
''' (EnterOpeningStocks). OK puts column 4 into the task (UseManualValues).
''' </summary>
Public Class frmStock
    Inherits System.Windows.Forms.Form

    Friend WithEvents grdValues As New DataGridView
    Friend WithEvents cmdOK As New Button
    Friend WithEvents cmdCancel As New Button

    Public Sub New()
        Text = Msg(1804, -1)
        ClientSize = New Size(640, 360)
        StartPosition = FormStartPosition.CenterParent
        grdValues.SetBounds(8, 8, 624, 308)
        grdValues.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        grdValues.AllowUserToAddRows = False
        grdValues.AllowUserToDeleteRows = False
        grdValues.RowHeadersVisible = False
        grdValues.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        ' The three grid columns show Grid2D columns 0, 2 and 4, so grid column 2 maps back to
        ' Grid2D column 4.
        grdValues.Columns.Add("colName", Msg(1001, -1))
        grdValues.Columns.Add("colUnit", Msg(721, -1))
        grdValues.Columns.Add("colValue", Msg(1626, -1))
        ' Name and unit are read-only, so only the value column can be edited.
        grdValues.Columns(0).ReadOnly = True
        grdValues.Columns(1).ReadOnly = True
        ' cmdOK has no DialogResult, so the form stays open until cmdOK_Click sets one after every
        ' value passes.
        cmdOK.SetBounds(440, 324, 90, 28) : cmdOK.Text = "OK"
        cmdCancel.SetBounds(540, 324, 90, 28) : cmdCancel.Text = Msg(619, -1).Replace("&", "")
        cmdOK.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        cmdCancel.Anchor = cmdOK.Anchor
        cmdCancel.DialogResult = DialogResult.Cancel
        CancelButton = cmdCancel
        Controls.AddRange({grdValues, cmdOK, cmdCancel})
    End Sub

    Private Sub frmStock_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' With no Grid2D or an empty first name the grid gets no rows, and OK then writes nothing
        ' before calling UseManualValues.
        If Grid2D Is Nothing OrElse Trim(Grid2D(0, 0) & "") = "" Then Exit Sub
        For i As Integer = 0 To UBound(Grid2D, 1)
            ' Rows are added in Grid2D order, so grid row i is Grid2D row i when cmdOK_Click
            ' writes back.
            grdValues.Rows.Add(Grid2D(i, 0), Grid2D(i, 2), Grid2D(i, 4))
        Next
    End Sub

    ''' <summary>
    ''' Every value must read as a number before it is taken.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim X As Double
        For i As Integer = 0 To grdValues.Rows.Count - 1
            Dim Txt As String = CStr(grdValues.Rows(i).Cells(2).Value & "").Trim
            ' A value that does not parse stops the loop, but the rows before it have already been
            ' written to Grid2D.
            If Not IsAppDbl(Txt, X) Then
                ErrBeep()
                grdValues.CurrentCell = grdValues.Rows(i).Cells(2)
                Exit Sub
            End If
            ' The trimmed text is stored, not the parsed number in X.
            Grid2D(i, 4) = Txt
        Next
        UseManualValues(False)
        TSK.TaskChanged = True
        ' Setting DialogResult closes the form only after all rows are stored and applied.
        DialogResult = DialogResult.OK
    End Sub
End Class
End Namespace
