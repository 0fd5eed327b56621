Namespace Torlafen.Net
''' <summary>
''' Table of the types (TP) of the open task's variables: streams, concentrations, temperatures,
''' pressures, wetnesses, roughnesses and auxiliaries. OK sets the changed types in BDT and, when
''' the task has a history, stores each change with a comment (StoreTypeChanges, HIST5); the
''' caller saves the task. Opened by Solver > edit TP table, the type history (frmHistTp) and
''' the error manager (RunErrMan).
''' </summary>
Public Class frmEditTp
    ' QTP, QID, CID and the type at load, one entry per grid row.
    Private L_Vars As New List(Of Object())

    Private Sub frmEditTp_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Font = GetFontObj(Font, CFG.Charset, CFG.FName)
        Text = GetTaskCapt(True, False)
        cmdOK.Text = Msg(616, -1).Replace("&", "")
        cmdCancel.Text = Msg(619, -1).Replace("&", "")
        colType.Items.AddRange(ValTP.M, ValTP.n, ValTP.f)
        Dim i, j As Integer
        For i = 1 To BDT.Strm.n : AddVar(GetStrmSymbol(i), i, 0) : Next
        If BDT.C.n > 1 Then
            For i = 1 To BDT.Strm.n
                If AreConcsNeeded(i) Then
                    For j = 1 To BDT.C.n : AddVar("C", i, j) : Next
                End If
            Next
        End If
        For i = 1 To BDT.T.n : AddVar("T", i, 0) : Next
        For i = 1 To BDT.P.n : AddVar("P", i, 0) : Next
        For i = 1 To BDT.X.n : AddVar("X", i, 0) : Next
        For i = 1 To BDT.Eps.n : AddVar("EPS", i, 0) : Next
        For i = 1 To BDT.A.n : AddVar("V", i, 0) : Next
    End Sub

    ''' <summary>
    ''' One row for a variable that has a type.
    ''' </summary>
    Private Sub AddVar(QTP As String, QID As Integer, CID As Integer)
        Dim Tp As String = GetValType(QTP, QID, CID)
        If Tp = "" Then Exit Sub
        If Not colType.Items.Contains(Tp) Then colType.Items.Add(Tp)
        grdTp.Rows.Add(QTP, GetVarID(QTP, QID, CID), Trim(Str(GetVarValue(QTP, QID, CID, True))), Tp)
        L_Vars.Add(New Object() {QTP, QID, CID, Tp})
    End Sub

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        grdTp.EndEdit()
        Dim Changed As Boolean = False
        Dim WithHistory As Boolean = IsHistPresent(WRK.JustName) AndAlso IsHistOpen()
        ' The original types and values are stored once, before the first change (as frmElim does).
        If WithHistory AndAlso Not HasHist5Data("") Then SaveHist5Rec(Now, "original", "original", 0)
        For r As Integer = 0 To L_Vars.Count - 1
            Dim NewTp As String = CStr(grdTp.Rows(r).Cells(colType.Index).Value)
            Dim V As Object() = L_Vars(r)
            If NewTp <> CStr(V(3)) Then
                SetValType(CStr(V(0)), CInt(V(1)), CInt(V(2)), NewTp)
                If WithHistory Then
                    Dim Stored As Boolean
                    StoreTypeChanges(CStr(V(0)), CInt(V(1)), CInt(V(2)), Stored)
                End If
                Changed = True
            End If
        Next
        If Changed Then TSK.TaskChanged = True
        DialogResult = If(Changed, DialogResult.OK, DialogResult.Cancel)
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        DialogResult = DialogResult.Cancel
    End Sub
End Class
End Namespace
